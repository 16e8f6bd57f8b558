/*
 * Edits the sale properties of a debtor-debt record in a dialog. The constructor copies an
 * incoming DebtSaleData into the controls and loads the account transactions linked to the debt;
 * ValidateControls reruns on every edit of the date, price, document number and sold flag and
 * enables OK only when the current values pass. OK builds a new DebtSaleData from the controls,
 * serializes it to JSON in DebtSale and closes with DialogResult.OK. If the price changed while
 * linked transactions exist, the user is asked first, and the linked income may be updated or the
 * dialog aborted. Unchecking a debt that was sold on entry offers to delete its linked
 * transactions at once.
 */
using OBVEVO.Common.CS;
using static OBVEVO.Common.Util;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.UIBase;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using GARTARO.Data.CS.DebitorDebt.Model;
using GARTARO.UserPermission;
using Newtonsoft.Json;
using System.Web.Script.Serialization;
using GARTARO.Domain.DebtorDebt;

namespace GARTARO.Data.CS.DebitorDebt.Forms
{
    public partial class FormDebtSaleProps : Form
    {
        /// <summary>
        /// Rebuilt on every ValidateControls call, so its Validated flag reflects only the checks
        /// of the latest pass.
        /// </summary>
        protected ValidationContext _validator;
        bool isFizPerson = false;
        private Guid procedureId;
        private Guid manProcId;
        GARTARO.Data.CS.DebitorDebt.Model.IDebtorDebtBridge _debtorDebtBridge;
        private Guid debitorDebtId;
        private AccountDS accountDS;
        private GARTARO.Data.CS.DebitorDebt.Model.ISaleObjectKMBridge _saleObjectKMBridge;
        /// <summary>
        /// Both values are captured from the incoming data. oldIsSold detects an uncheck of a sale
        /// that already existed. oldSold detects a price change, and it stays 0 when SoldSum is
        /// empty, which turns off the price-change prompt in btnOk_Click.
        /// </summary>
        private bool oldIsSold;
        private double oldSold;
        /// <summary>
        /// The incoming object is not changed by OK; Load reads its method and paid flag, and the
        /// edited result comes back only through DebtSale.
        /// </summary>
        private readonly GARTARO.Domain.DebtorDebt.DebtSaleData _debtSaleData;
        public GARTARO.Domain.DebtorDebt.DebtSaleData GetDebtSaleData => _debtSaleData;

        /// <summary>
        /// The combo box index maps straight into this list on Load and on OK, and stored values
        /// are matched by exact text, whitespace included, so reordering or editing entries changes
        /// how saved records are read.
        /// </summary>
        private readonly List<string> methodImplementations = new List<string>(new string[]
        {           
             "открытые торги в форме аукциона (первоначальные)",
             "открытые торги в форме аукциона (повторные)",
             "закрытые торги в форме аукциона (первоначальные)",
             "закрытые торги в форме аукциона (повторные)",
             "открытые торги в форме конкурса (первоначальные)",
             "открытые торги в форме конкурса (повторные)",
             "закрытые торги в форме конкурса (первоначальные)",
             "закрытые торги в форме конкурса (повторные)",
             "торги посредством публичного предложения ",
             "прямой договор",
        });
        /// <summary>
        /// Holds the JSON of the edited data after OK and is set to null when the dialog aborts.
        /// </summary>
        public string DebtSale = string.Empty;
 

