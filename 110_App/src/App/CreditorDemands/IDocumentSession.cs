/*
 * Disposable session contract: open a path (optionally hidden or with an owner window), mark it
 * dirty, save, close, flush and raise Finished.
 */
using System;
using System.Windows.Forms;

namespace App.CreditorDemands
{
	public interface IDocumentSession : IDisposable
	{
		void Open(string path);
		void Open(string path, bool visible = true, IWin32Window owner = null);
		void SetDirty(bool dirty);
		void Save(string path);
		void Close2();
		void Flush();
		event Action Finished;
	}
}
