/*
 * Combinable permission bits; for example, Read | Write gives 0x3.
 */
using System;

namespace App.Core2
{
	[Flags]
	public enum FieldFlags
	{
		None = 0x0,
		Read = 0x1,
		Write = 0x2,
		Create = 0x4,
		Delete = 0x8,
		Admin = 0x10
	}
}
