/*
 * Shows an export dialog whose content is a web page in a WebBrowser; the page reaches this form
 * through ObjectForScripting, reading the settings as JSON from GetData and returning them to
 * OkForm. The initial model asks for the current procedure over the last seven days. On load the
 * procedure list is filled from the database before the page is navigated. After an OK result the
 * caller reads exportExcelModel, which OkForm has replaced with the page's JSON.
 */
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.WebForms.Helpers;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.Data.CS.Documents.ExportExcel
{
    /// <summary>
    /// COM visibility lets script in the hosted page call GetData, OkForm and CloseForm.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class FormExportExcel : Form, IExportExcelProps
    {
        public ExportExcelModel exportExcelModel = CreateExportExcelModel();

        public FormExportExcel()
        {
            InitializeComponent();
        }

        private static ExportExcelModel CreateExportExcelModel()
        {
            var model = new ExportExcelModel();
            model.ExportType = ExportExcelType.currentProcedure;
            DateTime dt = DateTime.Now;
            dt = dt.AddDays(-7);
            model.PeriodStartDate = dt.ToString("dd.MM.yyyy");
            dt = DateTime.Now;
            model.PeriodFinishDate = dt.ToString("dd.MM.yyyy");
            model.ForAllTime = false;
            return model;
        }

        private ManagerProcedureDS managerProcedureDS;
        private DeptorDS deptorDS;
        private ManagerDS managerDS;
        private void FillProcedureList()
        {
            if (OBVEVO.Common.Settings.Instance.EnableRecordCountCheckInExportExcel)
            {
                int procedureCount = ManagerProcedureBO.GetCountNotClosedProcedures(DB.g_Connection);
                // With the check enabled, a count of 0 or more than 100 open procedures returns
                // early and leaves ProcedureList empty.
                if (procedureCount <= 0 || procedureCount > 100)
                {
                    return;
                }
            }
            managerProcedureDS = ManagerProcedureBO.GetAll(false);
            deptorDS = DeptorBO.GetAll(true);
            managerDS = ManagerBO.GetAll(null);
            foreach (var row in managerProcedureDS.ManagerProcedure)
            {
                // First throws if a procedure has no matching debtor or manager row, which ends
                // the fill with an exception.
                var mdr = deptorDS.Deptor.First(d => d.deptor_id == row.deptor_id);
                var mgr = managerDS.Manager.First(m => m.manager_id == row.manager_id);
                exportExcelModel.ProcedureList.Add(new ProcedureInfoModel(row, mdr, mgr));
            }
        }

        private void FormExportExcel_Load(object sender, EventArgs e)
        {
            FillProcedureList();

            webBrowser1.ObjectForScripting = this;
            webBrowser1.Navigate(PathHelper.ExportExcelProps);
        }


        #region IExportExcelProps Members

        public string GetData()
        {
            return JsonConvert.SerializeObject(exportExcelModel);
        }

        public void OkForm(string json)
        {
            // Replaces the whole model, so fields missing from the JSON take their defaults rather
            // than earlier values.
            exportExcelModel = JsonConvert.DeserializeObject<ExportExcelModel>(json);
            DialogResult = DialogResult.OK;
            Close();
        }

        public void CloseForm()
        {
            // Setting DialogResult on a form shown with ShowDialog closes it.
            DialogResult = DialogResult.Cancel;
        }

        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.WebBrowser webBrowser1;

        private void InitializeComponent()
        {
            this.webBrowser1 = new System.Windows.Forms.WebBrowser();
            this.SuspendLayout();
            // 
            // webBrowser1
            // 
            this.webBrowser1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webBrowser1.Location = new System.Drawing.Point(0, 0);
            this.webBrowser1.MinimumSize = new System.Drawing.Size(20, 20);
            this.webBrowser1.Name = "webBrowser1";
            this.webBrowser1.ScrollBarsEnabled = false;
            this.webBrowser1.Size = new System.Drawing.Size(764, 581);
            this.webBrowser1.TabIndex = 0;
            // 
            // FormExportExcel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(764, 581);
            this.Controls.Add(this.webBrowser1);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormExportExcel";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Экспорт в MS Excel";
            this.Load += new System.EventHandler(this.FormExportExcel_Load);
            this.ResumeLayout(false);
        }
    }
}
