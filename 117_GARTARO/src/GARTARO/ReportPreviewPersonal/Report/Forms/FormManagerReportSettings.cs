using System;
using System.Drawing;
using System.Windows.Forms;

namespace GARTARO.ReportPreviewPersonal.Report.Forms
{
    using OBVEVO.Common;
    using OBVEVO.UIBase;
    using Interop.Datamart;
    
    /// <summary>
    /// Предоставляет форму для настройки иных сведений в отчете АУ
    /// </summary>
    public partial class FormManagerReportSettings : Form
    {
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(FormManagerReportSettings));

        public FormManagerReportSettings()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Every checkbox starts from the current value in Settings. Opening and confirming without
        /// changes writes the same values back.
        /// </summary>
        private void FormManagerReportSettings_Load(object sender, EventArgs e)
        {
            cbNReport.Checked = Settings.Instance.ManReportNShowActionReportSection;
            cbNMeetings.Checked = Settings.Instance.ManReportNShowCompleteMeetingsSection;
            cbNCurrent.Checked = Settings.Instance.ManReportNShowCurrentClaimsSection;
            cbNExprense.Checked = Settings.Instance.ManReportNShowExpenseSection;
            cbNOther.Checked = Settings.Instance.ManReportNShowOtherDataSection;
            cbNSubsidiary.Checked = Settings.Instance.ManReportNShowSubsidiarySection;
            cbNMails.Checked = Settings.Instance.ManReportNShowMailsSection;

            cbKPReport.Checked = Settings.Instance.ManReportKPShowActionReportSection;
            cbKPMeetings.Checked = Settings.Instance.ManReportKPShowCompleteMeetingsSection;
            cbKPCurrent.Checked = Settings.Instance.ManReportKPShowCurrentClaimsSection;
            cbKPOther.Checked = Settings.Instance.ManReportKPShowOtherDataSection;
            cbKPMails.Checked = Settings.Instance.ManReportKPShowMailsSection;
            cbKPExceptionsFromKM.Checked = Settings.Instance.ManReportKPShowExceptionsFromKMSection;

            cbRDReport.Checked = Settings.Instance.ManReportRDShowActionReportSection;
            cbRDMeetins.Checked = Settings.Instance.ManReportRDShowCompleteMeetingsSection;
            cbRDCurrent.Checked = Settings.Instance.ManReportRDShowCurrentClaimsSection;
            cbRDExpense.Checked = Settings.Instance.ManReportRDShowExpenseSection;
            cbRDOther.Checked = Settings.Instance.ManReportRDShowOtherDataSection;
            cbRDMails.Checked = Settings.Instance.ManReportRDShowMailsSection;

            cbRIReport.Checked = Settings.Instance.ManReportRIShowActionReportSection;
            cbRIMeetings.Checked = Settings.Instance.ManReportRIShowCompleteMeetingsSection;
            cbRICurrent.Checked = Settings.Instance.ManReportRIShowCurrentClaimsSection;
            cbRILivingWage.Checked = Settings.Instance.ManReportRIShowLivingWageSection;
            cbRIOther.Checked = Settings.Instance.ManReportRIShowOtherDataSection;
            cbRIMails.Checked = Settings.Instance.ManReportRIShowMailsSection;
            cbRIExceptionsFromKM.Checked = Settings.Instance.ManReportRIShowExceptionsFromKMSection;

            cbUDReport.Checked = Settings.Instance.ManReportUDShowActionReportSection;
            cbUDMeetings.Checked = Settings.Instance.ManReportUDShowCompleteMeetingsSection;
            cbUDCurrent.Checked = Settings.Instance.ManReportUDShowCurrentClaimsSection;
            cbUDLivingWage.Checked = Settings.Instance.ManReportUDShowLivingWageSection;
            cbUDOther.Checked = Settings.Instance.ManReportUDShowOtherDataSection;
            cbUDMails.Checked = Settings.Instance.ManReportUDShowMailsSection;
            cbUDExceptionsFromKM.Checked = Settings.Instance.ManReportUDShowExceptionsFromKMSection;

            cbODReport.Checked = Settings.Instance.ManReportODShowActionReportSection;
            cbODMeetings.Checked = Settings.Instance.ManReportODShowCompleteMeetingsSection;
            cbODCurrent.Checked = Settings.Instance.ManReportODShowCurrentClaimsSection;
            cbODOther.Checked = Settings.Instance.ManReportODShowOtherDataSection;
            cbODMails.Checked = Settings.Instance.ManReportODShowMailsSection;
            cbODExceptionsFromKM.Checked = Settings.Instance.ManReportODShowExceptionsFromKMSection;

            cbVUExtended.Checked = Settings.Instance.AdvancedVU;

            // Images are assigned here at load rather than in the designer, because they come from
            // the shared IconList.
            SetIconsBlackAndQuest();
        }