        public FormDebtSaleProps(GARTARO.Domain.DebtorDebt.DebtSaleData debtSaleData, bool isPhysical, Guid procedureId, Guid manProcId,
            IDebtorDebtBridge debtorDebtBridge, bool isProcedureKPOrRI, Guid debitorDebtId, ISaleObjectKMBridge saleObjectKMBridge)
        {
            this._debtSaleData = debtSaleData;
            InitializeComponent();
            // InitializeControls runs before isFizPerson, oldIsSold and accountDS are set. Its
            // validation pass sees the box unchecked and oldIsSold false, so the uncheck branch,
            // which reads accountDS, is not reached.
            InitializeControls();
            this.isFizPerson = isPhysical;
            this._debtorDebtBridge = debtorDebtBridge;
            this.manProcId = manProcId;
            this.procedureId = procedureId;
            this.debitorDebtId = debitorDebtId;

            // Checking the box fires chbIsSold_CheckedChanged and ValidateControls. isFizPerson is
            // already set, so the method controls get the right visibility, and oldIsSold is still
            // false here.
            chbIsSold.Checked = debtSaleData.IsSold;
            this.oldIsSold = debtSaleData.IsSold;

            btnGenerateDogovor.Enabled = isProcedureKPOrRI;
            txtSoldSum.Text = debtSaleData.SoldSum;

            if (!String.IsNullOrEmpty(debtSaleData.SoldSum))
            {
                // Parsed with the current culture; the value is compared with the edited price on
                // OK.
                oldSold = Convert.ToDouble(debtSaleData.SoldSum);
            }
            txtSoldDocNum.Text = debtSaleData.SoldDocNum;
            cbShowInReport.Checked = debtSaleData.IsNotesShown;
            if (debtSaleData.SoldDate != String.Empty)
            {
                mtbSoldDate.Text = debtSaleData.SoldDate;
            }
            txtNotes.Text = debtSaleData.Notes;
            _saleObjectKMBridge = saleObjectKMBridge;

            // Runs last, after the text assignments above have already fired ValidateControls with
            // accountDS still null. That works because the uncheck branch needs the box unchecked
            // while oldIsSold is true.
            LoadAccountTransaction();
        }
  
        public void btnOk_Click(object sender, EventArgs e)
        {
            // The date is parsed and reformatted to the short date format; an incomplete or
            // invalid mask gives an empty string.
            var item = new GARTARO.Domain.DebtorDebt.DebtSaleData
            {
                IsSold = chbIsSold.Checked,
                SoldSum = txtSoldSum.Text,
                SoldDocNum = txtSoldDocNum.Text,
                SoldDate = ValidationContext.DateIsValid(mtbSoldDate, false) ? DateTime.Parse(mtbSoldDate.Text).ToShortDateString() : string.Empty,
                Notes = txtNotes.Text,
                IsNotesShown = cbShowInReport.Checked
            };
            // The method and paid flag are kept only for a sold debt and are cleared otherwise,
            // even if the controls still hold values.
            if (item.IsSold)
            {
                item.MethodImplementation = cmbMethodImplementation.SelectedIndex == -1 ? null : methodImplementations[cmbMethodImplementation.SelectedIndex];
                item.IsSalePaid = cbPaid.Checked;
            }
            else
            {
                item.MethodImplementation = null;
                item.IsSalePaid = false;
            }

            // Example: oldSold 1000 and new price 1200 with one linked row. On confirmation the
            // row amount becomes 1200 and is written to the database before the dialog closes. On
            // cancel nothing is updated, but the new data is still returned.
            if (accountDS != null && accountDS.AccountTransaction.Count > 0)
            {
                double sold = string.IsNullOrEmpty(txtSoldSum.Text) ? 0 : Convert.ToDouble(txtSoldSum.Text);
                if (oldSold != 0 && oldSold != sold)
                {
                    if (accountDS.AccountTransaction.Count == 1)
                    {
                        if (AlertCS.OkCancelInfo(this, "Вы изменили Цену продажи объекта \r\nВ связанный доход будут внесены изменения"))
                        {
                            accountDS.AccountTransaction[0].amount = Convert.ToDecimal(sold);
                            AccountTransactionBO.Update(accountDS);

                        }
                    }
                    else if (accountDS.AccountTransaction.Count > 1)
                    {
                        // With several linked rows the bridge shows its own prompt; declining
                        // aborts without returning data.
                        if (_saleObjectKMBridge.OpenMessageboxWithLink())
                        {
                            oldSold = sold;
                        }
                        else
                        {
                            DebtSale = null;
                            DialogResult = DialogResult.Abort;
                            Close();
                            return;
                        }
                    }
                }
            }

            DebtSale = JsonConvert.SerializeObject(item);
            DialogResult = DialogResult.OK;
            Close();
        }



