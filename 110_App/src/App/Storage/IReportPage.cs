/*
 * Name and TextMatchMode data accessors, the same pairs that IBalanceSheet declares.
 */
using Reporting;
using System.Runtime.CompilerServices;

namespace App.Storage
{
	public interface IReportPage
	{
		[SpecialName]
		TextMatchMode GetData();

		[SpecialName]
		void SetData(TextMatchMode p0);

		[SpecialName]
		string GetName();

		[SpecialName]
		void SetName(string p0);
	}
}
