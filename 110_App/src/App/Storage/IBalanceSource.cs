/*
 * Read-only source exposing settings, a title and a SchemaTree layout.
 */
using Reporting;
using System.Runtime.CompilerServices;

namespace App.Storage
{
	public interface IBalanceSource
	{
		[SpecialName]
		SettingsStore GetSource();

		[SpecialName]
		string GetTitle();

		[SpecialName]
		SchemaTree GetLayout();
	}
}
