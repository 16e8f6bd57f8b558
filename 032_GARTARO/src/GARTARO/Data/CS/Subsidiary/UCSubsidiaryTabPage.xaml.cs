/*
 * Shows a summary panel with three messages: a count of controlling persons, a count and sum of
 * violations, and a count and sum of people held liable. Init builds one business object per
 * message from a shared connection and procedure id, then fills all three messages. A click on a
 * group box raises SubsidiaryFormOpenning, opens a modal form on the matching tab, and after it
 * closes refreshes the messages and raises ContentUpdated. A warning image is shown only when
 * overdue liability records exist.
 */
namespace GARTARO.Data.CS.Subsidiary
{
    using GARTARO.Data.CS.Subsidiary;
    using OBVEVO.Common;
    using System;
    using System.Data;
    using System.Globalization;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Forms;
    using System.Windows.Input;

    public partial class UCSubsidiaryTabPage : System.Windows.Controls.UserControl
    {
        /// <summary>
        /// The three business objects stay null until Init runs; each update method checks for null
        /// and then leaves its default message.
        /// </summary>
        private GARTARO.Data.CS.Subsidiary.BO.ControlPersonBO controlPersonBO = null;
        private GARTARO.Data.CS.Subsidiary.BO.BankruptViewBO bankruptViewBO = null;
        private GARTARO.Data.CS.Subsidiary.BO.BankruptAttributionViewBO bankruptAttributionViewBO = null;
        private IDbConnection conn = null;
        /// <summary>
        /// Kept with the connection and bridge because each form opened from this page needs them.
        /// </summary>
        private Guid manprocId;
        private GARTARO.Data.CS.Subsidiary.Models.ISubsidiaryBridge subsidiaryBridge;

        public UCSubsidiaryTabPage()
        {
            InitializeComponent();
            // The warning image starts hidden and becomes visible only after an update finds
            // overdue records.
            CheckExclamationImageVisibility.Visibility = Visibility.Hidden;
        }

        public void Init(IDbConnection conn, Guid manprocId, GARTARO.Data.CS.Subsidiary.Models.ISubsidiaryBridge subsidiaryBridge)
        {
            this.controlPersonBO = new GARTARO.Data.CS.Subsidiary.BO.ControlPersonBO(conn, manprocId);
            this.bankruptViewBO = new GARTARO.Data.CS.Subsidiary.BO.BankruptViewBO(conn, manprocId);
            this.bankruptAttributionViewBO = new GARTARO.Data.CS.Subsidiary.BO.BankruptAttributionViewBO(conn, manprocId);
            this.conn = conn;
            this.manprocId = manprocId;
            this.subsidiaryBridge = subsidiaryBridge;

            // Fills the messages at once, so Init must be called before the page shows real
            // figures.
            this.UpdateData();
        }

        private const string ControlPersonDefaultMessage = "Контролирующих должника лиц не выявлено";
        private const string BankruptDefaultMessage = "Нарушений не выявлено";
        private const string BankruptAttributionDefaultMessage = "Нет лиц привлечённых к ответственности";

        /// <summary>
        /// Each step resets its message to the default first, so calling this again after data
        /// changes clears stale text.
        /// </summary>
        private void UpdateData()
        {
            this.UpdateControlPersonData();
            this.UpdateBankruptData();
            this.UpdateBankruptAttributionData();
        }

        private void UpdateControlPersonData()
        {
            this.ControlPersonMessage.Text = ControlPersonDefaultMessage;
            if (this.controlPersonBO != null)
            {
                int controlPersonCount = this.controlPersonBO.GetControlPersonCount();
                if (controlPersonCount > 0)
                {
                    this.ControlPersonMessage.Text = string.Format("Выявлено {0} лиц{1}, контролирующ{2} должника", controlPersonCount, controlPersonCount.GetWordEnding("о", "", ""), controlPersonCount.GetWordEnding("ее", "их", "их"));
                }
            }
        }

        private void UpdateBankruptData()
        {
            this.BankruptMessage.Text = BankruptDefaultMessage;
            if (this.bankruptViewBO != null)
            {
                // The aggregate supplies a Count and a decimal Sum; a zero count leaves the
                // default message in place.
                var agr = this.bankruptViewBO.GetBankruptViewAggregationData();
                if (agr.Count > 0)
                {
                    this.BankruptMessage.Text = string.Format("Выявлено {0} нарушен{1} на сумму {2} руб.", agr.Count, agr.Count.GetWordEnding("ие", "ия", "ий"), this.GetSumText(agr.Sum));
                }
            }
        }

        private void UpdateBankruptAttributionData()
        {
            this.BankruptAttributionMessage.Text = BankruptAttributionDefaultMessage;
            if (this.bankruptAttributionViewBO != null)
            {
                var attributedAgr = this.bankruptAttributionViewBO.GetBankruptAttributionViewAggregationData();
                var overdueAgr = this.bankruptAttributionViewBO.GetBankruptAttributionViewOverdueAggregationData();
                // The message counts and sums both sets combined, while the warning image below
                // depends on the overdue set alone.
                var agr = EFRSB.DB.AggregationData.Sum(attributedAgr, overdueAgr);
                if (agr.Count > 0)
                {
                    this.BankruptAttributionMessage.Text = string.Format("Привлечено {0} лиц{1} к ответственности в размере {2} руб.", agr.Count, agr.Count.GetWordEnding("о", "", ""), this.GetSumText(agr.Sum));
                }
                if (overdueAgr.Count > 0)
                {
                    this.CheckExclamationImageVisibility.Visibility = Visibility.Visible;
                }
                else 
                {
                    this.CheckExclamationImageVisibility.Visibility = Visibility.Hidden;
                }
            }
        }

        private string GetSumText(decimal sum)
        {
            IFormatProvider formatProvider = CultureInfo.InvariantCulture;
            // The invariant "N2" output is rewritten so groups split by spaces and decimals use a
            // comma: 1234567.5 gives "1,234,567.50", then "1 234 567.50", then "1 234 567,50". The
            // replacements must run in this order, or every separator would end up as a space.
            return sum.ToString("N2", formatProvider).Replace(",", " ").Replace(".", ",");
        }

        private void ControlPersonGroupBox_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            this.OpenSubsidiaryMainForm(SubsidiaryTabs.ControlPerson);
        }

        private void BankruptGroupBox_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            this.OpenSubsidiaryMainForm(SubsidiaryTabs.Violation);
        }

        private void BankruptAttributionGroupBox_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            this.OpenSubsidiaryMainForm(SubsidiaryTabs.Prosecution);
        }

        public event Action ContentUpdated;

        public event Action SubsidiaryFormOpenning;

        /// <summary>
        /// The three click handlers differ only in the tab they pass here.
        /// </summary>
        private void OpenSubsidiaryMainForm(SubsidiaryTabs subsidiaryTab)
        {
            // Raised before the form is built, so subscribers can react while the page still shows
            // the old figures.
            this.SubsidiaryFormOpenning?.Invoke();

            using (var form = new GARTARO.Data.CS.Subsidiary.Forms.FormSubsidiaryMain(this.conn, this.manprocId, this.subsidiaryBridge, subsidiaryTab))
            {
                // ShowDialog blocks until the form closes, so the refresh below sees any changes
                // made in it, and the using block disposes the form afterwards.
                form.ShowDialog();
                this.UpdateData();
                // Raised after the messages are refreshed, so subscribers read the updated text.
                this.ContentUpdated?.Invoke();
            }
        }
    }
}
