/*
 * An organization's full name, short name and NameTo form, all writable.
 */
using System;

namespace GALRIRIX.Economic.Subjects
{
	public interface ILegalPersonName
	{
		String Name {get;set;}
		String ShortName {get;set;}
		String NameTo { get; set; }
	}
}
