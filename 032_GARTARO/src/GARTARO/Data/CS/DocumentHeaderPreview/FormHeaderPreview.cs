using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using GARTARO.WebView2Adapter;
using HeaderPreviewSerialization;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces;

namespace GARTARO.Data.CS.DocumentHeaderPreview
{
    /// <summary>
    /// Shows how the manager's documents will be headed: the page documentHeaderPreview.index.html draws the chosen
    /// header (HeaderId, the number of the header in the manager's card) with the manager's name, membership,
    /// address and contacts, which it reads through GetContent. The address is the one the manager's default postal
    /// address names (default_post_address 0, 1 or 2). The sample debtor's fields and the role are texts the program
    /// keeps in its hidden string table; they stay empty here.
    /// </summary>
    [ComVisible(true)]
    public class FormHeaderPreview : Form, IHeaderPreviewExternal
    {
        private readonly ManagerDS.ManagerRow _manager;
        private readonly int _headerNumber;
        private readonly UCWebView2Container ucWebView2Container;

        public FormHeaderPreview(ManagerDS.ManagerRow manager, int headerNumber)
        {
            _manager = manager;
            _headerNumber = headerNumber;
            ucWebView2Container = new UCWebView2Container { Dock = DockStyle.Fill, IsWebBrowserContextMenuAvailable = false };
            Controls.Add(ucWebView2Container);
            ClientSize = new Size(1200, 800);
            FormBorderStyle = FormBorderStyle.FixedSingle;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            Load += (s, e) =>
            {
                // The page calls GetContent as soon as it loads, so the object is set before Navigate.
                ucWebView2Container.ObjectForScriptng = this;
                ucWebView2Container.Navigate(PathHelper.DocumentHeaderPreviewPath);
            };
        }

        public string GetContent()
        {
            var header = new HeaderModel
            {
                HeaderId = _headerNumber.ToString(),
                Address = GetAddress(),
                Email = ColumnText("email"),
                Phone = ColumnText("phone"),
                Fax = ColumnText("fax"),
                ManagerName = string.Join(" ", new[] { ColumnText("lastname"), ColumnText("firstname"), ColumnText("middlename") }.Where(part => part.Length > 0)),
                MemberOf = ColumnText("memberof"),
                Role = string.Empty,
                DebtorName = string.Empty,
                DebtorInn = string.Empty,
                DebtorKpp = string.Empty,
                DebtorAddress = string.Empty
            };
            return JsonConvert.SerializeObject(header);
        }

        private string GetAddress()
        {
            switch (_manager.Isdefault_post_addressNull() ? -1 : _manager.default_post_address)
            {
                case 0:
                    return StringUtils.Address(ColumnText("a_index"), ColumnText("a_region"), ColumnText("a_city"), ColumnText("a_address"));
                case 1:
                    return StringUtils.Address(ColumnText("h_index"), ColumnText("h_region"), ColumnText("h_city"), ColumnText("h_address"));
                case 2:
                    return ColumnText("c_address");
                default:
                    return string.Empty;
            }
        }

        /// <summary>A text column of the manager's row; a null gives an empty string.</summary>
        private string ColumnText(string column)
        {
            return _manager[column] as string ?? string.Empty;
        }
    }
}
