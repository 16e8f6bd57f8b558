/*
 * Hosts a browser page for the payments of one debt and answers its calls through public methods
 * of this COM-visible class, passing JSON or plain strings. ReadVersionInfo lists the debt's
 * transactions, led by a remaining-amount record when payments fall short. Configure opens
 * DebtRecordsDialog and returns the chosen transactions as repayments. IsUnit confirms a deletion
 * and, for a payment, removes it and lowers the debtor's Ceiling. SetVersion and ReadUnit store a
 * result in Result or Amount and close with DialogResult.OK, and ReadVersion returns the current
 * Result. The constructor only stores its arguments; data is loaded when the page calls in.
 */
namespace App.DebtDialogs;

using Newtonsoft.Json;
using Bankruptcy.Core;
using App.Views;
using App.Resources;
using App.DocumentScanning;
using Accounts;
using AmaCore;
using Api;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Web.Script.Serialization;
using System.Windows.Forms;

using log4net;

[ComVisible(true)]
public class DebtOperationsForm : BrowserFormBase, IFormClient
{
    private static readonly ILog log = LogManager.GetLogger(typeof(DebtOperationsForm));
    private readonly JavaScriptSerializer jscript = new JavaScriptSerializer();
    private readonly Guid paymentId = Guid.Empty;
    private readonly Guid debtId = Guid.Empty;
    private readonly IDocumentWorkspace srv;
    /// <summary>
    /// Its first Debtors row has Ceiling lowered and is saved when IsUnit deletes a payment.
    /// </summary>
    private DebtorsDataSet person;
    private readonly string paymentsTotal = string.Empty;
    /// <summary>
    /// Set by ReadUnit, or by IsUnit to the new Ceiling, always with the comma separator swapped
    /// for the dot separator.
    /// </summary>
    public string Amount = string.Empty;
    /// <summary>
    /// Debt total as text; ReadVersionInfo counts an empty value as zero, and it is also handed to
    /// DebtRecordsDialog.
    /// </summary>
    private readonly string toPaySumm = string.Empty;
    /// <summary>
    /// Starts as the schedule passed in for editing and is replaced by SetVersion.
    /// </summary>
    public RepaymentSchedule Result;
    private IContainer components;

    public DebtOperationsForm(Guid debtId, IDocumentWorkspace platejCom, Guid paymentId, string paysumm, string debtSumm, DebtorsDataSet person, RepaymentSchedule editing)
    {
        this.InitializeComponent();
        InitComponents();
        this.debtId = debtId;
        this.person = person;
        srv = platejCom;
        this.paymentId = paymentId;
        toPaySumm = debtSumm;
        paymentsTotal = paysumm;
        Result = editing;
    }

    private void InitComponents()
    {
        int defWidth = 747;
        int defHeight = 470;

        ClientSize = new Size(defWidth, defHeight);
        float dpiXRatio = 1;
        float dpiYRatio = 1;
        const float defDpi = 96f;

        using (Graphics g = this.CreateGraphics())
        {
            dpiXRatio = g.DpiX / defDpi;
            dpiYRatio = g.DpiY / defDpi;
        }
        // Scale multiplies the 747×470 client size by DPI over 96; at 144 DPI (ratio 1.5) that
        // gives about 1120×705.
        Scale(new SizeF(dpiXRatio, dpiYRatio));

        System.Drawing.Rectangle workingRectangle = Screen.PrimaryScreen.WorkingArea;
        int maxHeight = (int)(workingRectangle.Height * 0.8);
        int maxWidth = (int)(workingRectangle.Width * 0.8);

        // Only on scaled screens is the window clamped to 80% of the primary working area and
        // moved to its edge; for example, a 1000-pixel-high area gives a maxHeight of 800.
        if (dpiYRatio > 1 && Height > maxHeight)
        {
            Height = maxHeight;
            Top = 0;
        }

        if (dpiXRatio > 1 && Width > maxWidth)
        {
            Width = maxWidth;
            Left = 0;
        }
        ResumeLayout(false);
    }

    private void OnFormLoad(object sender, EventArgs _)
    {
        browser.Navigate(AppPaths.DebtPaymentsPagePath());
        base.HookContextMenu();
        this.LogInfo(Text);
    }

    public string ReadVersion()
    {
        return RepaymentExtensions.ToJson(Result);
    }
    public string Configure(bool isEditMode)
    {
        string result = StringTable.EmptyResult();

        var slForm = new DebtRecordsDialog(debtId, srv, paymentId, toPaySumm, isEditMode);
        // The workspace is saved before the modal dialog opens.
        srv.Save();
        slForm.ShowDialog(this);
        // Any result other than OK returns EmptyResult().
        if (slForm.DialogResult == DialogResult.OK)
        {
            result = JsonConvert.SerializeObject(RepaymentExtensions.ToRepayments(slForm.SelectedTransactions));
        }
        return result;
    }

