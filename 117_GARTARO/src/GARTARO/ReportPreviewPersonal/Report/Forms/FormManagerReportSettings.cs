/*
 * Lets the user pick, for each procedure tab, which sections go into the "Иные сведения" part of
 * the manager report, using one check box per boolean on the shared Settings.Instance object. On
 * Load the form copies every stored flag into its check box and puts an image on the help icons.
 * Only btnOK_Click copies the boxes back, so closing the dialog any other way leaves the settings
 * as they were. The help icons show their designer-assigned tooltip text when left-clicked, and
 * hide it when the mouse leaves.
 */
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

        /// <summary>
        /// InitializeComponent builds the tabs and check boxes and wires the Load, OK and icon
        /// handlers, so it must run before the form is shown.
        /// </summary>
        public FormManagerReportSettings()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Runs once when the form loads and mirrors btnOK_Click in reverse. Each box reads the
        /// setting that btnOK_Click later writes it back to, so the pairs in both methods must stay
        /// in step. A box added to one method but not the other would either show a stale value or
        /// never be saved.
        /// </summary>
        private void FormManagerReportSettings_Load(object sender, EventArgs e)
        {
            cbNReport.Checked = OBVEVO.Common.Settings.Instance.ManReportNShowActionReportSection;
            cbNMeetings.Checked = OBVEVO.Common.Settings.Instance.ManReportNShowCompleteMeetingsSection;
            cbNCurrent.Checked = OBVEVO.Common.Settings.Instance.ManReportNShowCurrentClaimsSection;
            cbNExprense.Checked = OBVEVO.Common.Settings.Instance.ManReportNShowExpenseSection;
            cbNOther.Checked = OBVEVO.Common.Settings.Instance.ManReportNShowOtherDataSection;
            cbNSubsidiary.Checked = OBVEVO.Common.Settings.Instance.ManReportNShowSubsidiarySection;
            cbNMails.Checked = OBVEVO.Common.Settings.Instance.ManReportNShowMailsSection;

            // The KP tab has no expense or subsidiary flags but adds ExceptionsFromKM. Each tab
            // reads only the flags for which it has a check box.
            cbKPReport.Checked = OBVEVO.Common.Settings.Instance.ManReportKPShowActionReportSection;
            cbKPMeetings.Checked = OBVEVO.Common.Settings.Instance.ManReportKPShowCompleteMeetingsSection;
            cbKPCurrent.Checked = OBVEVO.Common.Settings.Instance.ManReportKPShowCurrentClaimsSection;
            cbKPOther.Checked = OBVEVO.Common.Settings.Instance.ManReportKPShowOtherDataSection;
            cbKPMails.Checked = OBVEVO.Common.Settings.Instance.ManReportKPShowMailsSection;
            cbKPExceptionsFromKM.Checked = OBVEVO.Common.Settings.Instance.ManReportKPShowExceptionsFromKMSection;

            cbRDReport.Checked = OBVEVO.Common.Settings.Instance.ManReportRDShowActionReportSection;
            cbRDMeetins.Checked = OBVEVO.Common.Settings.Instance.ManReportRDShowCompleteMeetingsSection;
            cbRDCurrent.Checked = OBVEVO.Common.Settings.Instance.ManReportRDShowCurrentClaimsSection;
            cbRDExpense.Checked = OBVEVO.Common.Settings.Instance.ManReportRDShowExpenseSection;
            cbRDOther.Checked = OBVEVO.Common.Settings.Instance.ManReportRDShowOtherDataSection;
            cbRDMails.Checked = OBVEVO.Common.Settings.Instance.ManReportRDShowMailsSection;

            // RI and UD both carry a LivingWage flag in addition to the common ones.
            cbRIReport.Checked = OBVEVO.Common.Settings.Instance.ManReportRIShowActionReportSection;
            cbRIMeetings.Checked = OBVEVO.Common.Settings.Instance.ManReportRIShowCompleteMeetingsSection;
            cbRICurrent.Checked = OBVEVO.Common.Settings.Instance.ManReportRIShowCurrentClaimsSection;
            cbRILivingWage.Checked = OBVEVO.Common.Settings.Instance.ManReportRIShowLivingWageSection;
            cbRIOther.Checked = OBVEVO.Common.Settings.Instance.ManReportRIShowOtherDataSection;
            cbRIMails.Checked = OBVEVO.Common.Settings.Instance.ManReportRIShowMailsSection;
            cbRIExceptionsFromKM.Checked = OBVEVO.Common.Settings.Instance.ManReportRIShowExceptionsFromKMSection;

            cbUDReport.Checked = OBVEVO.Common.Settings.Instance.ManReportUDShowActionReportSection;
            cbUDMeetings.Checked = OBVEVO.Common.Settings.Instance.ManReportUDShowCompleteMeetingsSection;
            cbUDCurrent.Checked = OBVEVO.Common.Settings.Instance.ManReportUDShowCurrentClaimsSection;
            cbUDLivingWage.Checked = OBVEVO.Common.Settings.Instance.ManReportUDShowLivingWageSection;
            cbUDOther.Checked = OBVEVO.Common.Settings.Instance.ManReportUDShowOtherDataSection;
            cbUDMails.Checked = OBVEVO.Common.Settings.Instance.ManReportUDShowMailsSection;
            cbUDExceptionsFromKM.Checked = OBVEVO.Common.Settings.Instance.ManReportUDShowExceptionsFromKMSection;

            cbODReport.Checked = OBVEVO.Common.Settings.Instance.ManReportODShowActionReportSection;
            cbODMeetings.Checked = OBVEVO.Common.Settings.Instance.ManReportODShowCompleteMeetingsSection;
            cbODCurrent.Checked = OBVEVO.Common.Settings.Instance.ManReportODShowCurrentClaimsSection;
            cbODOther.Checked = OBVEVO.Common.Settings.Instance.ManReportODShowOtherDataSection;
            cbODMails.Checked = OBVEVO.Common.Settings.Instance.ManReportODShowMailsSection;
            cbODExceptionsFromKM.Checked = OBVEVO.Common.Settings.Instance.ManReportODShowExceptionsFromKMSection;

            // The VU tab holds a single flag, AdvancedVU, which is not named with the ManReport
            // prefix used by the other tabs.
            cbVUExtended.Checked = OBVEVO.Common.Settings.Instance.AdvancedVU;

            // Assigns the help-icon images after the check boxes are filled. Failure here cannot
            // disturb the loaded values.
            SetIconsBlackAndQuest();
        }

        /// <summary>
        /// Puts the same "quest_black.png" image on the action-report and other-data help icons of
        /// the N, KP, RD, RI and OD tabs.
        /// </summary>
        private void SetIconsBlackAndQuest()
        {
            // The empty catch swallows any exception from IconList.GetImage. If one call throws,
            // the icons after it keep no image, but the form still opens.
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
        /// The designer sets DialogResult.OK on btnOK and makes it the AcceptButton. Enter or a
        /// click therefore runs this handler first, and the dialog then closes with OK.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            // Every check box is written straight into Settings.Instance with no validation. Each
            // flag is a plain bool, so unchecked simply stores false.
            OBVEVO.Common.Settings.Instance.ManReportNShowActionReportSection = cbNReport.Checked;
            OBVEVO.Common.Settings.Instance.ManReportNShowCompleteMeetingsSection = cbNMeetings.Checked;
            OBVEVO.Common.Settings.Instance.ManReportNShowCurrentClaimsSection = cbNCurrent.Checked;
            OBVEVO.Common.Settings.Instance.ManReportNShowExpenseSection = cbNExprense.Checked;
            OBVEVO.Common.Settings.Instance.ManReportNShowOtherDataSection = cbNOther.Checked;
            OBVEVO.Common.Settings.Instance.ManReportNShowSubsidiarySection = cbNSubsidiary.Checked;
            OBVEVO.Common.Settings.Instance.ManReportNShowMailsSection = cbNMails.Checked;

            OBVEVO.Common.Settings.Instance.ManReportKPShowActionReportSection = cbKPReport.Checked;
            OBVEVO.Common.Settings.Instance.ManReportKPShowCompleteMeetingsSection = cbKPMeetings.Checked;
            OBVEVO.Common.Settings.Instance.ManReportKPShowCurrentClaimsSection = cbKPCurrent.Checked;
            OBVEVO.Common.Settings.Instance.ManReportKPShowOtherDataSection = cbKPOther.Checked;
            OBVEVO.Common.Settings.Instance.ManReportKPShowMailsSection = cbKPMails.Checked;
            OBVEVO.Common.Settings.Instance.ManReportKPShowExceptionsFromKMSection = cbKPExceptionsFromKM.Checked;

            OBVEVO.Common.Settings.Instance.ManReportRDShowActionReportSection = cbRDReport.Checked;
            OBVEVO.Common.Settings.Instance.ManReportRDShowCompleteMeetingsSection = cbRDMeetins.Checked;
            OBVEVO.Common.Settings.Instance.ManReportRDShowCurrentClaimsSection = cbRDCurrent.Checked;
            OBVEVO.Common.Settings.Instance.ManReportRDShowExpenseSection = cbRDExpense.Checked;
            OBVEVO.Common.Settings.Instance.ManReportRDShowOtherDataSection = cbRDOther.Checked;
            OBVEVO.Common.Settings.Instance.ManReportRDShowMailsSection = cbRDMails.Checked;

            OBVEVO.Common.Settings.Instance.ManReportRIShowActionReportSection = cbRIReport.Checked;
            OBVEVO.Common.Settings.Instance.ManReportRIShowCompleteMeetingsSection = cbRIMeetings.Checked;
            OBVEVO.Common.Settings.Instance.ManReportRIShowCurrentClaimsSection = cbRICurrent.Checked;
            OBVEVO.Common.Settings.Instance.ManReportRIShowLivingWageSection = cbRILivingWage.Checked;
            OBVEVO.Common.Settings.Instance.ManReportRIShowOtherDataSection = cbRIOther.Checked;
            OBVEVO.Common.Settings.Instance.ManReportRIShowMailsSection = cbRIMails.Checked;
            OBVEVO.Common.Settings.Instance.ManReportRIShowExceptionsFromKMSection = cbRIExceptionsFromKM.Checked;

            OBVEVO.Common.Settings.Instance.ManReportUDShowActionReportSection = cbUDReport.Checked;
            OBVEVO.Common.Settings.Instance.ManReportUDShowCompleteMeetingsSection = cbUDMeetings.Checked;
            OBVEVO.Common.Settings.Instance.ManReportUDShowCurrentClaimsSection = cbUDCurrent.Checked;
            OBVEVO.Common.Settings.Instance.ManReportUDShowLivingWageSection = cbUDLivingWage.Checked;
            OBVEVO.Common.Settings.Instance.ManReportUDShowOtherDataSection = cbUDOther.Checked;
            OBVEVO.Common.Settings.Instance.ManReportUDShowMailsSection = cbUDMails.Checked;
            OBVEVO.Common.Settings.Instance.ManReportUDShowExceptionsFromKMSection = cbUDExceptionsFromKM.Checked;

            OBVEVO.Common.Settings.Instance.ManReportODShowActionReportSection = cbODReport.Checked;
            OBVEVO.Common.Settings.Instance.ManReportODShowCompleteMeetingsSection = cbODMeetings.Checked;
            OBVEVO.Common.Settings.Instance.ManReportODShowCurrentClaimsSection = cbODCurrent.Checked;
            OBVEVO.Common.Settings.Instance.ManReportODShowOtherDataSection = cbODOther.Checked;
            OBVEVO.Common.Settings.Instance.ManReportODShowMailsSection = cbODMails.Checked;
            OBVEVO.Common.Settings.Instance.ManReportODShowExceptionsFromKMSection = cbODExceptionsFromKM.Checked;

            // AdvancedVU is saved together with the per-procedure flags, so it also changes only
            // on OK.
            OBVEVO.Common.Settings.Instance.AdvancedVU = cbVUExtended.Checked;

            // A statistics record for the FormReportsRPP section is sent only after all flags are
            // saved, with three empty string arguments.
            DMStatisticSender.Instance.SendStatistic(string.Empty, string.Empty, string.Empty, DMStatisticSections.FormReportsRPP);
        }


        /// <summary>
        /// Attached to MouseLeave of the help icons so a tooltip opened by a click is asked to hide
        /// when the pointer moves away.
        /// </summary>
        private void toolTip_Hide(object sender, EventArgs e)
        {
            toolTip.Hide(this);
        }

        /// <summary>
        /// Shared MouseClick handler for the help icons. It re-displays the text already registered
        /// for the clicked icon with toolTip.SetToolTip in the designer, so no help text is stored
        /// here.
        /// </summary>
        private void Icon_OtherAdditional_MouseClick(object sender, MouseEventArgs e)
        {
            // Right and middle clicks are ignored.
            if (e.Button == MouseButtons.Left)
            {
                try
                {
                    Control ctrl = (Control)sender;
                    // Returns early when sender is null. The cast itself throws if sender is not a
                    // Control, and the surrounding catch absorbs that.
                    if (ctrl == null) return;

                    string text = toolTip.GetToolTip(ctrl);
                    // An icon with no registered text shows nothing rather than an empty balloon.
                    if (string.IsNullOrEmpty(text)) return;

                    // Hides any tooltip already shown before showing the new one.
                    toolTip.Hide(this);
                    // The offset is relative to the clicked icon. A click at (4, 6) places the
                    // tooltip at (14, 16) inside the icon's coordinates, and the duration of 10000
                    // ms keeps it up for ten seconds unless it is hidden earlier.
                    toolTip.Show(text, ctrl, e.X + 10, e.Y + 10, 10000);
                }
                catch { }
            }
        }
    }
}