        public void btnGenerateDogovor_Click(object sender, EventArgs e)
        {
            // The document type depends on whether the debtor is a physical person. The lookup
            // result is indexed at 0, so nothing is opened when no action document of that type
            // exists for the procedure.
            Guid dgObjectsDocumentTypeId = new Guid("{000027E1-0000-0000-0000-000000000000}");
            if (isFizPerson)
                dgObjectsDocumentTypeId = new Guid("{000028C2-0000-0000-0000-000000000000}");

            var activeAD = ActionDocumentBO.GetByDocumentAndProcedure(procedureId, dgObjectsDocumentTypeId);
            if (activeAD == null || activeAD.ActionDocument.Count == 0)
                return;
            _debtorDebtBridge.OpenDocumentForm(dgObjectsDocumentTypeId, activeAD.ActionDocument[0].action_id, manProcId, this, debitorDebtId);
        }

        /// <summary>
        /// When the mask is empty, the caret is moved to the start. BeginInvoke posts the move so
        /// it runs after the pending click or focus handling, which would otherwise place the caret
        /// where the user clicked.
        /// </summary>
        void date_Entered(object sender, EventArgs e)
        {
            MaskedTextBox mtbThis = sender as MaskedTextBox;
            if (mtbThis != null && mtbThis.Text == "  .  .")
            {
                BeginInvoke(new MethodInvoker(() => { mtbThis.Select(0, 0); }));
            }
        }

        void InitializeControls()
        {
            mtbSoldDate.TextChanged += new EventHandler(ValidateControls);
            txtSoldSum.TextChanged += new EventHandler(ValidateControls);
            txtSoldDocNum.TextChanged += new EventHandler(ValidateControls);

            // An empty price is shown as a formatted zero before the first validation pass.
            if (txtSoldSum.Text.Trim() == "")
                txtSoldSum.Text = StringUtil.FormatCurrency(0d);

            ValidateControls(null, null);
        }

        public void ValidateControls(object sender, EventArgs e)
        {
            _validator = new ValidationContext();
            _validator.Initialize();

            // The date format is always checked but is optional. For a sold debt the document
            // number and date are required, and the price must be at least 0.01.
            _validator.ValidateDate(mtbSoldDate, false);
            if (chbIsSold.Checked)
            {
                _validator.ValidateRequired(txtSoldDocNum);
                _validator.ValidateCurrency(txtSoldSum, 0.01, double.MaxValue);
                _validator.ValidateRequired(mtbSoldDate);
            }
            else
            {
                _validator.MarkValid(txtSoldDocNum);
                _validator.MarkValid(txtSoldSum);
                _validator.MarkValid(mtbSoldDate);
            }

            // The reload happens before the fields are reset, because each reset re-enters this
            // method through TextChanged and reads accountDS again. Answering No re-checks the
            // box, which reruns validation through CheckedChanged. Both paths return without
            // touching btnOk.Enabled.
            if (!chbIsSold.Checked && this.oldIsSold && accountDS.AccountTransaction.Count > 0)
            {
                string message = String.Empty;
                if (accountDS.AccountTransaction.Count == 1)
                {
                    message = "У данного объекта есть связанный доход \r\nУдалить доход от продажи объекта?";
                }
                else
                {
                    message = "У данного объекта есть связанные записи \r\nУдалить записи о продаже объекта?";
                }
                if (AlertCS.YesNo(this, message))
                {
                    List<Guid> transactions = new List<Guid>();
                    foreach (AccountDS.AccountTransactionRow item in accountDS.AccountTransaction)
                    {
                        transactions.Add(item.transaction_id);
                    }
                    // The deletion is written at once, independent of whether the dialog later
                    // ends with OK or Cancel.
                    AccountTransactionBO.Delete(transactions);
                    LoadAccountTransaction();

                    txtSoldDocNum.Text = String.Empty;
                    txtSoldSum.Text = "0,00";
                    mtbSoldDate.Text = String.Empty;
                    this.DialogResult = DialogResult.None;
                    return;
                }
                else
                {
                    chbIsSold.Checked = true;
                    this.DialogResult = DialogResult.None;
                    return;
                }
            }

            btnOk.Enabled = _validator.Validated;
        }

