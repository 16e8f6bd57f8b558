/*
 * Hosts a WebBrowser that, on construction, exposes this form to the page's script and navigates
 * to a path from AppPaths. SerializeReport builds a DebtorDetails object from the stored manager
 * row and fixed string-table values and returns it as JSON. IValueProvider.GetValue returns the
 * same string. The row and product type are fixed at construction. Nullable row columns are turned
 * into empty strings, so the JSON carries empty text instead of null.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Bankruptcy.Core;
using Newtonsoft.Json;
using App.DocumentScanning;
using CreditorRegistry;
using AmaCore;
using App.Core;
using App.Resources;
#pragma warning disable 1591

namespace App.Reports
{
    /// <summary>
    /// Окно со встроенной страницей, получающей данные через скрипт
    /// </summary>
    [ComVisible(true)]
    public class ReportBrowserForm : Form, IValueProvider
    {
        /// <summary>
        /// The product type value that switches getAddress into prefixed mode; it is compared only
        /// against the constructor argument.
        /// </summary>
        const int _payType = 6;

        /// <summary>
        /// Serialized as the HeaderId string, so a value of 6 becomes "6".
        /// </summary>
        private readonly int _productTypeEnumValue;
        private readonly ManagerDataSet.ManagerRow _debtor;

        private IContainer components;
        private WebBrowser webBrowser1;

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="debtor">Строка с данными</param>
        /// <param name="PayTypeEnumValue">Тип платежа</param>
        public ReportBrowserForm(ManagerDataSet.ManagerRow debtor, int PayTypeEnumValue)
        {
            InitializeComponent();
            _productTypeEnumValue = PayTypeEnumValue;
            _debtor = debtor;
            // ObjectForScripting requires a COM-visible object, which the ComVisible attribute
            // provides. It is set before Navigate so the page's script can reach this form once
            // the page loads.
            webBrowser1.ObjectForScripting = this;
            webBrowser1.Navigate(AppPaths.aH());
        }

        public string SerializeReport()
        {
            // A product type of 6 makes this true and adds a prefix to the address; any other
            // value leaves the address unprefixed.
            bool isFSSPPayment = (_productTypeEnumValue == _payType);

            // Every field is recomputed on each call, so the JSON reflects the row's values at the
            // time the page asks.
            object warningRes =
                new DebtorDetails
                {
                    HeaderId = _productTypeEnumValue.ToString(),
                    Address = getAddress(isFSSPPayment),
                    Email = getEmail(),
                    Phone = getPhone(),
                    Fax = getFax(),
                    Role = getRole(),
                    DebtorName = getDebtorName(),
                    ManagerName = getManagerName(),
                    MemberOf = getMemberOf(),
                    DebtorAddress = getDebtorAddress(),
                    DebtorInn = getDebtorInn(),
                    DebtorKpp = getDebtorKpp()
                };

            // Property names in the JSON come from DebtorDetails' members.
            return JsonConvert.SerializeObject(warningRes);
        }

        /// <summary>
        /// Because this is an explicit implementation, it is reachable only through an
        /// IValueProvider reference; it delegates so both paths return identical JSON.
        /// </summary>
        string IValueProvider.GetValue()
        {
            return SerializeReport();
        }

        /// <summary>
        /// Электронная почта
        /// </summary>
        private string getEmail()
        {
            // A null Column41 yields an empty string rather than null; the phone, fax and
            // membership getters follow the same rule.
            if (!_debtor.IsColumn41Null())
                return _debtor.Column41;
            return string.Empty;
        }

        /// <summary>
        /// Телефон
        /// </summary>
        private string getPhone()
        {
            if (!_debtor.IsColumn10Null())
                return _debtor.Column10;
            return string.Empty;
        }

        /// <summary>
        /// Адрес
        /// </summary>
        private string getAddress(bool isFSSPPayment = false)
        {
            string res;
            // Column29 chooses the source columns. Case 0 joins Column07, 06, 08 and 09 in that
            // argument order. Case 1 joins 22, 21, 23 and 24. Case 2 uses Column25 as it is. Any
            // other value gives an empty address with no prefix, even in prefixed mode. Each case
            // has its own prefix.
            short kindOfDebtor = _debtor.Column29;
            switch (kindOfDebtor)
            {
                case 0:
                    res = (isFSSPPayment ? StringTable.btM() : string.Empty) + TextUtils.JoinParts(_debtor.Column07, _debtor.Column06, _debtor.Column08, _debtor.Column09, TextUtils.JoinMode.Standard);
                    break;
                case 1:
                    res = (isFSSPPayment ? StringTable.btm() : string.Empty) + TextUtils.JoinParts(_debtor.Column22, _debtor.Column21, _debtor.Column23, _debtor.Column24, TextUtils.JoinMode.Standard);
                    break;
                case 2:
                    res = (isFSSPPayment ? StringTable.btN() : string.Empty) + _debtor.Column25;
                    break;
                default:
                    res = String.Empty;
                    break;
            }

            return res;
        }

        /// <summary>
        /// Роль
        /// </summary>
        private string getRole()
        {
            // This getter and the other debtor getters below return fixed string-table values, not
            // data from the row.
            return StringTable.dEA();
        }

        /// <summary>
        /// Наименование должника
        /// </summary>
        private string getDebtorName()
        {
            return StringTable.EJF();
        }

        /// <summary>
        /// ФИО управляющего
        /// </summary>
        private string getManagerName()
        {
            // Columns are passed in the order 02, 04, 03 to match the formatter's parameter order.
            return TextUtils.FormatPersonName(_debtor.Column02, _debtor.Column04, _debtor.Column03);
        }

        /// <summary>
        /// Факс
        /// </summary>
        private string getFax()
        {
            if (!_debtor.IsColumn12Null())
                return _debtor.Column12;
            return string.Empty;
        }

        /// <summary>
        /// Членство
        /// </summary>
        private string getMemberOf()
        {
            if (!_debtor.IsColumn16Null())
                return _debtor.Column16;
            return string.Empty;
        }

        /// <summary>
        /// ИНН должника
        /// </summary>
        private string getDebtorInn()
        {
            return StringTable.EJf();
        }

        /// <summary>
        /// КПП должника
        /// </summary>
        private string getDebtorKpp()
        {
            return StringTable.LocalText566();
        }

        /// <summary>
        /// Адрес должника
        /// </summary>
        private string getDebtorAddress()
        {
            return StringTable.EJG();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The browser fills a fixed-size 1200 by 800 window, with its context menu and scroll bars
        /// disabled.
        /// </summary>
        private void InitializeComponent()
        {
            this.webBrowser1 = new WebBrowser();
            this.SuspendLayout();
            // 
            // webBrowser1
            // 
            this.webBrowser1.Dock = DockStyle.Fill;
            this.webBrowser1.IsWebBrowserContextMenuEnabled = false;
            this.webBrowser1.Location = new Point(0, 0);
            this.webBrowser1.MinimumSize = new Size(20, 20);
            this.webBrowser1.Name = "webBrowser1";
            this.webBrowser1.ScrollBarsEnabled = false;
            this.webBrowser1.Size = new Size(1200, 800);
            this.webBrowser1.TabIndex = 0;
            // 
            // ReportBrowserForm
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new Size(1200, 800);
            this.Controls.Add(this.webBrowser1);
            this.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ReportBrowserForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = StringTable.EJh();
            this.ResumeLayout(false);
        }
    }

}
