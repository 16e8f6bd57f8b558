using System;
using System.Windows.Forms;
using OBVEVO.Common;
using OBVEVO.UIBase;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Forms
{
	public partial class FormManagerReportSettings : Form
	{
		private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(FormManagerReportSettings));

		public FormManagerReportSettings()
		{
			this.InitializeComponent();
		}

		/// <summary>
		/// Fills the checkboxes from the current settings each time the dialog loads, so it always
		/// opens on the saved choices rather than on designer defaults.
		/// </summary>
		private void FormManagerReportSettings_Load(object sender, EventArgs e)
		{
			// Each procedure tab has its own independent set of flags; the same section can be on
			// for one procedure type and off for another.
			this.cbNReport.Checked = Settings.Instance.ManReportNShowActionReportSection;
			this.cbNMeetings.Checked = Settings.Instance.ManReportNShowCompleteMeetingsSection;
			this.cbNCurrent.Checked = Settings.Instance.ManReportNShowCurrentClaimsSection;
			this.cbNExprense.Checked = Settings.Instance.ManReportNShowExpenseSection;
			this.cbNOther.Checked = Settings.Instance.ManReportNShowOtherDataSection;
			this.cbNSubsidiary.Checked = Settings.Instance.ManReportNShowSubsidiarySection;
			this.cbNMails.Checked = Settings.Instance.ManReportNShowMailsSection;

			//КП отчет
			this.cbKPReport.Checked = Settings.Instance.ManReportKPShowActionReportSection;
			this.cbKPMeetings.Checked = Settings.Instance.ManReportKPShowCompleteMeetingsSection;
			this.cbKPCurrent.Checked = Settings.Instance.ManReportKPShowCurrentClaimsSection;
			this.cbKPOther.Checked = Settings.Instance.ManReportKPShowOtherDataSection;
			this.cbKPMails.Checked = Settings.Instance.ManReportKPShowMailsSection;
			this.cbKPExceptionsFromKM.Checked = Settings.Instance.ManReportKPShowExceptionsFromKMSection;

			this.cbRDMaritalStatusDebtor.Checked = Settings.Instance.ManReportRDShowMaritalStatusDebtor;
			this.cbRDExpense.Checked = Settings.Instance.ManReportRDShowExpenseSection;
			this.cbRDReport.Checked = Settings.Instance.ManReportRDShowActionReportSection;
			this.cbRDMeetins.Checked = Settings.Instance.ManReportRDShowCompleteMeetingsSection;
			this.cbRDMails.Checked = Settings.Instance.ManReportRDShowMailsSection;
			this.cbRDOther.Checked = Settings.Instance.ManReportRDShowOtherDataSection;

			this.cbRIProcedureDuration.Checked = Settings.Instance.ManReportRIShowProcedureDuration;
			this.cbRIMaritalStatusDebtor.Checked = Settings.Instance.ManReportRIShowMaritalStatusDebtor;
			this.cbRIDebtorBankCards.Checked = Settings.Instance.ManReportRIShowDebtorBankCards;
			this.cbRIReceiptToMainAccount.Checked = Settings.Instance.ManReportRIShowReceiptsToMainAccount;
			this.cbRICashReceipt.Checked = Settings.Instance.ManReportRIShowCashReceipts;
			this.cbRILivingWage.Checked = Settings.Instance.ManReportRIShowLivingWageSection;
			this.cbRICostsOfProcedure.Checked = Settings.Instance.ManReportRIShowCostsOfProcedure;
			this.cbRIReport.Checked = Settings.Instance.ManReportRIShowActionReportSection;
			this.cbRIMeetings.Checked = Settings.Instance.ManReportRIShowCompleteMeetingsSection;
			this.cbRIMails.Checked = Settings.Instance.ManReportRIShowMailsSection;
			this.cbRIOther.Checked = Settings.Instance.ManReportRIShowOtherDataSection;

			this.cbUDProcedureDuration.Checked = Settings.Instance.ManReportUDShowProcedureDuration;
			this.cbUDMaritalStatusDebtor.Checked = Settings.Instance.ManReportUDShowMaritalStatusDebtor;
			this.cbUDDebtorBankCards.Checked = Settings.Instance.ManReportUDShowDebtorBankCards;
			this.cbUDReceiptToMainAccount.Checked = Settings.Instance.ManReportUDShowReceiptsToMainAccount;
			this.cbUDCashReceipt.Checked = Settings.Instance.ManReportUDShowCashReceipts;
			this.cbUDLivingWage.Checked = Settings.Instance.ManReportUDShowLivingWageSection;
			this.cbUDCostsOfProcedure.Checked = Settings.Instance.ManReportUDShowCostsOfProcedure;
			this.cbUDReport.Checked = Settings.Instance.ManReportUDShowActionReportSection;
			this.cbUDMeetings.Checked = Settings.Instance.ManReportUDShowCompleteMeetingsSection;
			this.cbUDMails.Checked = Settings.Instance.ManReportUDShowMailsSection;
			this.cbUDOther.Checked = Settings.Instance.ManReportUDShowOtherDataSection;

			this.cbODReport.Checked = Settings.Instance.ManReportODShowActionReportSection;
			this.cbODMeetings.Checked = Settings.Instance.ManReportODShowCompleteMeetingsSection;
			this.cbODCurrent.Checked = Settings.Instance.ManReportODShowCurrentClaimsSection;
			this.cbODOther.Checked = Settings.Instance.ManReportODShowOtherDataSection;
			this.cbODMails.Checked = Settings.Instance.ManReportODShowMailsSection;
			this.cbODExceptionsFromKM.Checked = Settings.Instance.ManReportODShowExceptionsFromKMSection;

			// This tab has a single option, and it uses a setting outside the ManReport naming
			// pattern.
			this.cbVUExtended.Checked = Settings.Instance.AdvancedVU;

			// Icons are set after the checkboxes so that a failure while loading images cannot
			// leave any checkbox unset.
			this.InitIcons();
		}

		/// <summary>
		/// Loads the same help image into every help icon. Any failure leaves the remaining icons
		/// without an image, but the dialog still opens and the tooltips still work.
		/// </summary>
		private void InitIcons()
		{
			try
			{
				this.iconActionReportN.Image = IconList.GetImage("help_icon.png");
				this.iconActionReportKP.Image = IconList.GetImage("help_icon.png");
				this.iconActionReportRD.Image = IconList.GetImage("help_icon.png");
				this.iconActionReportRI.Image = IconList.GetImage("help_icon.png");
				this.pbUDReportHelp.Image = IconList.GetImage("help_icon.png");
				this.iconActionReportOD.Image = IconList.GetImage("help_icon.png");

				this.NOtherDataIcon.Image = IconList.GetImage("help_icon.png");
				this.KPOtherDataIcon.Image = IconList.GetImage("help_icon.png");
				this.RDOtherDataIcon.Image = IconList.GetImage("help_icon.png");
				this.RIOtherDataIcon.Image = IconList.GetImage("help_icon.png");
				this.UDOtherDataIcon.Image = IconList.GetImage("help_icon.png");
				this.ODOtherDataIcon.Image = IconList.GetImage("help_icon.png");
			}
			catch
			{

			}
		}

		/// <summary>
		/// Copies every checkbox back into the settings. This list must mirror the one in the Load
		/// handler exactly; a checkbox read there but not written here would show the user's change
		/// and then lose it.
		/// </summary>
		private void btnOK_Click(object sender, EventArgs e)
		{
			Settings.Instance.ManReportNShowActionReportSection = this.cbNReport.Checked;
			Settings.Instance.ManReportNShowCompleteMeetingsSection = this.cbNMeetings.Checked;
			Settings.Instance.ManReportNShowCurrentClaimsSection = this.cbNCurrent.Checked;
			Settings.Instance.ManReportNShowExpenseSection = this.cbNExprense.Checked;
			Settings.Instance.ManReportNShowOtherDataSection = this.cbNOther.Checked;
			Settings.Instance.ManReportNShowSubsidiarySection = this.cbNSubsidiary.Checked;
			Settings.Instance.ManReportNShowMailsSection = this.cbNMails.Checked;

			//КП отчет
			Settings.Instance.ManReportKPShowActionReportSection = this.cbKPReport.Checked;
			Settings.Instance.ManReportKPShowCompleteMeetingsSection = this.cbKPMeetings.Checked;
			Settings.Instance.ManReportKPShowCurrentClaimsSection = this.cbKPCurrent.Checked;
			Settings.Instance.ManReportKPShowOtherDataSection = this.cbKPOther.Checked;
			Settings.Instance.ManReportKPShowMailsSection = this.cbKPMails.Checked;
			Settings.Instance.ManReportKPShowExceptionsFromKMSection = this.cbKPExceptionsFromKM.Checked;

			Settings.Instance.ManReportRDShowMaritalStatusDebtor = this.cbRDMaritalStatusDebtor.Checked;
			Settings.Instance.ManReportRDShowExpenseSection = this.cbRDExpense.Checked;
			Settings.Instance.ManReportRDShowActionReportSection = this.cbRDReport.Checked;
			Settings.Instance.ManReportRDShowCompleteMeetingsSection = this.cbRDMeetins.Checked;
			Settings.Instance.ManReportRDShowMailsSection = this.cbRDMails.Checked;
			Settings.Instance.ManReportRDShowOtherDataSection = this.cbRDOther.Checked;

			Settings.Instance.ManReportRIShowProcedureDuration = this.cbRIProcedureDuration.Checked;
			Settings.Instance.ManReportRIShowMaritalStatusDebtor = this.cbRIMaritalStatusDebtor.Checked;
			Settings.Instance.ManReportRIShowDebtorBankCards = this.cbRIDebtorBankCards.Checked;
			Settings.Instance.ManReportRIShowReceiptsToMainAccount = this.cbRIReceiptToMainAccount.Checked;
			Settings.Instance.ManReportRIShowCashReceipts = this.cbRICashReceipt.Checked;
			Settings.Instance.ManReportRIShowLivingWageSection = this.cbRILivingWage.Checked;
			Settings.Instance.ManReportRIShowCostsOfProcedure = this.cbRICostsOfProcedure.Checked;
			Settings.Instance.ManReportRIShowActionReportSection = this.cbRIReport.Checked;
			Settings.Instance.ManReportRIShowCompleteMeetingsSection = this.cbRIMeetings.Checked;
			Settings.Instance.ManReportRIShowMailsSection = this.cbRIMails.Checked;
			Settings.Instance.ManReportRIShowOtherDataSection = this.cbRIOther.Checked;

			Settings.Instance.ManReportUDShowProcedureDuration = this.cbUDProcedureDuration.Checked;
			Settings.Instance.ManReportUDShowMaritalStatusDebtor = this.cbUDMaritalStatusDebtor.Checked;
			Settings.Instance.ManReportUDShowDebtorBankCards = this.cbUDDebtorBankCards.Checked;
			Settings.Instance.ManReportUDShowReceiptsToMainAccount = this.cbUDReceiptToMainAccount.Checked;
			Settings.Instance.ManReportUDShowCashReceipts = this.cbUDCashReceipt.Checked;
			Settings.Instance.ManReportUDShowLivingWageSection = this.cbUDLivingWage.Checked;
			Settings.Instance.ManReportUDShowCostsOfProcedure = this.cbUDCostsOfProcedure.Checked;
			Settings.Instance.ManReportUDShowActionReportSection = this.cbUDReport.Checked;
			Settings.Instance.ManReportUDShowCompleteMeetingsSection = this.cbUDMeetings.Checked;
			Settings.Instance.ManReportUDShowMailsSection = this.cbUDMails.Checked;
			Settings.Instance.ManReportUDShowOtherDataSection = this.cbUDOther.Checked;

			Settings.Instance.ManReportODShowActionReportSection = this.cbODReport.Checked;
			Settings.Instance.ManReportODShowCompleteMeetingsSection = this.cbODMeetings.Checked;
			Settings.Instance.ManReportODShowCurrentClaimsSection = this.cbODCurrent.Checked;
			Settings.Instance.ManReportODShowOtherDataSection = this.cbODOther.Checked;
			Settings.Instance.ManReportODShowMailsSection = this.cbODMails.Checked;
			Settings.Instance.ManReportODShowExceptionsFromKMSection = this.cbODExceptionsFromKM.Checked;

			Settings.Instance.AdvancedVU = this.cbVUExtended.Checked;

			// The usage statistic is sent on every OK, whether or not any option changed, and only
			// after all settings are assigned. The button's DialogResult closes the form once this
			// handler returns.
			Interop.Datamart.DMStatisticSender.Instance.SendStatistic(string.Empty, string.Empty, string.Empty,
			Interop.Datamart.DMStatisticSections.SaveReportSettingManagerPatt);
		}

		#region ToolTipHelp

		/// <summary>
		/// Hides whatever tooltip the form is showing as soon as the pointer leaves a help icon, so
		/// a clicked tooltip does not stay up for its full display time.
		/// </summary>
		private void Control_MouseLeave(object sender, EventArgs e)
		{
			this.toolTip.Hide(this);
		}

		/// <summary>
		/// Shows a help icon's tooltip on left click, not only on hover. The text is read back from
		/// the designer's SetToolTip call, so an icon with no tooltip text does nothing.
		/// </summary>
		private void Control_MouseClick(object sender, MouseEventArgs e)
		{
			// Right and middle clicks are ignored so only a deliberate left click opens the help
			// text.
			if (e.Button != MouseButtons.Left)
			{
				return;
			}

			try
			{
				// The cast throws if this handler is attached to something that is not a Control;
				// the catch below swallows that and no tooltip appears.
				Control owner = (Control)sender;
				if (owner == null) { return; }

				string toolTipText = this.toolTip.GetToolTip(owner);

				if (string.IsNullOrEmpty(toolTipText)) { return; }

				// Hiding first restarts the tooltip on repeated clicks instead of leaving the
				// earlier one in place.
				this.toolTip.Hide(this);
				// The text appears 10 px right and below the click point, so the cursor does not
				// cover it, and it stays up for 10000 ms (10 s) unless the pointer leaves first.
				this.toolTip.Show(toolTipText, owner, e.X + 10, e.Y + 10, 10000);
			}
			catch
			{

			}
		}

		#endregion ToolTipHelp
	}
}