        /// <summary>
        /// Only the N, KP, RD, RI and OD icons get an image. The two UD icons have none, and no
        /// click handler either, so they show only the hover tooltip from the designer.
        /// </summary>
        private void SetIconsBlackAndQuest()
        {
            // A failure to load an icon is ignored. The icons are only a help aid, so the dialog
            // must still open without them.
            try {
                iconActionReportN.Image = IconList.GetImage("quest_black.png");
                iconActionReportKP.Image = IconList.GetImage("quest_black.png");
                iconActionReportRD.Image = IconList.GetImage("quest_black.png");
                iconActionReportRI.Image = IconList.GetImage("quest_black.png");
                iconActionReportOD.Image = IconList.GetImage("quest_black.png");
                iconOtherDataN.Image     = IconList.GetImage("quest_black.png");
                iconOtherDataKP.Image    = IconList.GetImage("quest_black.png");
                iconOtherDataRD.Image    = IconList.GetImage("quest_black.png");
                iconOtherDataRI.Image    = IconList.GetImage("quest_black.png");
                iconOtherDataOD.Image    = IconList.GetImage("quest_black.png");
            } catch { }
        }

        /// <summary>
        /// btnOK has DialogResult.OK, so the form closes after this handler returns. All settings
        /// are therefore written before the dialog returns OK. Closing the window any other way
        /// skips this, and no setting changes.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            // Each checkbox maps one-to-one to a Settings property, matching the order of the Load
            // handler. A checkbox added in the designer has to be added both here and in Load, or
            // its state is neither shown nor saved.
            Settings.Instance.ManReportNShowActionReportSection = cbNReport.Checked;
            Settings.Instance.ManReportNShowCompleteMeetingsSection = cbNMeetings.Checked;
            Settings.Instance.ManReportNShowCurrentClaimsSection = cbNCurrent.Checked;
            Settings.Instance.ManReportNShowExpenseSection = cbNExprense.Checked;
            Settings.Instance.ManReportNShowOtherDataSection = cbNOther.Checked;
            Settings.Instance.ManReportNShowSubsidiarySection = cbNSubsidiary.Checked;
            Settings.Instance.ManReportNShowMailsSection = cbNMails.Checked;

            Settings.Instance.ManReportKPShowActionReportSection = cbKPReport.Checked;
            Settings.Instance.ManReportKPShowCompleteMeetingsSection = cbKPMeetings.Checked;
            Settings.Instance.ManReportKPShowCurrentClaimsSection = cbKPCurrent.Checked;
            Settings.Instance.ManReportKPShowOtherDataSection = cbKPOther.Checked;
            Settings.Instance.ManReportKPShowMailsSection = cbKPMails.Checked;
            Settings.Instance.ManReportKPShowExceptionsFromKMSection = cbKPExceptionsFromKM.Checked;

            Settings.Instance.ManReportRDShowActionReportSection = cbRDReport.Checked;
            Settings.Instance.ManReportRDShowCompleteMeetingsSection = cbRDMeetins.Checked;
            Settings.Instance.ManReportRDShowCurrentClaimsSection = cbRDCurrent.Checked;
            Settings.Instance.ManReportRDShowExpenseSection = cbRDExpense.Checked;
            Settings.Instance.ManReportRDShowOtherDataSection = cbRDOther.Checked;
            Settings.Instance.ManReportRDShowMailsSection = cbRDMails.Checked;

