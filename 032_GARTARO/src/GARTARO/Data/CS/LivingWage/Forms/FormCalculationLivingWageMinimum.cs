/*
 * Hosts an HTML page in a dialog that calculates a debtor's living-wage minimum, and exposes
 * public methods that the page's script calls with JSON strings. GetLivingWageModel chooses a
 * region from the debtor row's registration or actual-residence column and asks the bridge for
 * that region's living-wage data. It then counts dependents through the family DAO and returns one
 * JSON object for the page. EditRegionDeptor opens FormEditRegionDebtor, writes the chosen region
 * into the shared debtor row, saves the dataset and fetches the sums again. BtnOk stores the
 * page's final sums in public fields and closes with OK, so callers read those fields after
 * ShowDialog returns.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Globalization;
using System.Windows.Forms;
using GARTARO.Data.CS.LivingWage.Model;
using Newtonsoft.Json;
using OBVEVO.Analytics;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.WebForms;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces;
using System.Collections.Generic;
using System.Collections;
using System.Dynamic;
using System.Web.Script.Serialization;
using GARTARO.Debtor.Main.DebtorFamily.Data;
using OBVEVO.Domain.DebtorFamily;

namespace GARTARO.Data.CS.LivingWage.Forms {
    /// <summary>
    /// ComVisible lets the script of the page in the embedded browser call the public methods of
    /// this form.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class FormCalculationLivingWageMinimum : WebBrowserFormBase, ILivingWageMinimumExternal
    {
        /// <summary>
        /// Supplies regional living-wage data and opens the debtor card, regulation links and
        /// region editing. It stays null when the parameterless constructor is used.
        /// </summary>
        private readonly ILivingWageBridge _livingWageBridge;
        
        // Добавляем переменную для хранения данных должника
        private DeptorDS _debtorDS;
        /// <summary>
        /// First row of _debtorDS. Region edits are written to this row, and DeptorBO.Update saves
        /// the dataset that owns it.
        /// </summary>
        private DeptorDS.DeptorRow _debtorRow;
        
        /// <summary>
        /// GetLivingWageModel and EditRegionDeptor reset these per-category sums to zero and then
        /// fill them from the bridge data. BtnOk overwrites them with the page's values so the
        /// caller can read them once the dialog closes.
        /// </summary>
        public double sumForEmploable;
        public double sumForPensioner;
        public double sumForKids;
        /// <summary>
        /// Total sent by the page on OK; only BtnOk sets it.
        /// </summary>
        public double sumLivingWage;

        private readonly JavaScriptSerializer _json = new JavaScriptSerializer();
        private Guid _manProcId = Guid.Empty;

        /// <summary>
        /// Leaves the bridge and debtor row unset, so the script-facing methods that read them need
        /// the three-argument constructor.
        /// </summary>
        public FormCalculationLivingWageMinimum()
        {
            InitializeComponent();
            // Script errors raised by the page are shown rather than suppressed.
            WebBrowser.ScriptErrorsSuppressed = false;
        }

        public FormCalculationLivingWageMinimum(Guid manProcId, DeptorDS debtorDS, ILivingWageBridge livingWageBridge)  {
            InitializeComponent();
            _manProcId = manProcId;
            _debtorDS = debtorDS;
            // Takes row 0 of the Deptor table, so the dataset must hold at least one debtor row.
            _debtorRow = _debtorDS.Deptor[0];
            _livingWageBridge = livingWageBridge;
            WebBrowser.ScriptErrorsSuppressed = false;
        }

        private void InitializeComponent()
        {
            SuspendLayout();
            AutoScaleDimensions = new SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            ClientSize = new Size(610, 400);
            Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Location = new Point(0, 0);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "FormCalculationLivingWageMinimum";
            StartPosition = FormStartPosition.CenterParent;
            Text = "Расчет прожиточного минимума должника";
            Load += FormLivingWageMinimum_Load;
            ResumeLayout(false);
        }

        /// <summary>
        /// Navigates the embedded browser to the calculation page, adds the input context menu and
        /// reports the screen to analytics under the window title.
        /// </summary>
        private void FormLivingWageMinimum_Load(object sender, EventArgs e)  {
            WebBrowser.Navigate(PathHelper.FormLivingWageMain);
            SetContextMenuItemForInputElement();
            SendScreenToGoogleAnalitycs(Text);
        }

        /// <summary>
        /// Builds the JSON model the page shows: region text, work category, dependents caption,
        /// the three sums, regulation titles and URLs, and isfaledGetCalculation. That flag is true
        /// when the bridge returns an empty string, when the JSON deserializes to null, or when all
        /// three sum keys are present and null.
        /// </summary>
        public string GetLivingWageModel()  {
            string region = string.Empty;
            bool isfaledGetCalculation = false;
            int countFull;
            int countHalf;
            int countDependets;
            string region1 = string.Empty;
            
            // Проверяем регион должника
            if(!_debtorRow.use_fact_region_for_living_wage) {      // Должники живет по адресу РФ
                // If the selected region column is null, region1 stays empty.
                if(!_debtorRow.Isregion1Null()) {
                    region1 = _debtorRow.region1;
                }
            }
            else {                                             // Должник живет по фактическому адресу
                if(!_debtorRow.Isregion2Null()) {
                    region1 = _debtorRow.region2;
                }
            }
            // When the stored region name is not in RegionAddressHelper's list, the lookup key
            // comes from DeptorBO.GetDeptorAddress instead. The registration address is read
            // without the dataset, and the actual address with it.
            if(!RegionAddressHelper.RegionInListRegion(region1)) {
                if(!_debtorRow.use_fact_region_for_living_wage) {      // Должники живет по адресу РФ
                    region = DeptorBO.GetDeptorAddress(_debtorRow.deptor_id, null, false);
                }
                else {
                     region = DeptorBO.GetDeptorAddress(_debtorRow.deptor_id, _debtorDS, true);
                }
            }
            else {
                region = region1;
            }

            sumForEmploable = 0;                               // Сумма 1.1 трудоспособный
            sumForPensioner = 0;                               // Сумма 1.1 пенсионер
            sumForKids = 0;                                    // Сумма 1.1 ребенок  
            string legament = string.Empty;
            string reglamentUrl = string.Empty;

            // The answer is read as JSON holding employable_sum, pensioner_sum, infant_sum and a
            // reglament array of objects with title, date and url.
            var livingWageData = _livingWageBridge.GetLivingWageDeptor(region);       // получаем данные прожиточного минимума по региону        
            if(livingWageData == string.Empty) {   
                isfaledGetCalculation = true;
            }                                                  // Если нет данных по региону
            else {                                             // Разбираем полученные данные
                var deserializeData = _json.Deserialize<Dictionary <string, object>>(livingWageData);
                if(deserializeData == null)  {
                    isfaledGetCalculation = true;
                }
                else {
                    // Failure is flagged only when all three keys exist and all are null. A
                    // missing key or any non-null sum leaves the flag false; for example,
                    // employable_sum 15000 with the other two null still counts as success.
                    if(deserializeData.ContainsKey("employable_sum") && deserializeData["employable_sum"] == null && deserializeData.ContainsKey("pensioner_sum") && deserializeData["pensioner_sum"] == null && deserializeData.ContainsKey("infant_sum") && deserializeData["infant_sum"] == null) {
                        isfaledGetCalculation = true;
                    }
                    if(deserializeData.ContainsKey("employable_sum") && deserializeData["employable_sum"] != null) {
                        // If the value arrives as a string, InvariantCulture parses it with a dot
                        // separator whatever the machine's locale. A missing or null sum stays 0.
                        sumForEmploable = Convert.ToDouble(deserializeData["employable_sum"], CultureInfo.InvariantCulture); 
                    }
                    if(deserializeData.ContainsKey("pensioner_sum") && deserializeData["pensioner_sum"] != null) {
                        sumForPensioner = Convert.ToDouble(deserializeData["pensioner_sum"], CultureInfo.InvariantCulture);
                    }
                    if(deserializeData.ContainsKey("infant_sum") && deserializeData["infant_sum"] != null) {
                        sumForKids = Convert.ToDouble(deserializeData["infant_sum"], CultureInfo.InvariantCulture);
                    }
                    if(deserializeData.ContainsKey("reglament") && deserializeData["reglament"] != null) {
                        // JavaScriptSerializer returns JSON arrays as ArrayList and objects as
                        // Dictionary<string, object>, and these casts rely on that.
                        ArrayList reglaments = (ArrayList)deserializeData["reglament"];
                        for (int i=0; i < reglaments.Count; i++) {
                            var reglament = (Dictionary<string, object>)reglaments[i];
                            if(reglament.ContainsKey("title")) {
                                // Titles are appended with no separator, and each non-empty date
                                // adds " от " plus the short date after its title. Entries A with
                                // a date and B without one give "A от <date>B".
                                legament += reglament["title"]?.ToString();
                            }
                            if(reglament.ContainsKey("date") && reglament["date"] != null && reglament["date"].ToString() != string.Empty) {
                                // DateTime.Parse and ToShortDateString both use the current
                                // culture, so the text follows the local date format.
                                legament = legament + " от " + DateTime.Parse(reglament["date"].ToString()).ToShortDateString();
                            }
                            if(reglament.ContainsKey("url")) {
                                // URLs of all entries are concatenated the same way, with no
                                // separator.
                                reglamentUrl += reglament["url"]?.ToString();
                            }
                        }
                    }
                }
            }

            // If both flags are set, the pensioner check runs second and wins. If neither is set,
            // the category stays empty.
            string deptorWorkType = string.Empty;
            if(_debtorRow.is_employable) {
                deptorWorkType = "Трудоспособный";
            }
            if(_debtorRow.is_pensioner) {
                deptorWorkType = "Пенсионер";
            }
            
            // The page gets the stored name from the selected column, not the lookup key built
            // above.
            string regionDeptor = _debtorRow.Isregion1Null() ? string.Empty : _debtorRow.region1;
            if(_debtorRow.use_fact_region_for_living_wage) {
                regionDeptor = _debtorRow.Isregion2Null() ? string.Empty : _debtorRow.region2;
            }

            string infoDependents = "0";
            countDependets = 0;
            countHalf = 0;
            countFull = 0;


            // Dependents are reloaded from the database on every call through the shared
            // connection.
            var _famalyDAO = new DebtorFamilyDAO(DB.g_Connection);
            var famalyList = _famalyDAO.GetDependentsByDebtorId(_debtorRow.deptor_id, null);
            
            // With no dependents, infoDependents stays "0" and all counts stay 0.
            if (famalyList.Count > 0)
            {

                // Подсчет информации: сколько инждевенцев и полных иждивенцев и половинных
                GetCountDependestByDeptorFamaliList(famalyList, out countHalf, out countFull, out countDependets);
                infoDependents = GetInfoDeptorDependents(countHalf, countFull, countDependets);
            }

            // count_employable carries the total, count_pensioner the number of Full-type members
            // and count_infant the number of Half-type members.
            var objReturn = new {
                region = regionDeptor,
                deptor_work_category = deptorWorkType,
                dependents_in_debtor_props = infoDependents,
                sum_for_employable = sumForEmploable,
                sum_for_pensioner = sumForPensioner,
                sum_for_infant = sumForKids,
                count_employable = countDependets,
                count_pensioner = countHalf,
                count_infant = countFull,
                legament,
                reglamentUrl,
                isfaledGetCalculation
            };
            return _json.Serialize(objReturn);
        }

        /// <summary>
        /// Builds the dependents caption. Here countHalf holds Full-type members and countFull
        /// holds Half-type members, as produced by GetCountDependestByDeptorFamaliList. Full-type
        /// only gives the 100% text with the total, Half-type only gives the 50% text, and both
        /// together give a split. For example, 2 Full and 1 Half yields "3 (2 - … 100% …, 1 - … 50%
        /// …)". No members give "0".
        /// </summary>
        private string GetInfoDeptorDependents(int countHalf, int countFull, int countDependets) {
            if((countHalf > 0 && countFull == 0) || (countHalf == 0 && countFull == 0 && countDependets > 0)) {
                return string.Format("{0} (выплата 100% прожиточного минимума)", countDependets);
            }
            if(countHalf == 0 && countFull > 0) {
                return string.Format("{0} (выплата 50% прожиточного минимума)", countFull);
            }
            if(countHalf > 0 && countFull > 0) {
                return string.Format("{0} ({1} - выплата 100% прожиточного минимума, {2} - выплата 50% прожиточного минимума)", countDependets, countHalf, countFull);
            }
            return "0";
        }

        /// <summary>
        /// Tallies family members by LivingWageType: Full increments countHalf, Half increments
        /// countFull, and other types are ignored. countDependets is the sum of the two, and a null
        /// or empty list leaves all three at 0.
        /// </summary>
        private void GetCountDependestByDeptorFamaliList(IEnumerable<DebtorFamilyModel> famalyList, out int countHalf, out int countFull, out int countDependets)
        {
            countHalf = 0;
            countFull = 0;
            countDependets = 0;

            if (famalyList == null || !famalyList.Any())
            {
                return;
            }

            foreach (var model in famalyList)
            {
                if (model.LivingWageType == LivingWageTypes.Full)
                {
                    countHalf++;
                }
                else if (model.LivingWageType == LivingWageTypes.Half)
                {
                    countFull++;
                }
            }

            countDependets = countHalf + countFull;
        }

        /// <summary>
        /// Открывает карточку гражданина в заданной вкладке
        /// </summary> 
        public string OpenDeptorWorkCategory(string debtorType) // Осталась для работы с javascript
        {
            // Opens the debtor card through the bridge with an empty tab name and reads the
            // category from the data it returns. Here the employable flag is checked first, the
            // opposite order to GetLivingWageModel.
            var debtorData = _livingWageBridge.OpenDeptorProps(this, "");
            string oldDebtorType = string.Empty;
            if(debtorData != null) {
                if(debtorData.is_employable) {
                        oldDebtorType = "Трудоспособный";
                }
                else if(debtorData.is_pensioner) {
                        oldDebtorType = "Пенсионер";
                }
            }
            // The analytics event fires only when a category was read and it differs from the one
            // the page passed in. The page receives the category read from the card, or an empty
            // string if none.
            if(!string.IsNullOrEmpty(oldDebtorType) && !string.IsNullOrEmpty(oldDebtorType) && oldDebtorType != debtorType) {
                GoogleAnalytics.Instance().SendAction("Прожиточный минимум", "Изменения с формы расчета суммы", "Изменение статуса гражданина");
            }
            return oldDebtorType;

        }

        /// <summary>
        /// Открывает иждивенцев с вкладки должника
        /// </summary>
        /// <param name="infoDependents">
        /// Подсказка для информации об иждвенцах    
        /// </param>
        public string OpenDependetsDeptorProps(string infoDependents) // Осталась для работы с javascript
        {
            // Opens the debtor card on the DebtorPhysicalProps tab. When it returns data, the
            // dependents for that debtor are recounted from the database.
            var debtorData = _livingWageBridge.OpenDeptorProps(this, "DebtorPhysicalProps");
            string objReturn = string.Empty;
            if(debtorData != null) {
                var _famalyDAO = new DebtorFamilyDAO(DB.g_Connection);
                var famalyList = _famalyDAO.GetDependentsByDebtorId(debtorData.deptor_id, null);
                int countFull = 0;
                int countHalf = 0;
                int countDependets = 0;
                // Подсчет информации: сколько инждевенцев и полных иждивенцев и половинных
                GetCountDependestByDeptorFamaliList(famalyList, out countHalf, out countFull, out countDependets);
                var infoDependets = GetInfoDeptorDependents(countHalf, countFull, countDependets);
                // The key "countFull" receives the Full-type count (held in countHalf), and the
                // key "countHalf" receives the Half-type count.
                objReturn = JsonConvert.SerializeObject(new Dictionary<string, object> { 
                    { "countDependets", countDependets },
                    { "countFull", countHalf },
                    { "countHalf", countFull },
                    { "infoDependets", infoDependets }
                });
            }
            if(!string.IsNullOrEmpty(objReturn)) {      
                // The JSON is parsed back to compare the new caption with the one the page sent,
                // and a change sends an analytics event. A null card result skips this and returns
                // an empty string.
                var json = JsonConvert.DeserializeObject<Dictionary <string, string>>(objReturn); 
                if(!string.IsNullOrEmpty(json["infoDependets"]) && json["infoDependets"] != infoDependents) {         
                    GoogleAnalytics.Instance().SendAction("Прожиточный минимум", "Изменения с формы расчета суммы", "Изменение количества иждивенцев");
                }
            }
            return objReturn;
        }

        /// <summary>
        /// Переход по ссылке на документ регламентирующий прожиточный минимум
        /// </summary>
        /// <param name="url"></param>
        public void OpenReglamentURL(string url) // Осталась для работы с javascript
        {
            // Passes the URL straight to the bridge.
            _livingWageBridge.OpenReglamentURL(url);
        }
        
        /// <summary>
        /// Редактирование региона
        /// </summary>
        public string EditRegionDeptor() // Осталась для работы с javascript
        {
            // Открываем модальное окно для редактирования региона должника
                var frm = new FormEditRegionDebtor(_debtorRow);
                // ShowDialog blocks until the region dialog closes. That dialog returns its choice
                // only through regionModel, and only on OK.
                frm.ShowDialog();

                var strReturn = string.Empty;
                // The sums are cleared before the dialog result is checked, so a cancelled edit
                // returns zeros and an empty region_model.
                sumForEmploable = 0;
                sumForPensioner = 0;
                sumForKids = 0;
                string legament = string.Empty;
                string reglamentUrl = string.Empty;

                if(frm.DialogResult == DialogResult.OK) {
                    var jsonReturn = JsonConvert.DeserializeObject<Dictionary <string, object>>(frm.regionModel);
                    // regionModel is the JSON posted by the edit page. The value
                    // "по_месту_регистрации" updates the registration region and any other value
                    // updates the actual one; region_id must convert to Int32.
                    if((string)jsonReturn["region_for_registration"] == "по_месту_регистрации") {
                        _debtorRow.region1 = (string)jsonReturn["region"];
                        strReturn = _debtorRow.region1;
                        _debtorRow.id_region = Convert.ToInt32(jsonReturn["region_id"]);
                        _debtorRow.use_fact_region_for_living_wage = false;
                    }
                    else {
                        _debtorRow.region2 = (string)jsonReturn["region"];
                        strReturn = _debtorRow.region2;
                        _debtorRow.id_region_fact = Convert.ToInt32(jsonReturn["region_id"]);
                        _debtorRow.use_fact_region_for_living_wage = true;
                    }
                    
                    // The dataset is saved before the refetch, so the new region is stored even if
                    // the bridge then returns no data.
                    DeptorBO.Update(_debtorDS, _livingWageBridge.IsUseNewUpdateMethod);
                 
                    string region = string.Empty;
                    if(!_debtorRow.use_fact_region_for_living_wage) {      // Должники живет по адресу РФ
                        region = DeptorBO.GetDeptorAddress(_debtorRow.deptor_id, null, false);
                    }
                    else {
                        region = DeptorBO.GetDeptorAddress(_debtorRow.deptor_id, _debtorDS, true);
                    }

                    // Here the bridge is queried with the region name just chosen, not with a key
                    // from the address lookup as in GetLivingWageModel.
                    var livingWageData = _livingWageBridge.GetLivingWageDeptor(strReturn);       // получаем данные прожиточного минимума по региону        
                
                    // Both an empty and a null answer leave the sums at 0, and this reply has no
                    // failure flag.
                    if(livingWageData != "" && livingWageData != null) {
                        var deserializeData = _json.Deserialize<Dictionary <string, object>>(livingWageData);
                        if(deserializeData.ContainsKey("employable_sum") && deserializeData["employable_sum"] != null) {
                            sumForEmploable = Convert.ToDouble(deserializeData["employable_sum"], CultureInfo.InvariantCulture); 
                        }
                        if(deserializeData.ContainsKey("pensioner_sum") && deserializeData["pensioner_sum"] != null) {
                            sumForPensioner = Convert.ToDouble(deserializeData["pensioner_sum"], CultureInfo.InvariantCulture);
                        }
                        if(deserializeData.ContainsKey("infant_sum") && deserializeData["infant_sum"] != null) {
                            sumForKids = Convert.ToDouble(deserializeData["infant_sum"], CultureInfo.InvariantCulture);
                        }

                        // Regulation titles, dates and URLs are joined as in GetLivingWageModel.
                        if(deserializeData.ContainsKey("reglament") && deserializeData["reglament"] != null) {
                            ArrayList reglaments = (ArrayList)deserializeData["reglament"];
                            for (int i=0; i < reglaments.Count; i++) {
                                var reglament = (Dictionary<string, object>)reglaments[i];
                                if(reglament.ContainsKey("title")) {
                                    legament += reglament["title"]?.ToString();
                                }
                                if(reglament.ContainsKey("date") && reglament["date"] != null && reglament["date"].ToString() != string.Empty) {
                                    legament = legament + " от " + DateTime.Parse(reglament["date"].ToString()).ToShortDateString();
                                }
                                if(reglament.ContainsKey("url")) {
                                    reglamentUrl += reglament["url"]?.ToString();
                                }
                            }
                        }
                    }
                }

                var objReturn = new {
                    region_model = strReturn,
                    sum_for_employable = sumForEmploable,
                    sum_for_pensioner = sumForPensioner,
                    sum_for_infant = sumForKids,
                    legament,
                    reglamentUrl
                }; 
                
                return _json.Serialize(objReturn);     
        }

        /// <summary>
        /// Редактирование области проживания должника
        /// </summary>
        /// <param name="region"></param>
        public void EditLivingWage(string region) // Осталась для работы с javascript
        {
            // Hands the region to the bridge for editing; nothing is returned to the page.
            _livingWageBridge.OpenEditRegionInDataMart(region);
        }

        /// <summary>
        /// Кнопка ОК
        /// </summary>
        /// <param name="sumItogo">cумма иждивенцев</param>
        /// <param name="emploableSum">Трудоспособный</param>
        /// <param name="pensionerSum">Пенсионер</param>
        /// <param name="kidsSum">Дети</param>
        public void BtnOk(string sumItogo, string emploableSum, string pensionerSum, string kidsSum) // Осталась для работы с javascript
        {
            sumForEmploable = Convert.ToDouble(emploableSum);
            sumForPensioner = Convert.ToDouble(pensionerSum);
            sumForKids = Convert.ToDouble(kidsSum);
            sumLivingWage = Convert.ToDouble(sumItogo);
            // DialogResult is set before Close so the ShowDialog caller sees OK and can read the
            // four public sums.
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Закрывает форму
        /// </summary>
        /// <param name="sumItogo"></param>
        public void CloseForm(string sumItogo) // Осталась для работы с javascript
        {
            // Closes without setting DialogResult, so a modal caller gets Cancel and the sums keep
            // their last values. The argument is ignored.
            Close();
        }

        private static readonly log4net.ILog _logger = log4net.LogManager.GetLogger(typeof(FormCalculationLivingWageMinimum));
    }
}
