using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Helpers the preview and the blank designer share: the state of a key (Windows API) and the
	/// program's message boxes.
	/// </summary>
	public static class CommonUtils
	{
		/// <summary>Negative while the key (a virtual-key code) is down.</summary>
		[DllImport("user32.dll")]
		public static extern short GetKeyState(int nVirtKey);

		public static void AlertWarning(IWin32Window owner, string message)
		{
			OBVEVO.Common.Alert.Warning(owner, message);
		}

		public static bool AlertYesNo(IWin32Window owner, string message)
		{
			return OBVEVO.Common.Alert.YesNo(owner, message);
		}
	}
}
