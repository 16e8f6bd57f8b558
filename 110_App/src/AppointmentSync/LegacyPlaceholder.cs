/*
 * An empty class exposed to COM, with no members or behavior.
 */
using System.Runtime.InteropServices;

namespace AppointmentSync
{
	[ComVisible(true)]
	public class LegacyPlaceholder
	{
	}
}
