/*
 * Produces an incoming mail row from procedure, document and template ids; the owner window is
 * optional.
 */
using System;
using System.Windows.Forms;
using CreditorRegistry;

namespace Dialogs
{
	public interface IDocumentPrinter
	{
		IncomingMailDataSet.IncomingMailRow Print(Guid procedureId, Guid documentId, Guid templateId, IWin32Window owner = null);
	}
}
