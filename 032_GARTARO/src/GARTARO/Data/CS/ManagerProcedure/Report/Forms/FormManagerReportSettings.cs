/*
 * Keeps the report's per-procedure checkbox options in step with the shared Settings singleton.
 * The Load handler copies each boolean from Settings.Instance into its checkbox and then sets the
 * help icons. btnOK_Click writes every checkbox back to the same property and sends one statistic.
 * The OK button also carries DialogResult.OK, and closing the form any other way leaves Settings
 * untouched, because only the OK handler assigns them. On left click, a help icon shows its
 * tooltip text where it was clicked, and leaving the icon hides it again.
 */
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
			// InitializeComponent must run first: it creates every checkbox and icon and wires the
			// Load, Click, MouseClick and MouseLeave handlers used below.
			this.InitializeComponent();
		}

		/// <summary>
		/// Runs when the form first loads, so the boxes show the settings as they were at that
		/// moment. Each checkbox pairs with exactly one Settings property, and btnOK_Click assigns
		/// the same property back. A new option therefore needs a line here and a matching line in
		/// btnOK_Click, or it will either show a stale state or never be saved.
		/// </summary>
		private void FormManagerReportSettings_Load(object sender, EventArgs e)
		{
			this.cbNReport.Checked = OBVEVO.Common.Settings.Instance.ManReportNShowActionReportSection;
			this.cbNMeetings.Checked = OBVEVO.Common.Settings.Instance.ManReportNShowCompleteMeetingsSection;
			this.cbNCurrent.Checked = OBVEVO.Common.Settings.Instance.ManReportNShowCurrentClaimsSection;
			this.cbNExprense.Checked = OBVEVO.Common.Settings.Instance.ManReportNShowExpenseSection;
			this.cbNOther.Checked = OBVEVO.Common.Settings.Instance.ManReportNShowOtherDataSection;
			this.cbNSubsidiary.Checked = OBVEVO.Common.Settings.Instance.ManReportNShowSubsidiarySection;
			this.cbNMails.Checked = OBVEVO.Common.Settings.Instance.ManReportNShowMailsSection;

			//КП отчет
			this.cbKPReport.Checked = OBVEVO.Common.Settings.Instance.ManReportKPShowActionReportSection;
			this.cbKPMeetings.Checked = OBVEVO.Common.Settings.Instance.ManReportKPShowCompleteMeetingsSection;
			this.cbKPCurrent.Checked = OBVEVO.Common.Settings.Instance.ManReportKPShowCurrentClaimsSection;
			this.cbKPOther.Checked = OBVEVO.Common.Settings.Instance.ManReportKPShowOtherDataSection;
			this.cbKPMails.Checked = OBVEVO.Common.Settings.Instance.ManReportKPShowMailsSection;
			this.cbKPExceptionsFromKM.Checked = OBVEVO.Common.Settings.Instance.ManReportKPShowExceptionsFromKMSection;

			// The RD tab has no current-claims flag, unlike N, KP and OD, so its set of six
			// options differs from theirs.
			this.cbRDMaritalStatusDebtor.Checked = OBVEVO.Common.Settings.Instance.ManReportRDShowMaritalStatusDebtor;
			this.cbRDExpense.Checked = OBVEVO.Common.Settings.Instance.ManReportRDShowExpenseSection;
			this.cbRDReport.Checked = OBVEVO.Common.Settings.Instance.ManReportRDShowActionReportSection;
			this.cbRDMeetins.Checked = OBVEVO.Common.Settings.Instance.ManReportRDShowCompleteMeetingsSection;
			this.cbRDMails.Checked = OBVEVO.Common.Settings.Instance.ManReportRDShowMailsSection;
			this.cbRDOther.Checked = OBVEVO.Common.Settings.Instance.ManReportRDShowOtherDataSection;

			// RI and UD expose the same eleven options, but each tab reads and writes its own RI-
			// or UD-prefixed properties, so changing one tab does not affect the other.
			this.cbRIProcedureDuration.Checked = OBVEVO.Common.Settings.Instance.ManReportRIShowProcedureDuration;
			this.cbRIMaritalStatusDebtor.Checked = OBVEVO.Common.Settings.Instance.ManReportRIShowMaritalStatusDebtor;
			this.cbRIDebtorBankCards.Checked = OBVEVO.Common.Settings.Instance.ManReportRIShowDebtorBankCards;
			this.cbRIReceiptToMainAccount.Checked = OBVEVO.Common.Settings.Instance.ManReportRIShowReceiptsToMainAccount;
			this.cbRICashReceipt.Checked = OBVEVO.Common.Settings.Instance.ManReportRIShowCashReceipts;
			this.cbRILivingWage.Checked = OBVEVO.Common.Settings.Instance.ManReportRIShowLivingWageSection;
			this.cbRICostsOfProcedure.Checked = OBVEVO.Common.Settings.Instance.ManReportRIShowCostsOfProcedure;
			this.cbRIReport.Checked = OBVEVO.Common.Settings.Instance.ManReportRIShowActionReportSection;
			this.cbRIMeetings.Checked = OBVEVO.Common.Settings.Instance.ManReportRIShowCompleteMeetingsSection;
			this.cbRIMails.Checked = OBVEVO.Common.Settings.Instance.ManReportRIShowMailsSection;
			this.cbRIOther.Checked = OBVEVO.Common.Settings.Instance.ManReportRIShowOtherDataSection;

			this.cbUDProcedureDuration.Checked = OBVEVO.Common.Settings.Instance.ManReportUDShowProcedureDuration;
			this.cbUDMaritalStatusDebtor.Checked = OBVEVO.Common.Settings.Instance.ManReportUDShowMaritalStatusDebtor;
			this.cbUDDebtorBankCards.Checked = OBVEVO.Common.Settings.Instance.ManReportUDShowDebtorBankCards;
			this.cbUDReceiptToMainAccount.Checked = OBVEVO.Common.Settings.Instance.ManReportUDShowReceiptsToMainAccount;
			this.cbUDCashReceipt.Checked = OBVEVO.Common.Settings.Instance.ManReportUDShowCashReceipts;
			this.cbUDLivingWage.Checked = OBVEVO.Common.Settings.Instance.ManReportUDShowLivingWageSection;
			this.cbUDCostsOfProcedure.Checked = OBVEVO.Common.Settings.Instance.ManReportUDShowCostsOfProcedure;
			this.cbUDReport.Checked = OBVEVO.Common.Settings.Instance.ManReportUDShowActionReportSection;
			this.cbUDMeetings.Checked = OBVEVO.Common.Settings.Instance.ManReportUDShowCompleteMeetingsSection;
			this.cbUDMails.Checked = OBVEVO.Common.Settings.Instance.ManReportUDShowMailsSection;
			this.cbUDOther.Checked = OBVEVO.Common.Settings.Instance.ManReportUDShowOtherDataSection;

			this.cbODReport.Checked = OBVEVO.Common.Settings.Instance.ManReportODShowActionReportSection;
			this.cbODMeetings.Checked = OBVEVO.Common.Settings.Instance.ManReportODShowCompleteMeetingsSection;
			this.cbODCurrent.Checked = OBVEVO.Common.Settings.Instance.ManReportODShowCurrentClaimsSection;
			this.cbODOther.Checked = OBVEVO.Common.Settings.Instance.ManReportODShowOtherDataSection;
			this.cbODMails.Checked = OBVEVO.Common.Settings.Instance.ManReportODShowMailsSection;
			this.cbODExceptionsFromKM.Checked = OBVEVO.Common.Settings.Instance.ManReportODShowExceptionsFromKMSection;

			// The single VU checkbox maps to AdvancedVU rather than to a ManReport-prefixed
			// property.
			this.cbVUExtended.Checked = OBVEVO.Common.Settings.Instance.AdvancedVU;

			// Icons are loaded after every checkbox is set, so a failure inside InitIcons cannot
			// leave any checkbox unset.
			this.InitIcons();
		}

		/// <summary>
		/// Gives all twelve help picture boxes the same image, six for the action-report rows and
		/// six for the other-data rows. The whole block sits in one try, so an exception on one
		/// call leaves that icon and every later one without an image. The form still opens either
		/// way.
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
		/// Writes the checkbox states back in the same order Load read them. Every property is
		/// assigned on each press, even if the user changed nothing, so unchanged options are
		/// simply rewritten with their current values.
		/// </summary>
		private void btnOK_Click(object sender, EventArgs e)
		{
			OBVEVO.Common.Settings.Instance.ManReportNShowActionReportSection = this.cbNReport.Checked;
			OBVEVO.Common.Settings.Instance.ManReportNShowCompleteMeetingsSection = this.cbNMeetings.Checked;
			OBVEVO.Common.Settings.Instance.ManReportNShowCurrentClaimsSection = this.cbNCurrent.Checked;
			OBVEVO.Common.Settings.Instance.ManReportNShowExpenseSection = this.cbNExprense.Checked;
			OBVEVO.Common.Settings.Instance.ManReportNShowOtherDataSection = this.cbNOther.Checked;
			OBVEVO.Common.Settings.Instance.ManReportNShowSubsidiarySection = this.cbNSubsidiary.Checked;
			OBVEVO.Common.Settings.Instance.ManReportNShowMailsSection = this.cbNMails.Checked;

			//КП отчет
			OBVEVO.Common.Settings.Instance.ManReportKPShowActionReportSection = this.cbKPReport.Checked;
			OBVEVO.Common.Settings.Instance.ManReportKPShowCompleteMeetingsSection = this.cbKPMeetings.Checked;
			OBVEVO.Common.Settings.Instance.ManReportKPShowCurrentClaimsSection = this.cbKPCurrent.Checked;
			OBVEVO.Common.Settings.Instance.ManReportKPShowOtherDataSection = this.cbKPOther.Checked;
			OBVEVO.Common.Settings.Instance.ManReportKPShowMailsSection = this.cbKPMails.Checked;
			OBVEVO.Common.Settings.Instance.ManReportKPShowExceptionsFromKMSection = this.cbKPExceptionsFromKM.Checked;

			OBVEVO.Common.Settings.Instance.ManReportRDShowMaritalStatusDebtor = this.cbRDMaritalStatusDebtor.Checked;
			OBVEVO.Common.Settings.Instance.ManReportRDShowExpenseSection = this.cbRDExpense.Checked;
			OBVEVO.Common.Settings.Instance.ManReportRDShowActionReportSection = this.cbRDReport.Checked;
			OBVEVO.Common.Settings.Instance.ManReportRDShowCompleteMeetingsSection = this.cbRDMeetins.Checked;
			OBVEVO.Common.Settings.Instance.ManReportRDShowMailsSection = this.cbRDMails.Checked;
			OBVEVO.Common.Settings.Instance.ManReportRDShowOtherDataSection = this.cbRDOther.Checked;

			OBVEVO.Common.Settings.Instance.ManReportRIShowProcedureDuration = this.cbRIProcedureDuration.Checked;
			OBVEVO.Common.Settings.Instance.ManReportRIShowMaritalStatusDebtor = this.cbRIMaritalStatusDebtor.Checked;
			OBVEVO.Common.Settings.Instance.ManReportRIShowDebtorBankCards = this.cbRIDebtorBankCards.Checked;
			OBVEVO.Common.Settings.Instance.ManReportRIShowReceiptsToMainAccount = this.cbRIReceiptToMainAccount.Checked;
			OBVEVO.Common.Settings.Instance.ManReportRIShowCashReceipts = this.cbRICashReceipt.Checked;
			OBVEVO.Common.Settings.Instance.ManReportRIShowLivingWageSection = this.cbRILivingWage.Checked;
			OBVEVO.Common.Settings.Instance.ManReportRIShowCostsOfProcedure = this.cbRICostsOfProcedure.Checked;
			OBVEVO.Common.Settings.Instance.ManReportRIShowActionReportSection = this.cbRIReport.Checked;
			OBVEVO.Common.Settings.Instance.ManReportRIShowCompleteMeetingsSection = this.cbRIMeetings.Checked;
			OBVEVO.Common.Settings.Instance.ManReportRIShowMailsSection = this.cbRIMails.Checked;
			OBVEVO.Common.Settings.Instance.ManReportRIShowOtherDataSection = this.cbRIOther.Checked;

			OBVEVO.Common.Settings.Instance.ManReportUDShowProcedureDuration = this.cbUDProcedureDuration.Checked;
			OBVEVO.Common.Settings.Instance.ManReportUDShowMaritalStatusDebtor = this.cbUDMaritalStatusDebtor.Checked;
			OBVEVO.Common.Settings.Instance.ManReportUDShowDebtorBankCards = this.cbUDDebtorBankCards.Checked;
			OBVEVO.Common.Settings.Instance.ManReportUDShowReceiptsToMainAccount = this.cbUDReceiptToMainAccount.Checked;
			OBVEVO.Common.Settings.Instance.ManReportUDShowCashReceipts = this.cbUDCashReceipt.Checked;
			OBVEVO.Common.Settings.Instance.ManReportUDShowLivingWageSection = this.cbUDLivingWage.Checked;
			OBVEVO.Common.Settings.Instance.ManReportUDShowCostsOfProcedure = this.cbUDCostsOfProcedure.Checked;
			OBVEVO.Common.Settings.Instance.ManReportUDShowActionReportSection = this.cbUDReport.Checked;
			OBVEVO.Common.Settings.Instance.ManReportUDShowCompleteMeetingsSection = this.cbUDMeetings.Checked;
			OBVEVO.Common.Settings.Instance.ManReportUDShowMailsSection = this.cbUDMails.Checked;
			OBVEVO.Common.Settings.Instance.ManReportUDShowOtherDataSection = this.cbUDOther.Checked;

			OBVEVO.Common.Settings.Instance.ManReportODShowActionReportSection = this.cbODReport.Checked;
			OBVEVO.Common.Settings.Instance.ManReportODShowCompleteMeetingsSection = this.cbODMeetings.Checked;
			OBVEVO.Common.Settings.Instance.ManReportODShowCurrentClaimsSection = this.cbODCurrent.Checked;
			OBVEVO.Common.Settings.Instance.ManReportODShowOtherDataSection = this.cbODOther.Checked;
			OBVEVO.Common.Settings.Instance.ManReportODShowMailsSection = this.cbODMails.Checked;
			OBVEVO.Common.Settings.Instance.ManReportODShowExceptionsFromKMSection = this.cbODExceptionsFromKM.Checked;

			OBVEVO.Common.Settings.Instance.AdvancedVU = this.cbVUExtended.Checked;

			// Sent once per OK press, after every flag has been assigned.
			Interop.Datamart.DMStatisticSender.Instance.SendStatistic(string.Empty, string.Empty, string.Empty,
			Interop.Datamart.DMStatisticSections.SaveReportSettingManagerPatt);
		}

		#region ToolTipHelp

		/// <summary>
		/// Wired to ten of the help icons, namely the N, KP, RD, RI and OD action-report and
		/// other-data icons. The two UD icons get no MouseClick or MouseLeave handler, so they show
		/// their text only through the ToolTip's normal hover behaviour.
		/// </summary>
		private void Control_MouseLeave(object sender, EventArgs e)
		{
			this.toolTip.Hide(this);
		}

		/// <summary>
		/// Re-shows the text already registered for the clicked control through SetToolTip, placed
		/// 10 pixels right and below the click point in that control's coordinates, for 10000 ms.
		/// For example, a click at (5, 8) on an icon shows the text at (15, 18) relative to the
		/// icon.
		/// </summary>
		private void Control_MouseClick(object sender, MouseEventArgs e)
		{
			// Only the left button opens the help, so right or middle clicks do nothing.
			if (e.Button != MouseButtons.Left)
			{
				return;
			}

			try
			{
				// A sender that is not a Control throws on this cast, and the catch below absorbs
				// it. A null sender casts to null and is stopped by the check that follows.
				Control owner = (Control)sender;
				if (owner == null) { return; }

				string toolTipText = this.toolTip.GetToolTip(owner);

				// Controls with no registered text return here, so no empty tooltip is shown.
				if (string.IsNullOrEmpty(toolTipText)) { return; }

				// Hide is called before Show, so a repeated click shows the text again with a
				// fresh 10000 ms duration instead of stacking calls.
				this.toolTip.Hide(this);
				this.toolTip.Show(toolTipText, owner, e.X + 10, e.Y + 10, 10000);
			}
			catch
			{

			}
		}

		#endregion ToolTipHelp
	}
}
