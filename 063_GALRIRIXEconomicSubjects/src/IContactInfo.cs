/*
 * One contact entry: its text, note, contact type and public flag, with its own Delete.
 */
using System;

namespace GALRIRIX.Economic.Subjects
{
	public interface IContactInfo
	{
		String text {get;set;}
		String Note {get;set;}
		IContactType ContactType {get;set;}		
		Boolean IsPublic {get; set;}

		void Delete();
	}
}
