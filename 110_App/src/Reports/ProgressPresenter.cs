using System;
using System.Windows.Forms;
using GARTARO.DBHelpers;
using GARTARO.Settings;
using AmaCore;
using App.Resources;

namespace Reports {
	[System.Runtime.InteropServices.ComVisible(true)]
	public class ProgressException: Exception {
		public ProgressException (string msg): base (msg) {
		}
	}
	[System.Runtime.InteropServices.ComVisible(true)]
	public class ProgressPresenter {
		/// <summary>
		/// Stays null until the first Generated event and again after Closed. The handlers below
		/// check for null so that events arriving outside a report run do nothing.
		/// </summary>
		private ProgressDialog Properties;
		private ReportBase IO;
		public ProgressPresenter (ReportBase sender) {
			this.Properties = null;
			this.IO = sender;
			// The presenter subscribes in its constructor and never unsubscribes, so it stays
			// alive as long as the sender does.
			sender.AddGenerated(new ProgressHandler(this.Properties_DataRequested));
			sender.AddSaved(new EventHandler(this.Properties_PacketAdded));
			sender.AddClosed(new EventHandler(this.Properties_ValueRead));
			sender.AddPrinted(new StatusHandler(this.Properties_ChangedAll));
		}
		private void Properties_DataRequested (object sender, IntValueEventArgs e) {
			this.Properties = new ProgressDialog(e.GetIntValue());
			this.Properties.Show ();
			// The bar is reset after Show, so the new dialog always starts at zero.
			this.Properties.get_ProgressBar().Value = 0;
		}
		private void Properties_PacketAdded (object sender, EventArgs e) {
			if (!(this.Properties == null))
				this.Properties.Advance();
		}
		private void Properties_ValueRead (object sender, EventArgs e) {
			if (!(this.Properties == null))
				this.Properties.Close ();
			// The field is cleared after closing, so a Saved event arriving later cannot advance a
			// closed dialog.
			this.Properties = null;
		}
		private void Properties_ChangedAll (object sender, TextValueEventArgs e) {
			// Shows the error text from the event between the prefix and suffix, with the main
			// form as owner. The progress dialog is left open.
			MessageDisplay.ShowWarning(((IWin32Window)AppContextHolder.Context().MainForm), StringTable.ProgressErrorPrefix() + e.GetTextValue() + StringTable.ProgressErrorSuffix());
			
		}
	}
}
