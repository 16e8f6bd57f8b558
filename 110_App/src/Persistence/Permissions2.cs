/*
 * Permission bits with values from one to thirty-two, combined with bitwise or.
 */
using System;

namespace Persistence
{
	[Flags]
	public enum Permissions2
	{
		None = 0,
		Read = 1,
		Write = 2,
		Create = 4,
		Delete = 8,
		Share = 16,
		Administer = 32
	}
}
