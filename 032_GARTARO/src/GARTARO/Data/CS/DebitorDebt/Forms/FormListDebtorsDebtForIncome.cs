/*
 * Shows a debtor's debts as a selectable list in a page hosted by the form's WebBrowser, and
 * returns the chosen debt's id to the caller. The constructor stores the debtor name and the debt
 * rows. On Load the form navigates to its page. Its COM-visible methods then give the page the
 * debtor name and a JSON list of debts built from those rows. When the page calls SaveDebtorDebts,
 * the selection lands in SelectedId and the form closes with DialogResult.OK, so the caller reads
 * SelectedId after ShowDialog returns OK.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using OBVEVO.Data;
using System.Runtime.InteropServices;
using OBVEVO.WebForms.Interfaces.BrowsersExternal.BankruptyDebt;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms;
using System.Drawing;

namespace GARTARO.Data.CS.DebitorDebt.Forms
{
    [ComVisible(true)]
    public class FormListDebtorsDebtForIncome : WebBrowserFormBase, IExternalistDebtorsDebtForIncome
    {
        /// <summary>
        /// Turns the anonymous row objects into the JSON array that GetAllDebtorDebtForName
        /// returns.
        /// </summary>
        private System.Web.Script.Serialization.JavaScriptSerializer serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
        private readonly Guid _manProcId = Guid.Empty;
        /// <summary>
        /// Rows supplied by the caller; the list must be non-null, because GetAllDebtorDebtForName
        /// enumerates it without a check.
        /// </summary>
        private List<OBVEVO.Data.DeptorsDebtDS.DeptorsDebtRow> listDebtorsDebt;
        public string SelectedIncome = string.Empty;
        private string _debitorName = string.Empty;
        /// <summary>
        /// Holds whatever string is passed to SaveDebtorDebts and stays empty if the form closes
        /// any other way.
        /// </summary>
        public string SelectedId = string.Empty;

        public FormListDebtorsDebtForIncome(Guid manProcId, string debitorName, List<OBVEVO.Data.DeptorsDebtDS.DeptorsDebtRow> deptorsDebtDS)
        {
            InitializeComponent();
            InitializeSize();
            _manProcId = manProcId;
            _debitorName = debitorName;
            listDebtorsDebt = deptorsDebtDS;
        }

        #region  Инициализация размера формы

        /// <summary>
        /// Sets a 747x370 client size and scales it by the screen DPI relative to 96. Only on a
        /// scaled screen does it then shrink the form to 80% of the primary working area and move
        /// it to that edge. Example: at 144 DPI both factors are 1.5, so the client grows to about
        /// 1120 wide; with a 1366-wide working area maxWidth is 1093, so Width becomes 1093 and
        /// Left becomes 0.
        /// </summary>
        private void InitializeSize()
        {
            int desirableWidth = 747;
            int desirableHeight = 370;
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
        //Выводит в логе описание ошибки
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(FormListDebtorsDebtForIncome));

        #region Взаимодействие с адаптером

        /// <summary>
        /// Получает список задолженностей дебитора
        /// </summary>
        public string GetAllDebtorDebtForName()
        {
            // Builds one entry per row, in list order. The label starts with the sum and " руб",
            // then adds " от " with the short date, the document reason and the number, each only
            // when that column is not null. Example: Summ 1500 with no date, reason "Договор" and
            // number "12" gives "1500 руб Договор 12". D starts false for every entry, and an
            // empty list yields "[]".
            List<object> listDebtorDebt = new List<object>();

            foreach (var debtorDebt in listDebtorsDebt)
            {
                string debtorName = string.Empty;
                debtorName += debtorDebt.Summ.ToString() + " руб";
                if (!debtorDebt.IsDebtDateNull())
                {
                    debtorName += " от " + debtorDebt.DebtDate.ToShortDateString();
                }
                if (!debtorDebt.Isdebt_document_reasonNull())
                {
                    debtorName += " " + debtorDebt.debt_document_reason;
                }
                if (!debtorDebt.Isdebt_number_reasonNull())
                {
                    debtorName += " " + debtorDebt.debt_number_reason;
                }
                object debtorNameToAdapter = new { D = false, Name = debtorName, Id = debtorDebt.ID };
                listDebtorDebt.Add(debtorNameToAdapter);
            }

            return serializer.Serialize(listDebtorDebt);
        }

        public string GetDebitorName()
        {
            return _debitorName;
        }

        public void SaveDebtorDebts(string selectedItem)
        {
            // The string is stored as given, without parsing; closing with OK is the signal on
            // which the caller reads it.
            SelectedId = selectedItem;
            DialogResult = DialogResult.OK;
            Close();
        }

        #endregion

        #region Overrides-обработчики событий формы

        private void FormListDebtorsDebt_Load(object sender, EventArgs e)
        {
            // Loads the page, sets up the input context menu, and reports the form title as the
            // screen name.
            WebBrowser.Navigate(PathHelper.FormListDebtorsDebtForIncome);
            SetContextMenuItemForInputElement();
            SendScreenToGoogleAnalitycs(Text);
        }

        private void FormListDebtorsDebt_FormClosing(object sender, FormClosingEventArgs e)
        {
        }

        #endregion

        #region Реализация IDisposable

        protected override void Dispose(bool disposing)
        {
            // Disposes designer components only on explicit disposal, then lets the base form
            // release the rest.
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
            // FormListDebtorsDebtForIncome
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Location = new System.Drawing.Point(0, 0);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormListDebtorsDebtForIncome";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Погашение дебиторской задолженности";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormListDebtorsDebt_FormClosing);
            this.Load += new System.EventHandler(this.FormListDebtorsDebt_Load);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
