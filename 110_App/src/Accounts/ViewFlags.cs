/*
 * Bit flags in which All is 15, the four single flags combined.
 */
using System;

namespace Accounts
{
	[Flags]
	public enum ViewFlags
	{
		Invalid = -1,
		None = 0,
		Visible = 1,
		Enabled = 2,
		Selected = 4,
		Focused = 8,
		All = 15
	}
}