    /// <summary>
    /// список платежей
    /// </summary>
    ///
    public string ReadVersionInfo()
    {
        AccountDataSet payments = AccountRepository2.LoadFlagged(debtId, false);
        List<object> payList = new List<object>();
        double debtSumm = toPaySumm == string.Empty ? 0 : Convert.ToDouble(toPaySumm);
        double paymentSumm = 0;
        foreach (var payment in payments.Transactions)
        {
            paymentSumm += payment.IsFeeNull() ? 0 : Convert.ToDouble(payment.Fee);
        }
        // A warning record comes first when the debt is positive and fees fall short. For example,
        // a debt of 1000 with fees of 300 and 200 leaves 500, giving (false, "", "", "500", ""). A
        // zero or fully paid debt adds no such record.
        if (payments.Transactions.Count >= 0 && debtSumm > 0 && paymentSumm < debtSumm)
        {
            //предупреждение о необходимости оплаты
            bool isSaved = false;
            string payDocNum = string.Empty;
            string paytermperiod = string.Empty;
            double left = debtSumm - paymentSumm;

            var record = new Quintuple<bool, string, string, string, string>(
                    isSaved,
                    payDocNum,
                    paytermperiod,
                    left.ToString().Replace(StringTable.CommaSeparator(), StringTable.DotSeparator()),
                    string.Empty);
            payList.Add(record);
        }

        foreach (var payment in payments.Transactions)
        {
            bool isSaved = false;
            string payDocDate = payment.IsPaymentDateNull() ? string.Empty : payment.PaymentDate.ToShortDateString();
            string payTermPeriod = payment.IsPeriodNull() ? string.Empty : payment.Period;
            // A null fee is shown as ZeroAmount().
            string payDocSum = payment.IsFeeNull() ? StringTable.ZeroAmount() : payment.Fee.ToString();

            // Transaction records end with TransactionId, where the warning record ends with an
            // empty string.
            var record = new Quintuple<bool, string, string, string, Guid>(
                isSaved,
                payDocDate,
                payTermPeriod,
                payDocSum,
                payment.TransactionId);
            payList.Add(record);
        }

        return jscript.Serialize(payList);
    }

    public void SetVersion(string jsonDisputMaterials)
    {
        this.Result = RepaymentSchedule.FromJson(jsonDisputMaterials);
        this.DialogResult = DialogResult.OK;
        this.Close();
    }
    public string ReadUnit(string value)
    {
        this.Amount = value.Replace(StringTable.CommaSeparator(), StringTable.DotSeparator());
        DialogResult = DialogResult.OK;
        this.Close();
        return this.Amount;
    }
    /// <summary>
    /// A null id stands for the debt itself: after confirmation only a tracking event is sent and
    /// true is returned. Otherwise the payment is loaded, marked deleted and its fee subtracted
    /// from Debtors[0].Ceiling, then both are saved. For example, a Ceiling of 1500 and a fee of
    /// 400 leave 1100. A declined prompt returns false with nothing changed.
    /// </summary>
    public bool IsUnit(string PaymentId)
    {
        if (PaymentId == null)
            if (MessageDisplay.ConfirmYesNo(this, StringTable.ConfirmDeleteDebtText()))
            {
                ReportUploader.GetInstance().Track(StringTable.ActionLogCategory(), StringTable.ActionLogAction(), StringTable.DebtPaymentDeletedText());
                return true;
            }
            else
                return false;
        else
            if (MessageDisplay.ConfirmYesNo(this, StringTable.ConfirmDeletePaymentText()))
        {
            AccountDataSet pay = AccountRepository2.LoadByGuid(new Guid(PaymentId), null);
            pay.Transactions[0].MarkDeleted();
            person.Debtors[0].Ceiling -= System.Convert.ToDouble(pay.Transactions[0].Fee);
            this.Amount = person.Debtors[0].Ceiling.ToString().Replace(StringTable.CommaSeparator(), StringTable.DotSeparator());
            AccountRepository2.SaveChanges(pay);
            OrderDataAccess.UpdateModified(person, null);
            ReportUploader.GetInstance().Track(StringTable.ActionLogCategory(), StringTable.ActionLogAction(), StringTable.DebtPaymentDeletedText());
            return true;
        }
        else 
            return false;
    }
    
    public void WriteText(string DescrId)
    {
        // DescrId must parse as a Guid; the workspace navigates to it with this form as owner.
        srv.Navigate(new Guid(DescrId), this);
    }

    private void OnFormClosing(object sender, FormClosingEventArgs _)
    {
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
    /// ControlBox is off, so there are no title-bar buttons; SetVersion and ReadUnit close the form
    /// with OK.
    /// </summary>
    private void InitializeComponent()
    {
        this.SuspendLayout();
        this.AutoScaleDimensions = new SizeF(96F, 96F);
        this.AutoScaleMode = AutoScaleMode.Dpi;
        this.Font = new Font(StringTable.DefaultFontName(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
        this.FormBorderStyle = FormBorderStyle.FixedDialog;
        this.Location = new Point(0, 0);
        this.ControlBox = false;
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.Name = StringTable.DebtOperationsFormName();
        this.StartPosition = FormStartPosition.CenterParent;
        this.Text = StringTable.DebtFormTitle();
        this.FormClosing += new FormClosingEventHandler(this.OnFormClosing);
        this.Load += new EventHandler(this.OnFormLoad);
        this.ResumeLayout(false);
    }
}
