/*
 * None is 0 and so is the default; Primary and Secondary follow as 1 and 2.
 */
using System.Runtime.InteropServices;

namespace AppointmentSync
{
	[ComVisible(true)]
	public enum ParticipantKind
	{
		None,
		Primary,
		Secondary
	}
}
