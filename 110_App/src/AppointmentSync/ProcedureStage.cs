/*
 * Five stages with implicit values 0 to 4; Stage0 is the default.
 */
using System.Runtime.InteropServices;

namespace AppointmentSync
{
	[ComVisible(true)]
	public enum ProcedureStage
	{
		Stage0,
		Stage1,
		Stage2,
		Stage3,
		Stage4
	}
}
