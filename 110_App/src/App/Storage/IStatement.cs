/*
 * Holds an IReportBundle entry and QueryNode details, exposes a count, and lets callers attach and
 * detach FlagChangedHandler callbacks.
 */
using System.Runtime.CompilerServices;

namespace App.Storage
{
	public interface IStatement
	{
		[SpecialName]
		IReportBundle GetEntry();

		[SpecialName]
		void SetEntry(IReportBundle p0);

		[SpecialName]
		QueryNode GetDetails();

		[SpecialName]
		void SetDetails(QueryNode p0);

		[SpecialName]
		void SetChangeHandler(FlagChangedHandler p0);

		[SpecialName]
		void RemoveChangeHandler(FlagChangedHandler p0);

		[SpecialName]
		int GetCount();
	}
}
