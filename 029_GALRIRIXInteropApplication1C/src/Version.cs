/*
 * Release identifiers, with none (-1) for no release.
 */
using System;

namespace GALRIRIX.Interop.Application1C
{
	public enum Version
	{
		none = -1,
		r1C77 =4,
		r1С80 = 5,
		r1С81 =6
	}
}
