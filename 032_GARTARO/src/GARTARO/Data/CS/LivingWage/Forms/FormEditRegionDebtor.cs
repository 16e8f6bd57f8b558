/*
 * Shows an HTML page in a modal dialog for choosing whether the living-wage calculation uses the
 * registration region or the actual-residence region. The page's script reads the current choice
 * as JSON from GetRegionInfoModel and posts the new choice through SaveEditRegionDebtor, which
 * keeps the JSON in regionModel and closes with OK. This form does not write to the debtor row;
 * FormCalculationLivingWageMinimum parses regionModel and applies it.
 */
using GARTARO.Data.CS.LivingWage.Model;
using Newtonsoft.Json;
using OBVEVO.Analytics;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.WebForms;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces;
using System;
using System.Drawing;
using System.Web.Script.Serialization;
using System.Windows.Forms;

namespace GARTARO.Data.CS.LivingWage.Forms {
    [System.Runtime.InteropServices.ComVisible(true)]
    public class FormEditRegionDebtor : WebBrowserFormBase, IEditDebtorRegionExternalcs
    {
        // Добавляем переменную для хранения данных должника
        private readonly DeptorDS.DeptorRow _debtorRow;
        private readonly JavaScriptSerializer _json = new JavaScriptSerializer();
        /// <summary>
        /// Stays empty unless SaveEditRegionDebtor runs, so readers check DialogResult first.
        /// </summary>
        public string regionModel = string.Empty;

        public FormEditRegionDebtor()
        {
            InitializeComponent();
            WebBrowser.ScriptErrorsSuppressed = false;
        }

        public FormEditRegionDebtor(DeptorDS.DeptorRow debtorRow)  {
            InitializeComponent();
            _debtorRow = debtorRow;
            WebBrowser.ScriptErrorsSuppressed = false;
        }

        private void InitializeComponent()
        {
            SuspendLayout();
            AutoScaleDimensions = new SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            ClientSize = new Size(592, 271);
            Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Location = new Point(0, 0);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "FormEditRegionDebtor";
            StartPosition = FormStartPosition.CenterParent;
            Text = "Редактирование региона должника";
            Load += FormEditRegionDebtor_Load;
            ResumeLayout(false);
        }

        private void FormEditRegionDebtor_Load(object sender, EventArgs e)  {
            WebBrowser.Navigate(PathHelper.FormLivingWageMainEditRegion);
            SetContextMenuItemForInputElement();
            SendScreenToGoogleAnalitycs(Text);
        }

        /// <summary>
        /// Форма должника для получения информации о регионе
        /// Регион и возвращаем указатель регион прожиточного минимума(по регистрации или по месту проживания)
        /// </summary>
        public string GetRegionInfoModel() {
            string region = string.Empty;
            // region_for_registration carries the choice flag. region is the raw column value, and
            // region_id is empty when the chosen id column is null.
            string regionWhichToUse = "по_месту_регистрации";
            string region1 = _debtorRow.region1;
            string region_id = string.Empty;

            if(_debtorRow.use_fact_region_for_living_wage) {      // Должники живет по фактическому адресу
                regionWhichToUse = "по_месту_проживания";
                region1 = _debtorRow.region2;
                if(!_debtorRow.Isid_region_factNull()) {
                    region_id = _debtorRow.id_region_fact.ToString();
                }
            }
            else {
                if(!_debtorRow.Isid_regionNull()) {
                    region_id = _debtorRow.id_region.ToString();
                }
            }

            var objReturn = new {
                region_for_registration = regionWhichToUse,
                region = region1,
                region_id
            };
            return _json.Serialize(objReturn);
        }

        public void SaveEditRegionDebtor(string model) {
            // The model string is stored exactly as received; parsing happens in the caller after
            // ShowDialog returns OK.
            regionModel = model;
            DialogResult = DialogResult.OK;
            Close();
        }
        /// <summary>
        /// Закрывает форму
        /// </summary>
        /// <param name="sumItogo"></param>
        public void CloseForm(string sumItogo) // Осталась для работы с javascript
        {
            // Closing without setting DialogResult makes ShowDialog return Cancel, so the caller
            // skips the region update.
            Close();
        }

        private static readonly log4net.ILog _logger = log4net.LogManager.GetLogger(typeof(FormEditRegionDebtor));
    }
}
