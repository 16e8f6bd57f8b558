/*
 * Read-only view of an imported enum item's three strings.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Import.Enum
{
	public interface IEnumItem
	{
		string Identifier {get;}
		string Present {get;}
		string Description{get;}
	}
}