            Settings.Instance.ManReportRIShowActionReportSection = cbRIReport.Checked;
            Settings.Instance.ManReportRIShowCompleteMeetingsSection = cbRIMeetings.Checked;
            Settings.Instance.ManReportRIShowCurrentClaimsSection = cbRICurrent.Checked;
            Settings.Instance.ManReportRIShowLivingWageSection = cbRILivingWage.Checked;
            Settings.Instance.ManReportRIShowOtherDataSection = cbRIOther.Checked;
            Settings.Instance.ManReportRIShowMailsSection = cbRIMails.Checked;
            Settings.Instance.ManReportRIShowExceptionsFromKMSection = cbRIExceptionsFromKM.Checked;

            Settings.Instance.ManReportUDShowActionReportSection = cbUDReport.Checked;
            Settings.Instance.ManReportUDShowCompleteMeetingsSection = cbUDMeetings.Checked;
            Settings.Instance.ManReportUDShowCurrentClaimsSection = cbUDCurrent.Checked;
            Settings.Instance.ManReportUDShowLivingWageSection = cbUDLivingWage.Checked;
            Settings.Instance.ManReportUDShowOtherDataSection = cbUDOther.Checked;
            Settings.Instance.ManReportUDShowMailsSection = cbUDMails.Checked;
            Settings.Instance.ManReportUDShowExceptionsFromKMSection = cbUDExceptionsFromKM.Checked;

            Settings.Instance.ManReportODShowActionReportSection = cbODReport.Checked;
            Settings.Instance.ManReportODShowCompleteMeetingsSection = cbODMeetings.Checked;
            Settings.Instance.ManReportODShowCurrentClaimsSection = cbODCurrent.Checked;
            Settings.Instance.ManReportODShowOtherDataSection = cbODOther.Checked;
            Settings.Instance.ManReportODShowMailsSection = cbODMails.Checked;
            Settings.Instance.ManReportODShowExceptionsFromKMSection = cbODExceptionsFromKM.Checked;

            // The VU tab has only this single option, and it is stored under a setting outside the
            // ManReport naming.
            Settings.Instance.AdvancedVU = cbVUExtended.Checked;

            // The usage statistic is sent only when the user confirms with OK, after the settings
            // have been assigned.
            DMStatisticSender.Instance.SendStatistic(string.Empty, string.Empty, string.Empty, DMStatisticSections.FormReportsRPP);
        }


        private void toolTip_Hide(object sender, EventArgs e)
        {
            // This runs on MouseLeave of the help icons. It closes the tooltip that the click
            // handler opened, so the tooltip does not stay up for the full 10 seconds.
            toolTip.Hide(this);
        }

        private void Icon_OtherAdditional_MouseClick(object sender, MouseEventArgs e)
        {
            // Only a left click shows the help. Other buttons do nothing.
            if (e.Button == MouseButtons.Left)
            {
                try
                {
                    // The handler is shared by every help icon, so the tooltip text comes from
                    // whichever icon raised the event. That text was set in the designer with
                    // SetToolTip, and there is no separate table of texts.
                    Control ctrl = (Control)sender;
                    // The cast throws on a sender that is not a Control, and that is caught below.
                    // This null check covers only a null sender.
                    if (ctrl == null) return;

                    string text = toolTip.GetToolTip(ctrl);
                    // An icon with no tooltip text registered gets nothing shown. Without this
                    // check, an empty balloon would appear for it.
                    if (string.IsNullOrEmpty(text)) return;

                    // The tooltip is hidden before it is shown again. Otherwise a click while a
                    // tooltip is already showing would keep the old one in place.
                    toolTip.Hide(this);
                    // The tooltip is placed 10 pixels right and 10 pixels below the click point,
                    // measured relative to the icon, so the cursor does not cover it. The duration
                    // is in milliseconds, so 10000 keeps it up for 10 seconds unless the mouse
                    // leaves the icon first.
                    toolTip.Show(text, ctrl, e.X + 10, e.Y + 10, 10000);
                }
                catch { }
            }
        }
    }
}
