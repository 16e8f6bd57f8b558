/*
 * Accessor pairs for a balance sheet's TextMatchMode data, name, header object and title; the
 * header is an IObjectSource, which is cloneable.
 */
using Reporting;
using System.Runtime.CompilerServices;

namespace App.Storage
{
	public interface IBalanceSheet
	{
		[SpecialName]
		TextMatchMode GetData();

		[SpecialName]
		void SetData(TextMatchMode p0);

		[SpecialName]
		string GetName();

		[SpecialName]
		void SetName(string p0);

		[SpecialName]
		IObjectSource GetHeader();

		[SpecialName]
		void SetHeader(IObjectSource p0);

		[SpecialName]
		string GetTitle();

		[SpecialName]
		void SetTitle(string p0);
	}
}
