/*
 * Shows a progress dialog while a report runs, driven by four report events that the presenter
 * subscribes to in its constructor: Generated creates the dialog, Saved advances it, Closed closes
 * and forgets it, and Printed shows a warning.
 */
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
		private ProgressDialog progressDialog;
		private ReportBase report;
		public ProgressPresenter (ReportBase sender) {
			this.progressDialog = null;
			this.report = sender;
			sender.AddGenerated(new ProgressHandler(this.Report_Generated));
			sender.AddSaved(new EventHandler(this.Report_Saved));
			sender.AddClosed(new EventHandler(this.Report_Closed));
			sender.AddPrinted(new StatusHandler(this.Report_Printed));
		}
		private void Report_Generated (object sender, IntValueEventArgs e) {
			// Each Generated event creates a new dialog from the event's integer and starts its
			// bar at zero.
			this.progressDialog = new ProgressDialog(e.GetIntValue());
			this.progressDialog.Show ();
			this.progressDialog.get_ProgressBar().Value = 0;
		}
		private void Report_Saved (object sender, EventArgs e) {
			// A Saved or Closed event that arrives before any Generated event finds no dialog and
			// does nothing.
			if (!(this.progressDialog == null))
				this.progressDialog.Advance();
		}
		private void Report_Closed (object sender, EventArgs e) {
			if (!(this.progressDialog == null))
				this.progressDialog.Close ();
			// Cleared so that later Saved events are ignored until the next Generated event.
			this.progressDialog = null;
		}
		private void Report_Printed (object sender, TextValueEventArgs e) {
			// Places the event text between ProgressErrorPrefix and ProgressErrorSuffix and uses
			// the application's main form as the owner.
			MessageDisplay.ShowWarning(((IWin32Window)AppContextHolder.Context().MainForm), StringTable.ProgressErrorPrefix() + e.GetTextValue() + StringTable.ProgressErrorSuffix());
			
		}
	}
}
