using System;
using System.Windows.Forms;
using OBVEVO.Data;

namespace GARTARO.Data.CS.RegisterInfo.Models
{
    /// <summary>
    /// What the register of publications needs from the main program (its MailInBridge): the incoming
    /// mail card, opened on a procedure's mail of the given template, giving the saved row back on OK
    /// and null when cancelled.
    /// </summary>
    public interface IMailInBridge
    {
        MailDS.MailInRow OpenMailIn(Guid mailInId, Guid mailInTemplateId, Guid parentId, IWin32Window owner = null);
    }
}
