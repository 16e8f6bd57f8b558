/*
 * Static holders for source arrays and one default source, all null until assigned.
 */
using System.Runtime.InteropServices;

namespace Dialogs2;

[ComVisible(true)]
public class SourceRegistry
{
	public static ListSource[] Sources;

	public static ListSource DefaultSource;

	public static ListSource[] LookupSources;

	public static ListSource[] ExtraSources;
}
