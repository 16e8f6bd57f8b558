/*
 * A person's first, middle and last name as writable strings.
 */
using System;

namespace GALRIRIX.Economic.Subjects
{
	public interface INaturalPersonName
	{	
		String FirstName {get;set;}
		String MiddleName {get;set;}
		String LastName {get;set;}
	}
}
