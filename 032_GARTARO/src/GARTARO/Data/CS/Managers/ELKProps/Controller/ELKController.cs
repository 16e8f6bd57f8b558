using System.Drawing;
using System.Windows.Forms;
using GARTARO.Data.CS.UserPermission.Forms;
using OBVEVO.Domain.Manager;

namespace GARTARO.Data.CS.Managers.ELKProps.Controller
{
    /// <summary>
    /// The manager's personal-account (ЕЛК) data a bank module asks for: whether the manager has the account, and its
    /// e-mail and phone. The dialog edits a copy, so the caller's data changes only on OK.
    /// </summary>
    public class ELKController
    {
        /// <summary>The edited data on OK; on Cancel the data passed in.</summary>
        public ManagerELKInfo EditManagerELKInfo(ManagerELKInfo info, IWin32Window owner)
        {
            var copy = new ManagerELKInfo();
            if (info != null)
            {
                copy.HasData = info.HasData;
                copy.Email = info.Email;
                copy.Phone = info.Phone;
            }
            using (var form = new Form())
            {
                var table = DialogLayout.Fields(form, "Единый личный кабинет", true);
                var cbHasData = DialogLayout.Add(table, string.Empty, new CheckBox { Text = "Есть личный кабинет", AutoSize = true, Checked = copy.HasData });
                var txtEmail = DialogLayout.Add(table, "E-mail:", new TextBox { Width = 300, Text = copy.Email });
                var txtPhone = DialogLayout.Add(table, "Телефон:", new TextBox { Width = 300, Text = copy.Phone });
                form.ClientSize = new Size(480, 160);
                DialogLayout.OkButton(form, "Сохранить").DialogResult = DialogResult.OK;
                if (form.ShowDialog(owner) != DialogResult.OK)
                {
                    return info;
                }
                copy.HasData = cbHasData.Checked;
                copy.Email = txtEmail.Text.Trim();
                copy.Phone = txtPhone.Text.Trim();
                return copy;
            }
        }
    }
}
