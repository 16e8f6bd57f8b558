using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Import
{
	/// <summary>
	/// Summary description for ITaskImport1C.
	/// </summary>
	public interface ITaskImport1C
	{
		/// <summary>
		/// Runs one import against an open server connection; callers check Interrupt before and
		/// between steps.
		/// </summary>
		void Import(IServer1C server);
		string NameTask {get;}
		/// <summary>
		/// Write-only here; setting it true makes a running Import return at its next check.
		/// </summary>
		bool Interrupt {set;}
	}
}
