using GARTARO.Data.CS.Debtor.Model;
using OBVEVO.Common;
using OBVEVO.Domain.Search;
using OBVEVO.WebForms;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors;
using System;
using System.Runtime.InteropServices;
using System.Web.Script.Serialization;
using System.Windows.Forms;

namespace GARTARO.Data.CS.Debtor.Forms
{
    /// <summary>
    /// Окно с данными о доходах от должника
    /// </summary>
    [ComVisible(true)]
    public class FormDebtorIncomeProps :
        WebBrowserFormBase
    {

        /// <summary>
        /// Информация о доходах в json строке
        /// </summary>
        public string DebtorIncomeJson;

        /// <summary>
        /// Объект с выбранными значениями для доходов должника
        /// </summary>
        private IncomeInfo _incomeInfo;
        /// <summary>
        /// Вызываемый метод для сохранения форму в вызывной контрол
        /// </summary>
        private Action<IncomeInfo> _saveIncome;
        /// <summary>
        /// Идентификатор лицензии
        /// </summary>
        private string _licenseId;
        /// <summary>
        /// Последняя дата действия сопровождения
        /// </summary>
        private DateTime _maxSupportDate;
        /// <summary>
        /// Конструктор класса <see cref="FormDebtorIncomeProps"/>
        /// </summary>
        /// <param name="model">Сведения о доходах должника</param>
        /// <param name="callback">Метод сохранения сведений о доходах</param>
        /// <param name="licenseId">Идентификатор лицензии</param>
        /// <param name="maxSupportDate">Последняя дата действия сопровождения</param>
        public FormDebtorIncomeProps(
            IncomeInfo model,
            Action<IncomeInfo> callback,
            string licenseId, DateTime maxSupportDate)
        {
            this.InitializeComponent();
            this._incomeInfo = model;
            this._saveIncome = callback;
            this._licenseId = licenseId;
            this._maxSupportDate = maxSupportDate;

            this.WebBrowser.ScriptErrorsSuppressed = false;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // FormDebtorIncomeProps
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(552, 350);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Location = new System.Drawing.Point(0, 0);
            this.MinimumSize = new System.Drawing.Size(552, 350);
            this.Name = "FormDebtorIncomeProps";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Доходы должника";
            this.Load += new System.EventHandler(this.FormDebtorIncomeProps_Load);
            this.ResumeLayout(false);

        }
        /// <summary>
        /// Событие загрузки окна
        /// </summary>
        void FormDebtorIncomeProps_Load(object sender, EventArgs e)
        {
            this.WebBrowser.Navigate(PathHelper.FormDebtorIncomeHtmlPath);
        }

        /// <summary>
        /// Закрыть форму формуляра
        /// </summary>
        public void CloseDebtorIncomeExternal()
        {
            this.Close();
        }

        /// <summary>
        /// Сохранить сведения о доходах и закрыть форму
        /// </summary>
        public void SaveDebtorIncomeExternal(string debtorIncomeContent)
        {
            DebtorIncomeJson = debtorIncomeContent;

            JavaScriptSerializer ser = new JavaScriptSerializer();
            IncomeInfo incomeInfo = ser.Deserialize<IncomeInfo>(debtorIncomeContent);
            // The callback runs before the form closes, so a failure while saving leaves the
            // window open.
            _saveIncome(incomeInfo);

            this.Close();
        }

        /// <summary>
        /// Получить доходы должника
        /// </summary>
        /// <returns>Доходы должника в виде json</returns>
        public string GetDebtorIncomeExternal()
        {
            if (_incomeInfo == null)
                return "";

            JavaScriptSerializer ser = new JavaScriptSerializer();
            return ser.Serialize(_incomeInfo);
        }

        public string GetMimelioOptions()
        {
            string token = string.Empty;
            bool available = true;
            try
            {
                token = this._licenseId;
            }
            catch(Exception)
            {
                available = false;
            }

            // The query placeholder is left in the URL for the page to substitute; the token and
            // product version are filled in here.
            string url = OBVEVO.Common.Settings.Instance.ALinkAnalytics + $@"/rest/company?auth_token={token}&query=%QUERY&limit=20&offset=0&ver={OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL}&options[category]=&options[region]=&options[city]=&options[street]=&options[ogrn]=&options[inn]=&options[okpo]=&options[bik]=&options[kpp]=&options[court]=";

            // Support counts as active through the instant of the last support date, compared with
            // local time.
            var supportIsActive = _maxSupportDate >= DateTime.Now;

            return Newtonsoft
                .Json
                .JsonConvert
                .SerializeObject(new SearchSettings()
                {
                    Token = token,
                    SearchUrl = url,
                    SupportIsActive = supportIsActive,
                    SearchAvailable = available,
                    Version = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL
                });
        }

        public string FindContacts(string query)
        {
            // Contact search runs on the calling thread, so the page waits until results are
            // mapped to JSON.
            var searchResults = OBVEVO.Data.BO.ContactBO.FindContactByString(query, false);
            return GARTARO.Data.CS.SearchResult.SearchResultMapper.GetJsonResults(searchResults);

        }
    }
}
