/*
 * Birth place as a string and birth date as a nullable DateTime, both settable.
 */
using System;

namespace GALRIRIX.Economic.Subjects
{
	public interface IBorn
	{	
		String BirthPlace {get; set;}
		DateTime? BirthDate {get;set;}
	}
}
