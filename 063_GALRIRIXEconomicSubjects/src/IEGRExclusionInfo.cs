/*
 * An exclusion record's number and date; the date is not nullable.
 */
using System;

namespace GALRIRIX.Economic.Subjects
{
	public interface IEGRExclusionInfo
	{
		DateTime ExclusionDate {get;set;}
		String ExclusionNumber {get;set;}
	}
}
