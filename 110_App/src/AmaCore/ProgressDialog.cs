/*
 * Shows progress for a ReportWorker and closes itself when the worker reports a finishing state.
 * AttachWorker subscribes OnProgressChanged to the worker's progress, and each update copies the
 * count, index, caption and cancel availability into the bar, label and button. Closing is vetoed
 * while the cancel button is disabled or while a worker is still attached, and in the latter case
 * the worker is handed the form through PrepareForm. The finishing branches clear the worker and
 * re-enable the button before calling Close, so the veto then lets the close through.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using App.Core2;
using App.Resources;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace AmaCore
{
    [ComVisible(true)]
    public class ProgressDialog : Form
    {
        /// <summary>
        /// Set while a run is attached; the Closing handler keeps the dialog open as long as this
        /// is non-null.
        /// </summary>
        private ReportWorker _worker;

        /// <summary>
        /// Filled from the worker in the Level1 branch of OnProgressChanged.
        /// </summary>
        private Exception _error;

        private IContainer components;

        [AccessedThroughProperty("ProgressBar")]
        private ProgressBar _progressBar;

        [AccessedThroughProperty("LabelInfo")]
        private Label _labelInfo;

        [AccessedThroughProperty("ButtonCancel")]
        private Button _buttonCancel;

        /// <summary>
        /// worker must be non-null, because AttachWorker reads its Progress at once.
        /// </summary>
        public ProgressDialog(string caption, ReportWorker worker)
      {

            Closing += ProgressDialog_Closing;
            _worker = null;
            _error = null;
            InitializeComponent();
            Text = caption;
            AttachWorker(worker);
        }

        /// <summary>
        /// With no worker attached, the Closing handler checks only the cancel button.
        /// </summary>
        public ProgressDialog(string caption)
      {

            Closing += ProgressDialog_Closing;
            _worker = null;
            _error = null;
            InitializeComponent();
            Text = caption;
        }

        private void AttachWorker(ReportWorker worker)
        {
            _worker = worker;
            // Cancel starts enabled only if the worker's progress allows it, and every later
            // update overrides this from ProgressState.IsEnabled.
            GetCancelButton().Enabled = _worker.Progress.IsEnabled;
            _worker.Progress.AddChangedHandler(new ItemHandler(this.OnProgressChanged));
        }

        protected override void Dispose(bool disposing)
        {
            if ((disposing && (components != null)))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        internal virtual ProgressBar GetProgressBar() => _progressBar;

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetProgressBar(ProgressBar value) => _progressBar = value;

        internal virtual Label GetInfoLabel() => _labelInfo;

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetInfoLabel(Label value) => _labelInfo = value;

        internal virtual Button GetCancelButton() => _buttonCancel;

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetCancelButton(Button value) => _buttonCancel = value;

        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.SetProgressBar(new ProgressBar());
            this.SetInfoLabel(new Label());
            this.SetCancelButton(new Button());
            SuspendLayout();
            this.GetProgressBar().Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
            this.GetProgressBar().Location = new Point(8, 32);
            this.GetProgressBar().Name = StringTable.ProgressBarName();
            this.GetProgressBar().Size = new Size(464, 23);
            this.GetProgressBar().TabIndex = 0;
            this.GetInfoLabel().AutoSize = true;
            this.GetInfoLabel().Font = new Font(StringTable.FontName(), 9f, FontStyle.Regular, GraphicsUnit.Point, (byte)(204));
            this.GetInfoLabel().Location = new Point(8, 8);
            this.GetInfoLabel().Name = StringTable.InfoLabelName();
            this.GetInfoLabel().Size = new Size(0, 18);
            this.GetInfoLabel().TabIndex = 1;
            this.GetCancelButton().Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
            this.GetCancelButton().DialogResult = DialogResult.Cancel;
            this.GetCancelButton().FlatStyle = FlatStyle.System;
            this.GetCancelButton().Location = new Point(396, 60);
            this.GetCancelButton().Name = StringTable.ButtonCancelName();
            this.GetCancelButton().TabIndex = 2;
            this.GetCancelButton().Text = StringTable.CachedString792();
            AutoScaleBaseSize = new Size(6, 15);
            ClientSize = new Size(480, 88);
            Controls.Add(GetCancelButton());
            Controls.Add(GetInfoLabel());
            Controls.Add(GetProgressBar());
            Font = new Font(StringTable.FontName(), 9f, FontStyle.Regular, GraphicsUnit.Point, (byte)(204));
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            MinimumSize = new Size(0, 122);
            Name = StringTable.ProgressDialogName();
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = StringTable.ProgressDialogName();
            ResumeLayout(false);
        }

        private void ProgressDialog_Closing(object sender, CancelEventArgs e)
        {
            // A disabled cancel button blocks any close request, whether it comes from the button
            // or from the window frame.
            e.Cancel = !GetCancelButton().Enabled;
            if (!e.Cancel & _worker != null)
            {
                _worker.PrepareForm(this);
                e.Cancel = _worker != null;
            }
            DialogResult = DialogResult.Cancel;
        }

        private void OnProgressChanged(object sender, ProgressState state)
        {
            // Maximum is set before clamping, so an index past the end is cut to Count: Count 10
            // and Index 12 give Value 10. Any value still out of range, such as a negative index,
            // makes the setter throw, and that exception is recorded and cleared so the rest of
            // the update still runs.
            GetProgressBar().Maximum = state.Count;
            if (state.Count < state.Index)
            {
                state.Index = state.Count;
            }
            try
            {
                GetProgressBar().Value = state.Index;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }
            GetInfoLabel().Text = state.Caption;
            GetCancelButton().Enabled = state.IsEnabled;
            // Level4, Level2 and Level1 clear _worker and enable Cancel before calling Close, so
            // the Closing handler allows the close. Level3 and any other value leave the dialog
            // open.
            switch (state.Style)
            {
                case Priority.Level4:
                    {
                        _worker = null;
                        GetCancelButton().Enabled = true;
                        Close();
                        return;
                    }

                case Priority.Level2:
                    {
                        _worker = null;
                        GetCancelButton().Enabled = true;
                        Close();
                        return;
                    }

                case Priority.Level1:
                    {
                        // Reads from the worker before the field is cleared two lines below.
                        _error = _worker.GetProcessedCount();
                        GetCancelButton().Enabled = true;
                        _worker = null;
                        Close();
                        return;
                    }

                case Priority.Level3:
                    {
                        return;
                    }
            }
        }
    }
}
