/*
 * Shows worker bank details in a fixed-size Windows Forms dialog that hosts the WPF
 * WorkerPropsControl through an ElementHost. Each static factory builds a BankDetailsEditor a
 * different way (by owner ids, from a record, or by id lookup) and sets the title. The private
 * constructor links the editor and the form, then binds the editor as the control's DataContext.
 * Closing the form disposes the editor.
 */
using GARTARO.Data.CS.DebtorWorkers.WorkerProps;
using App.DebtDialogs;
using App.Resources;
using App.Sync;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Integration;

namespace App.Data5
{
    public class WorkerPropsForm : Form
    {
        private BankDetailsEditor _dataContext;

        private IContainer components;

        private ElementHost elementHost;

        private WorkerPropsControl blunderMassControl;

        /// <summary>
        /// Passes Guid.Empty as the second owner id, whereas OpenWorkerForDebtor supplies a real
        /// one.
        /// </summary>
        public static WorkerPropsForm OpenWorker(Guid workerPhysic, bool isEdit)
        {
            return new WorkerPropsForm(BankDetailsEditor.CreateWithOwner(workerPhysic, Guid.Empty, isEdit))
            {
                Text = StringTable.WorkerFormTitle()
            };
        }

        /// <summary>
        /// The title values come from the record cast to DebtorRecord, so a record of any other
        /// type throws InvalidCastException here.
        /// </summary>
        public static WorkerPropsForm OpenFromRecord(MandateRecord worker, bool isEdit)
        {
            return new WorkerPropsForm(BankDetailsEditor.CreateFromRecord(worker, isEdit))
            {
                Text = string.Format(StringTable.WorkerFormTitleFormat(), ((DebtorRecord)worker).Summary, ((DebtorRecord)worker).IsDeleted, ((DebtorRecord)worker).Label)
            };
        }

        public static WorkerPropsForm OpenWorkerForDebtor(Guid worker, Guid workerPhysic, bool isEdit)
        {
            return new WorkerPropsForm(BankDetailsEditor.CreateWithOwner(worker, workerPhysic, isEdit))
            {
                Text = StringTable.WorkerFormTitle()
            };
        }

        /// <summary>Создает и иницализирует форму</summary>
        public static WorkerPropsForm OpenFromLookup(Guid worker, bool isEdit)
        {
            // The editor is built first so that its loaded record can supply the title values.
            var model = BankDetailsEditor.CreateFromId(worker, isEdit);
            return new WorkerPropsForm(model)
            {
                Text = string.Format(StringTable.WorkerFormTitleFormat(), ((DebtorRecord)model.Record).Summary, ((DebtorRecord)model.Record).IsDeleted, ((DebtorRecord)model.Record).Label)
            };
        }

        private WorkerPropsForm(BankDetailsEditor mmm)
        {
            // The form is given to the editor before the control exists.
            mmm.OwnerForm = this;
            _dataContext = mmm;

            InitializeComponent();

            // Must follow InitializeComponent, which is where the control is created.
            blunderMassControl.DataContext = mmm;

            // A locked editor shows the control's defaultItem element. Otherwise the element keeps
            // the visibility set in the control.
            if (mmm.IsLocked)
            {
                blunderMassControl.defaultItem.Visibility = System.Windows.Visibility.Visible;
            }
        }

        private void HandleFormClosing(object sender, FormClosingEventArgs e)
        {
            // The editor is disposed when the form closes, not in Dispose.
            _dataContext.Dispose();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds a 604 by 506 dialog with the host filling the client area, no maximize, minimize
        /// or taskbar entry, and the closing handler wired.
        /// </summary>
        private void InitializeComponent()
        {
            elementHost = new ElementHost();
            blunderMassControl = new WorkerPropsControl();
            SuspendLayout();

            elementHost.Dock = DockStyle.Fill;
            elementHost.Location = new Point(0, 0);
            elementHost.Name = StringTable.ElementHostName();
            elementHost.Size = new Size(604, 506);
            elementHost.TabIndex = 0;
            elementHost.Text = StringTable.ElementHostName();
            elementHost.Child = blunderMassControl;

            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(604, 506);
            Controls.Add(elementHost);
            FormBorderStyle = FormBorderStyle.FixedSingle;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = StringTable.WorkerFormName();
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            Text = StringTable.WorkerFormName();
            FormClosing += new FormClosingEventHandler(HandleFormClosing);

            ResumeLayout(false);
        }
    }
}
