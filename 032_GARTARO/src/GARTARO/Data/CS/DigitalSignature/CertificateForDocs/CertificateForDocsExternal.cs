/*
 * This is the COM-visible bridge that the dialog's web page calls. GetContent gives the page its
 * data as JSON, Save stores the chosen number and closes the dialog with OK, and Close closes it
 * with Cancel. View must be set before the page calls in, which the form constructor does. The
 * controller reads CurrentCertNumber after ShowDialog returns.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;
using DebtorAccounts;
using Newtonsoft.Json;

namespace GARTARO.Data.CS.DigitalSignature.CertificateForDocs
{
	[ComVisible(true)]
	public class CertificateForDocsExternal : ICertificateForDocsExternal
	{
	    private readonly string[] selectedFiles;
		private readonly string destination;

	    public CertificateForDocsExternal(string[] selectedFiles, string destination, string certNumber = "")
		{
		    this.selectedFiles = selectedFiles;
		    this.destination = destination;
		    this.CurrentCertNumber = certNumber;
		}

		private IFormCertificateForDocs view;
	    private string currentCertNumber;

	    public IFormCertificateForDocs View
		{
			get { return view; }
			set { view = value; }
		}

		public string CurrentCertNumber
		{
			get { return currentCertNumber; }
			set { currentCertNumber = value; }
		}

		public void Close()
		{
			View.DialogResult = DialogResult.Cancel;
		}

		public string GetContent()
		{
			// A fresh reader on each call reflects the store at that moment, and its defaults keep
			// only valid certificates that have a private key.
			using (var collection = new CertificateStoreReader())
			{
				return JsonConvert.SerializeObject(new CertificateForDocsContent
				{
					CertificateNumber = this.CurrentCertNumber,
					SelectedFiles = this.selectedFiles,
					Destination = this.destination,
                    UserCertificates = collection.Certificates.ToArray()
				});
			}
		}

		public void OpenCertificateInfo(string certName)
		{
		    var form = this.View as Form;
		    var formHandler = IntPtr.Zero;
		    if (form != null) formHandler = form.Handle;
			// The call returns at once, while the worker marshals the viewer onto the form's UI
			// thread through Invoke, parented to the form handle.
			Task.Run(() =>
			{
				using (var collection = new CertificateStoreReader())
				{
					form.Invoke(new Action(() => collection.ShowCertificatesBySerial(certName, formHandler)));
				}
			});
		}

		public void OpenFolder(string folderPath)
		{
			// A path that is not an existing directory is ignored, and an existing one is opened
			// by the shell.
			if (Directory.Exists(folderPath))
			{
				Process.Start(folderPath);
			}
		}

		public void Save(string certNumber)
		{
		    CurrentCertNumber = certNumber;
            // Setting DialogResult on the modal form closes it, so the controller's ShowDialog
            // returns OK.
            View.DialogResult = DialogResult.OK;
		}
	}
}
