/*
 * Implements IDocScanControllerAlert by passing each warning and yes/no question, with its owner
 * window, directly to AlertCS.
 */
using OBVEVO.Common.CS;
using System.Windows.Forms;
using GARTARO.FileStore.Core.Interfaces;

namespace GARTARO.FileStore.Core
{
    internal class DocScanControllerAlert : IDocScanControllerAlert
    {
		public void Warning(IWin32Window owner, string message)
        {
            AlertCS.Warning(owner, message);
        }

        public bool YesNo(IWin32Window owner, string message)
        {
            return AlertCS.YesNo(owner, message);
        }
    }
}
