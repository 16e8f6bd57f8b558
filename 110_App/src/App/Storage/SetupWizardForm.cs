/*
 * A two-step wizard dialog: the first step collects a file path and a checkbox option, and the
 * second step builds an ImportJob2 from them and shows its progress. Load registers the two pages
 * as steps in order, and ShowStep switches between them and sets the header texts and button
 * states. NextButton_Click checks the path, advances, and creates and starts the job. Job_Progress
 * then drives the icons, progress bar and buttons, and closes the form when a final Style arrives.
 * Closing is cancelled while AbortButton is disabled or a job is still held, and at the last step
 * the DialogResult comes from mShowBrowserModal.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.InteropServices;
using AmaCore;
using App.Core2;
using App.Import;
using App.Resources;

namespace App.Storage
{
    [ComVisible(true)]
    public partial class SetupWizardForm : Form
    {
        /// <summary>
        /// Guid.Empty means no role was given; ImportJob2 also receives this as a separate bool
        /// (mRoleId == Guid.Empty).
        /// </summary>
        private Guid mRoleId;
        private long mSubjectId;
        private long mOrgClientId;
        private bool mIsTemp;
        /// <summary>
        /// Non-null from the start of step 1 until a final progress Style arrives or job creation
        /// fails; while it is set, every close attempt is cancelled.
        /// </summary>
        private ImportJob2 mCryptoProcessor;
        private Exception mLastError;
        /// <summary>
        /// Refreshed from ReportText on each progress report and returned by GetResultMessage, so
        /// it stays empty until the first report.
        /// </summary>
        private string mOutPutFile;
        /// <summary>
        /// Set only by the Level4 and Level1 outcomes; at the last step it chooses OK over Cancel
        /// when the form closes.
        /// </summary>
        private bool mShowBrowserModal;
        /// <summary>
        /// currentStep indexes stepPanels, stepTitles and stepSubtitles in parallel, so all three
        /// must hold the same number of entries (two here).
        /// </summary>
        protected int currentStep;
        protected ArrayList stepPanels;
        protected string[] stepTitles;
        protected string[] stepSubtitles;

        public SetupWizardForm()
        {
            Load += SetupWizardForm_Load;
            Closing += SetupWizardForm_Closing;
            mRoleId = Guid.Empty;
            mOrgClientId = -1L;
            mSubjectId = -1L;
            mIsTemp = false;
            mCryptoProcessor = null;
            mLastError = null;
            mOutPutFile = string.Empty;
            mShowBrowserModal = false;
            currentStep = 0;
            stepPanels = new ArrayList();
            stepTitles = new[] { StringTable.BgK(), StringTable.ao() };
            stepSubtitles = new[] { StringTable.Bgk(), StringTable.BgL() };

            InitializeComponent();
        }

        /// <summary>
        /// Starts from the same defaults as the parameterless constructor, then overwrites them;
        /// note that the subject id comes before the client id.
        /// </summary>
        public SetupWizardForm(Guid ARoleId, long ASubjectId, long AClientId, bool AIsTemp)
        {
            Load += SetupWizardForm_Load;
            Closing += SetupWizardForm_Closing;
            mRoleId = Guid.Empty;
            mOrgClientId = -1L;
            mSubjectId = -1L;
            mIsTemp = false;
            mCryptoProcessor = null;
            mLastError = null;
            mOutPutFile = string.Empty;
            mShowBrowserModal = false;
            currentStep = 0;
            stepPanels = new ArrayList();
            stepTitles = new[] { StringTable.BgK(), StringTable.ao() };
            stepSubtitles = new[] { StringTable.Bgk(), StringTable.BgL() };
            mRoleId = ARoleId;
            mOrgClientId = AClientId;
            mSubjectId = ASubjectId;
            mIsTemp = AIsTemp;
            InitializeComponent();
        }

        public string GetResultMessage() => mOutPutFile;

        private void SetupWizardForm_Load(object sender, EventArgs e)
        {
            // The add order fixes the step indices (0 is Page1Panel, 1 is Page3Panel), and
            // ShowStep needs the list filled before it indexes into it.
            stepPanels.Add(Page1Panel);
            stepPanels.Add(Page3Panel);
            ShowStep(0);
        }

        private void SetupWizardForm_Closing(object sender, CancelEventArgs e)
        {
            // ShowStep disables AbortButton on the last step, so closing there only succeeds after
            // Job_Progress re-enables it and clears mCryptoProcessor.
            e.Cancel = !AbortButton.Enabled;
            if (mCryptoProcessor is object)
            {
                mCryptoProcessor.PrepareForm(this);
                e.Cancel = true;
            }

            // Example: at step 1 after a Level4 report, mShowBrowserModal is true, so the result
            // is OK; after a Level2 report it stays false, so the result is Cancel.
            if (currentStep == checked((stepPanels.Count - 1)))
            {
                if (mShowBrowserModal == true)
                {
                    DialogResult = DialogResult.OK;
                }
                else
                {
                    DialogResult = DialogResult.Cancel;
                }
            }
        }

        /// <summary>
        /// Hides and disables every step panel, then shows the chosen one; an index outside
        /// stepPanels throws. For index 0 with two steps, Next shows lv(), Abort is enabled and
        /// Back is disabled; for index 1, Next shows BgX() and both Abort and Back are disabled.
        /// </summary>
        private void ShowStep(int index)
        {
            var enumerator = stepPanels.GetEnumerator();
            while (enumerator.MoveNext())
            {
                var step = (Panel)enumerator.Current;
                step.Visible = false;
                step.Enabled = false;
            }

            Panel currentPanel = (Panel)stepPanels[index];
            currentPanel.Visible = true;
            currentPanel.Enabled = true;
            StepDescLabel.Text = stepTitles[index];
            StepSubDescLabel.Text = stepSubtitles[index];
            currentStep = index;
            NextButton.Enabled = true;
            NextButton.Text = Conversions.ToString(Interaction.IIf(index == stepPanels.Count - 1, StringTable.BgX(), StringTable.lv()));
            AbortButton.Enabled = index < checked((stepPanels.Count - 1));
            BackButton.Enabled = AbortButton.Enabled && index > 0;
        }

        /// <summary>
        /// The first switch checks or finishes the current step: on the last step, Next closes the
        /// form instead of advancing. The second switch runs work for the step just entered.
        /// </summary>
        private void NextButton_Click(object sender, EventArgs e)
        {
            Cursor = Cursors.WaitCursor;
            int lNextStepCounter = checked((currentStep + 1));
            try
            {
                switch (currentStep)
                {
                    case 0:
                        {
                            // A path of only whitespace counts as empty, and the wizard stays on
                            // step 0.
                            if (Strings.Trim(ExcelPathTextBox.Text).Length == 0)
                            {
                                Cursor = Cursors.Default;
                                MessageDisplay.ShowWarning(this, StringTable.Bgx());
                                return;
                            }

                            break;
                        }
                    case 1:
                        {
                            Close();
                            return;
                        }
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception lEx = ex;
                Cursor = Cursors.Default;
                MessageDisplay.ShowWarning(this, lEx.Message);
                ProjectData.ClearProjectError();
                return;
            }

            // The step is shown before the job is created, so the progress page and its disabled
            // buttons are in place when the first reports arrive.
            ShowStep(lNextStepCounter);
            try
            {
                switch (currentStep)
                {
                    case 1:
                        mCryptoProcessor = new ImportJob2(ExcelPathTextBox.Text, SafeModeCheckBox.Checked, mRoleId, mSubjectId, mOrgClientId, mRoleId == Guid.Empty, mIsTemp);
                        mCryptoProcessor.Progress.A(new ItemHandler(Job_Progress));
                        // If creating or starting the job throws, the catch below drops the job
                        // and returns to step 0, so closing is no longer blocked.
                        mCryptoProcessor.ReadLastSequence();
                        break;
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception lEx = ex;
                Cursor = Cursors.Default;
                mCryptoProcessor = null;
                ShowStep(0);
                MessageDisplay.ShowWarning(this, lEx.Message);
                ProjectData.ClearProjectError();
                return;
            }

            Cursor = Cursors.Default;
        }

        private void BackButton_Click(object sender, EventArgs e)
        {
            // Guards step 0; NextButton is re-enabled because a progress report may have disabled
            // it.
            if (currentStep > 0)
            {
                NextButton.Enabled = true;
                ShowStep(checked((currentStep - 1)));
            }
        }

        private void BrowseButton_Click(object sender, EventArgs e)
        {
            // The path changes only when the user confirms the dialog, so cancelling keeps any
            // typed text.
            if (OpenExcelDialog.ShowDialog() == DialogResult.OK)
                ExcelPathTextBox.Text = OpenExcelDialog.FileName;
        }

        /// <summary>
        /// Level2 reports leave the icons unchanged. For step 0, option 1 gets image 0 and bold
        /// text; step 1 marks option 1 with image 1 and regular text, then makes option 2 current
        /// in the same way; step 2 marks option 2 with image 1. A Level1 status uses image 2 and
        /// red text instead. haveImageList only checks for a non-empty list, and errors are
        /// rethrown wrapped with the BgY() message.
        /// </summary>
        private void UpdateStepStatus(int aStep, Priority lStatus)
        {
            if (lStatus != Priority.Level2)
            {
                bool haveImageList = StatusImageList.Images is object && StatusImageList.Images.Count > 0;
                try
                {
                    switch (aStep)
                    {
                        case 0:
                            {
                                if (haveImageList == true)
                                {
                                    Option1Icon.Image = StatusImageList.Images[0];
                                }

                                Option1Label.Font = new Font(Option1Label.Font, FontStyle.Bold);
                                if (lStatus == Priority.Level1)
                                {
                                    if (haveImageList)
                                    {
                                        Option1Icon.Image = StatusImageList.Images[2];
                                    }

                                    Option1Label.ForeColor = Color.Red;
                                }

                                break;
                            }

                        case 1:
                            {
                                Option1Label.Font = new Font(Option1Label.Font, FontStyle.Regular);
                                if (haveImageList)
                                {
                                    Option1Icon.Image = StatusImageList.Images[1];
                                }

                                if (haveImageList)
                                {
                                    Option2Icon.Image = StatusImageList.Images[0];
                                }

                                Option2Label.Font = new Font(Option2Label.Font, FontStyle.Bold);
                                if (lStatus == Priority.Level1)
                                {
                                    if (haveImageList)
                                    {
                                        Option2Icon.Image = StatusImageList.Images[2];
                                    }

                                    Option2Label.ForeColor = Color.Red;
                                }

                                break;
                            }

                        case 2:
                            {
                                Option2Label.Font = new Font(Option2Label.Font, FontStyle.Regular);
                                if (haveImageList)
                                {
                                    Option2Icon.Image = StatusImageList.Images[1];
                                }

                                break;
                            }
                    }
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    Exception lEx = ex;
                    throw new Exception(StringTable.BgY(), lEx);
                }
            }
        }

        /// <summary>
        /// Runs for each progress report from the job and pushes it into the progress controls and
        /// buttons.
        /// </summary>
        private void Job_Progress(object sender, ProgressState e)
        {
            if (mCryptoProcessor is object)
            {
                mOutPutFile = mCryptoProcessor.ReportText();
            }

            UpdateStepStatus(e.SelectedIndex, e.Style);
            ImportProgressBar.Maximum = e.Count;
            // The index is clamped because ProgressBar.Value above Maximum throws; for example,
            // Count 50 with Index 60 shows 50.
            if (e.Count < e.Index)
            {
                e.Index = e.Count;
            }

            ImportProgressBar.Value = e.Index;
            InfoLabel.Text = e.Caption;
            // The buttons first follow the job's IsEnabled, and the final Styles below then
            // override them.
            AbortButton.Enabled = e.IsEnabled;
            NextButton.Enabled = e.IsEnabled;
            switch (e.Style)
            {
                // Success path: clears the job and re-enables the buttons so the Closing handler
                // lets the close through, and sets the flag so the result is OK.
                case Priority.Level4:
                    {
                        mCryptoProcessor = null;
                        AbortButton.Enabled = true;
                        NextButton.Enabled = true;
                        mShowBrowserModal = true;
                        Close();
                        break;
                    }

                // Clears the job and closes without setting the flag, so at the last step the
                // result is Cancel.
                case Priority.Level2:
                    {
                        mCryptoProcessor = null;
                        AbortButton.Enabled = true;
                        Close();
                        break;
                    }

                case Priority.Level1:
                    {
                        // The GetProcessedCount result must be read before mCryptoProcessor is
                        // cleared; its Message replaces the caption, and the flag makes the result
                        // OK.
                        mLastError = ((ReportWorker)mCryptoProcessor).GetProcessedCount();
                        AbortButton.Enabled = true;
                        NextButton.Enabled = true;
                        mCryptoProcessor = null;
                        InfoLabel.Text = mLastError.Message;
                        mShowBrowserModal = true;
                        Close();
                        break;
                    }
            }
        }

    }
}