        /// <summary>
        /// Link layout by row count. With 0 rows nothing is shown. With 1 row the income link moves
        /// up and is renamed. With more rows, a transfer link appears when exactly two rows have
        /// type 3 or exactly two have type 1.
        /// </summary>
        void LoadAccountTransaction()
        {
            accountDS = AccountTransactionBO.GetRecordForDebtoDebtId(debitorDebtId);
            if (accountDS.AccountTransaction.Count == 0)
            {
                lblTransaction.Visible = false;
                lnkIncome.Visible = false;
                lnkTransfer.Visible = false;
                return;
            }
            else if (accountDS.AccountTransaction.Count == 1)
            {
                lblTransaction.Visible = false;
                lnkIncome.Visible = true;
                lnkIncome.Text = "Связанный доход";
                lnkTransfer.Visible = false;
                lnkIncome.Location = new Point(275, 75);
                return;
            }
            else
            {
                lblTransaction.Visible = true;
                lnkIncome.Visible = true;
                lnkIncome.Location = new Point(275, 100);
                if (accountDS.AccountTransaction.Where(x => x.transaction_type == 3).Count() == 2)
                {
                    lnkTransfer.Visible = true;
                    lnkTransfer.Text = "Перенос задатка";
                    return;
                }
                else if (accountDS.AccountTransaction.Where(x => x.transaction_type == 1).Count() == 2)
                {
                    lnkTransfer.Visible = true;
                    lnkTransfer.Text = "Поступление задатка";
                }
            }
        }

        /// <summary>
        /// Opens the second row, which exists whenever this link is visible because that needs more
        /// than one row.
        /// </summary>
        private void lnkTransfer_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            _saleObjectKMBridge.OpenAccountTransactionForm(manProcId, accountDS.AccountTransaction[1]);
        }

        /// <summary>
        /// Opens the first row; the link is visible only when at least one row exists.
        /// </summary>
        private void lnkIncome_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            _saleObjectKMBridge.OpenAccountTransactionForm(manProcId, accountDS.AccountTransaction[0]);
        }

        private void FormDebtSaleProps_Load(object sender, EventArgs e)
        {
            cmbMethodImplementation.Items.AddRange(methodImplementations.ToArray());
            // IndexOf gives -1 for a null or unknown stored text, which leaves no selection, and
            // OK then stores null.
            cmbMethodImplementation.SelectedIndex = methodImplementations.IndexOf(this.GetDebtSaleData.MethodImplementation);
            cbPaid.Checked = this.GetDebtSaleData.IsSalePaid;
            AddIcon();
        }

        private void AddIcon()
        {
            iconQuestion.Image = IconList.GetImage("help_icon.png");
            // The tooltip stays up for 10 seconds.
            toolTip.AutoPopDelay = 10000;
            toolTip.SetToolTip(this.iconQuestion, "При установленной галочке текст примечания отобразиться в таблице с дебиторской задолженностью.\n" +
                "В процедурах РИ, УД примечание отобразиться в колонке \"Меры, принятые по взысканию\".\n" +
                "В процедурах КП, ОД, ВУ примечание отобразиться в колонке \"Примечание\".");
        }

        private void chbIsSold_CheckedChanged(object sender, EventArgs e)
        {
            // The method and paid controls are shown only for a sold debt of a physical person. OK
            // reads them for any sold debt, whether they are visible or not.
            var isVisible = chbIsSold.Checked && isFizPerson;
            lblMethodImplementation.Visible = isVisible;
            cmbMethodImplementation.Visible = isVisible;
            cbPaid.Visible = isVisible;
            ValidateControls(sender, e);
        }
    }
}
