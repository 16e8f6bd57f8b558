/*
 * An account held by a subject at a settable bank, with Note and RS strings and its own Delete.
 */
using System;

namespace GALRIRIX.Economic.Subjects
{
	public interface IBankAccount
	{
		ISubject Subject {get;}

		IBank Bank {get; set;}
		String Note {get; set;}
        String RS { get; set; }

		void Delete();
	}	
}
