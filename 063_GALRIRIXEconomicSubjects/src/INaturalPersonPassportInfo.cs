/*
 * Passport series, number and issuer as strings, and a nullable date of issuance.
 */
using System;

namespace GALRIRIX.Economic.Subjects
{
	public interface INaturalPersonPassportInfo
	{
		String Series {get;set;}
		String Number {get;set;}
		String WhoIssued {get;set;}
		DateTime? DateOfIssuance {get;set;}
	}
}
