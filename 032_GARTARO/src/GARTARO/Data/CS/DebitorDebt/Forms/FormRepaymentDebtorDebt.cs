/*
 * Hosts a page in the form's WebBrowser for viewing and editing the repayments of one debtor debt,
 * and returns either a model or a total to the caller. The page reads the
 * RepaynmentDebtorDebtModel JSON through GetData and the linked income transactions through
 * GetIncomeForDebtorDebtId. Adding opens FormAddRepayment modally. Deleting a stored repayment
 * unlinks its transaction, lowers sum_repaid_debtor on the first DeptorsDebt row, and saves both.
 * SaveAndCloseForm replaces _repaynmentDebtorDebt and SaveItogo sets ItogoRepayment; both then
 * close with DialogResult.OK, after which the caller reads that field.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using OBVEVO.Data;
using System.Runtime.InteropServices;
using OBVEVO.WebForms.Interfaces.BrowsersExternal.BankruptyDebt;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms;
using OBVEVO.WebForms.Forms;
using OBVEVO.Common;
using OBVEVO.Analytics;
using OBVEVO.UIBase;
using GARTARO.Data.CS.DebitorDebt.Model;

namespace GARTARO.Data.CS.DebitorDebt.Forms
{
    [ComVisible(true)]
    public class FormRepaymentDebtorDebt : WebBrowserFormBase, IExternalRepaymentDebtorDebt
    {

        // Общие данные
        private Guid _debtorDebtId = Guid.Empty;
        private IDebtorDebtBridge _debtorDebtBridge;
        /// <summary>
        /// The debt's dataset; DeleteRepayment edits and saves its first row, so it must hold at
        /// least one row.
        /// </summary>
        private DeptorsDebtDS _deptorsDebtDS;

        //Описание данных, выводимых на экран
        public RepaynmentDebtorDebtModel _repaynmentDebtorDebt;

        /// <summary>
        /// Original debt amount as text, parsed in the current culture by GetIncomeForDebtorDebtId;
        /// an empty value counts as no amount.
        /// </summary>
        private string _originalDebtAmount = string.Empty;
        private string _debitorName = string.Empty;
        private Guid _manProcId = Guid.Empty;
        private System.Web.Script.Serialization.JavaScriptSerializer serializer = new System.Web.Script.Serialization.JavaScriptSerializer();

        /// <summary>
        /// Total repaid, using a dot as decimal separator, set by SaveItogo or by the deletion of a
        /// stored repayment.
        /// </summary>
        public string ItogoRepayment = string.Empty;

        //Выводит в логе описание ошибки
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(FormRepaymentDebtorDebt));

        public FormRepaymentDebtorDebt(Guid debtorDebtId, IDebtorDebtBridge debtorDebtBridge, Guid manProcId, string sumReapid, string debitorName, DeptorsDebtDS deptorsDebtDS, RepaynmentDebtorDebtModel repaynmentDebtorDebt)
        {
            InitializeComponent();
            InitializeSize();
            _debtorDebtId = debtorDebtId;
            _deptorsDebtDS = deptorsDebtDS;
            _debtorDebtBridge = debtorDebtBridge;
            _manProcId = manProcId;
            _originalDebtAmount = sumReapid;
            _debitorName = debitorName;
            _repaynmentDebtorDebt = repaynmentDebtorDebt;
        }

        #region  Инициализация размера формы

        /// <summary>
        /// Same sizing as the income list form, but with a 470 client height. At 96 DPI both
        /// factors are 1, so the form keeps its size and is not clamped even on a small screen.
        /// </summary>
        private void InitializeSize()
        {
            int desirableWidth = 747;
            int desirableHeight = 470;
            ClientSize = new Size(desirableWidth, desirableHeight);

            // Узнаем масштаб экрана
            float HDpi = 1, VDpi = 1, standartSize = 96;
            using (System.Drawing.Graphics gr = this.CreateGraphics())
            {
                HDpi = gr.DpiX / standartSize;
                VDpi = gr.DpiY / standartSize;
            }

            // Устанавливаем масштаб
            Scale(new SizeF(HDpi, VDpi));

            // Получаем рабочую область экрана
            Rectangle r = Screen.PrimaryScreen.WorkingArea;

            // Предельные размеры 80%
            int maxHeight = Convert.ToInt32((double)r.Height * 0.8);
            int maxWidth = Convert.ToInt32((double)r.Width * 0.8);

            // корректируем размер и положение формы
            if (VDpi > 1 && Height > maxHeight)
            {
                Height = maxHeight;
                Top = 0;
            }

            if (HDpi > 1 && Width > maxWidth)
            {
                Width = maxWidth;
                Left = 0;
            }

            ResumeLayout(false);
        }

        #endregion

        #region Overrides-обработчики событий формы

        private void FormAddRepayment_Load(object sender, EventArgs e)
        {
            WebBrowser.Navigate(PathHelper.FormRepaymentDebtorDebt);
            SetContextMenuItemForInputElement();
            SendScreenToGoogleAnalitycs(Text);
        }

        public string GetData()
        {
            // Serialization is delegated to the model passed to the constructor or replaced by
            // SaveAndCloseForm.
            return _repaynmentDebtorDebt.GetJson();
        }

        public string AddRepaynment(bool openFormOnLink)
        {
            // This form is the owner of the nested dialog; statistics are sent before it shows,
            // whether or not the user confirms.
            FormAddRepayment formAddRepay = new FormAddRepayment(_debtorDebtId, _debtorDebtBridge, _manProcId, _debitorName, openFormOnLink);
            _debtorDebtBridge.SendStatisticsToDatamartAddRepayment();
            formAddRepay.ShowDialog(this);
            if (formAddRepay.DialogResult == DialogResult.OK)
            {
                // Only an OK result yields the JSON list of the new repayments; any other result
                // returns an empty string.
                return Newtonsoft.Json.JsonConvert.SerializeObject(formAddRepay.transactionInfos.GetRepaynmentInfoList());
            }
            return "";
        }

        public string GetIncomeForDebtorDebtId()
        {
            // A first pass sums the transaction amounts into balance. A remainder row with only R
            // set is put first when an original amount exists and is not yet covered. Example: an
            // original "10000" and transactions of 3000 and 2000 give balance 5000 and a first row
            // with R "5000", followed by the two transaction rows. If balance reaches 10000, no
            // remainder row appears.
            AccountDS accountDS = OBVEVO.Data.BO.AccountTransactionBO.GetAllIncomeTransactionByDebtorDebtId(_debtorDebtId, false);
            List<object> transactionCells = new List<object>();
            double ammountSave = _originalDebtAmount == string.Empty ? 0d : Convert.ToDouble(_originalDebtAmount);
            double balance = 0;
            foreach (AccountDS.AccountTransactionRow commentRow in accountDS.AccountTransaction)
            {
                balance += Convert.ToDouble(commentRow.amount);
            }
            if (accountDS.AccountTransaction.Count >= 0 && ammountSave > 0 && balance < ammountSave)
            {
                // The remainder uses a dot as decimal separator. Transaction rows keep the
                // culture's format and show "0,00" when amount is null.
                object transactionItem = new { D = false, M = string.Empty, S = string.Empty, R = (ammountSave - balance).ToString().Replace(",", "."), Id = string.Empty };
                transactionCells.Add(transactionItem);
            }
            foreach (AccountDS.AccountTransactionRow commentRow in accountDS.AccountTransaction)
            {
                object transactionItem = new { D = false, M = !commentRow.Ispayment_dateNull() ? commentRow.payment_date.ToShortDateString() : String.Empty, S = !commentRow.IspayerNull() ? commentRow.payer : String.Empty, R = !commentRow.IsamountNull() ? commentRow.amount.ToString() : "0,00", Id = commentRow.transaction_id };
                transactionCells.Add(transactionItem);
            }
            return serializer.Serialize(transactionCells);
        }

        public void SaveAndCloseForm(string json)
        {
            // Replaces the model with the one parsed from the page's JSON.
            _repaynmentDebtorDebt = RepaynmentDebtorDebtModel.GetRepaynmentDebtorDebt(json);
            DialogResult = DialogResult.OK;
            Close();
        }

        public string SaveItogo(string itogo)
        {
            // Example: "1234,5" becomes "1234.5", and the same string is returned.
            ItogoRepayment = itogo.Replace(",", ".");
            DialogResult = DialogResult.OK;
            Close();
            return ItogoRepayment;
        }

        public bool DeleteRepayment(string idIncome)
        {
            // A null id stands for a row with no stored transaction. After confirmation the method
            // only records the action and returns true, saving nothing. A declined prompt in
            // either branch returns false.
            if (idIncome == null)
            {
                if (OBVEVO.Common.Alert.YesNo(this, "Вы уверены, что хотите удалить выбранную запись?"))
                {
                    GoogleAnalytics.Instance().SendAction("Конкурсная масса", "Дебиторская задолженность", "Удаление погашения ");
                    return true;
                }
            }
            else
            {
                if (OBVEVO.Common.Alert.YesNo(this, "Будет удалена только запись о погашении дебиторской задолженности. Доход в разделе денежные операции будет сохранен. Удалить запись?"))
                {
                    // idIncome must be a Guid string, and the transaction must exist, since item
                    // [0] is read.
                    AccountDS accountDS = OBVEVO.Data.BO.AccountTransactionBO.GetById(new Guid(idIncome), null);
                    accountDS.AccountTransaction[0].Setdebtor_debt_idNull();
                    // Example: sum_repaid_debtor 5000 and a deleted amount of 2000 leave 3000, so
                    // ItogoRepayment becomes "3000". The transaction is only unlinked from the
                    // debt, not deleted.
                    _deptorsDebtDS.DeptorsDebt[0].sum_repaid_debtor -= Convert.ToDouble(accountDS.AccountTransaction[0].amount);
                    ItogoRepayment = _deptorsDebtDS.DeptorsDebt[0].sum_repaid_debtor.ToString().Replace(",", ".");
                    // The transaction is saved before the debt row, and both updates run only
                    // after the user confirms.
                    OBVEVO.Data.BO.AccountTransactionBO.Update(accountDS);
                    OBVEVO.Data.BO.DeptorDebtsBO.Update(_deptorsDebtDS, null);
                    GoogleAnalytics.Instance().SendAction("Конкурсная масса", "Дебиторская задолженность", "Удаление погашения ");
                    return true;
                }
            }
            return false;
        }

        public void OpenIncomeProps(string idIncome)
        {
            // new Guid throws FormatException when idIncome is not in a Guid format.
            _debtorDebtBridge.OpenIncomeProps(new Guid(idIncome), this);
        }

        #endregion

        #region Методы панели событий контролов формы
        private void FormAddRepayment_FormClosing(object sender, FormClosingEventArgs e)
        {
        }
        #endregion

        #region Реализация IDisposable

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private System.ComponentModel.IContainer components;

        #endregion

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            this.SuspendLayout();
            // 
            // FormRepaymentDebtorDebt
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Location = new System.Drawing.Point(0, 0);
            this.ControlBox = false;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormRepaymentDebtorDebt";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Погашение дебиторской задолженности";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormAddRepayment_FormClosing);
            this.Load += new System.EventHandler(this.FormAddRepayment_Load);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
