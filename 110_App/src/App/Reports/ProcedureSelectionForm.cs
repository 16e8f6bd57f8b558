/*
 * Dialog that hosts a web page in a WebBrowser for choosing procedures and export options,
 * exchanging them as JSON with the page's script. On load it fills Settings.ProcedureList from
 * procedure, debtor and manager data, exposes itself to the page through ObjectForScripting, which
 * needs the ComVisible attribute, and navigates. The page reads the settings through
 * GetSessionName and returns edited ones through OpenSession, which replaces Settings and closes
 * with OK; CloseSession sets Cancel.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using AmaCore;
using App.Data4;
using App.Data5;
using App.Resources;
using Bankruptcy.Core;
using CreditorRegistry;
using DataAccess;
using DataSync;


namespace App.Reports
{
    [ComVisibleAttribute(true)]
    public class ProcedureSelectionForm : Form, IWorkbookSession
    {
        private ManagerProcedureDataSet procedures;

        private DebtorTable debtors;

        private ManagerDataSet managers;

        private IContainer components;

        private WebBrowser browser;

        /// <summary>
        /// The default period covers the last seven days up to now, with both dates formatted by
        /// the same resource format string; ProcedureList stays empty until the form loads.
        /// </summary>
        public ExportSettings Settings = CreateDefaultSettings();

        public ProcedureSelectionForm()
        {
            InitializeComponent();
        }

        private static ExportSettings CreateDefaultSettings()
        {
            return new ExportSettings
            {
                ExportType = StringTable.LocalText511(),
                PeriodStartDate = DateTime.Now.AddDays(-7.0).ToString(StringTable.ci()),
                PeriodFinishDate = DateTime.Now.ToString(StringTable.ci()),
                ForAllTime = false
            };
        }

        private void LoadProcedures()
        {
            // With this setting on, procedures load only when the record count is between 1 and
            // 100; otherwise the list stays empty.
            if (AppConfig.k().UseSignerCourier)
            {
                int count = ProcedureService.CountRecords(DbConnectionManager.Connection);
                if (count <= 0 || count > 100)
                {
                    return;
                }
            }
            procedures = ProcedureService.LoadBookings(false, null);
            debtors = DebtorRepository.LoadDebtorsOnConnection(true, null);
            managers = DebtorRepository2.A(null);
            using (IEnumerator<ManagerProcedureDataSet.ManagerProcedureRow> enumerator = procedures.A.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    ManagerProcedureDataSet.ManagerProcedureRow procedure = enumerator.Current;
                    // Each procedure needs a matching debtor row and manager row, as First throws
                    // InvalidOperationException when none matches.
                    DebtorTable.DebtorRow debtor = debtors.A.First((DebtorTable.DebtorRow row) => row.A == procedure.B);
                    ManagerDataSet.ManagerRow manager = managers.Managers.First((ManagerDataSet.ManagerRow row) => row.Column01 == procedure.A);
                    Settings.ProcedureList.Add(new ProcedureItem(procedure, debtor, manager));
                }
            }
        }

        private void FormLoad(object sender, EventArgs e)
        {
            LoadProcedures();
            // Set before navigating, so the page's script can reach GetSessionName, OpenSession
            // and CloseSession once it loads.
            browser.ObjectForScripting = this;
            browser.Navigate(AppPaths.ai());
        }

        public string GetSessionName()
        {
            return Newtonsoft.Json.JsonConvert.SerializeObject(Settings);
        }

        public void OpenSession(string json)
        {
            // The deserialized settings replace the list built on load, and each item is created
            // through ProcedureItem's parameterless constructor.
            Settings = Newtonsoft.Json.JsonConvert.DeserializeObject<ExportSettings>(json);
            base.DialogResult = DialogResult.OK;
            Close();
        }

        public void CloseSession()
        {
            // For a form shown modally, setting DialogResult alone closes it.
            base.DialogResult = DialogResult.Cancel;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.browser = new WebBrowser();
            base.SuspendLayout();
            this.browser.Dock = DockStyle.Fill;
            this.browser.Location = new System.Drawing.Point(0, 0);
            this.browser.MinimumSize = new System.Drawing.Size(20, 20);
            this.browser.Name = StringTable.dZy();
            this.browser.ScrollBarsEnabled = false;
            this.browser.Size = new System.Drawing.Size(764, 581);
            this.browser.TabIndex = 0;
            base.AutoScaleDimensions = new SizeF(96f, 96f);
            base.AutoScaleMode = AutoScaleMode.Dpi;
            base.BackColor = System.Drawing.Color.White;
            base.ClientSize = new System.Drawing.Size(764, 581);
            base.Controls.Add(this.browser);
            base.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, (byte)204);
            base.FormBorderStyle = FormBorderStyle.FixedDialog;
            base.MaximizeBox = false;
            base.MinimizeBox = false;
            base.Name = StringTable.EHJ();
            base.ShowIcon = false;
            base.ShowInTaskbar = false;
            base.StartPosition = FormStartPosition.CenterParent;
            base.Text = StringTable.EHj();
            base.Load += new EventHandler(this.FormLoad);
            base.ResumeLayout(false);
        }
    }
}
