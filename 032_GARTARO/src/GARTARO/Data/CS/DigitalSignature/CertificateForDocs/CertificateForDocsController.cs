/*
 * Shows the certificate dialog for the given files and destination. It returns the number the page
 * saved through the bridge when the result is OK, and null for any other result.
 */
using System.Runtime;
using System.Windows.Forms;
using DebtorAccounts;
using OBVEVO.WebForms.Helpers;
using Newtonsoft.Json;

namespace GARTARO.Data.CS.DigitalSignature.CertificateForDocs
{
	public class CertificateForDocsController
	{
		public string GetFormCertificateForDocs(string[] selectedFiles, string destination, string certNumber = "", IWin32Window owner = null)
		{
			var external = new CertificateForDocsExternal(selectedFiles, destination, certNumber);
			using (var form = new FormCertificateForDocs(external))
			{
				return form.ShowDialog(owner) == DialogResult.OK ? external.CurrentCertNumber : null;
			}
		}
	}
}
