/*
 * Backs a browser-hosted dialog about a debtor's family and debts, whose page script calls the
 * form's public methods. Those methods read the debtor row, ask the controller for amounts, count
 * dependants through the family repository and return JSON. GetJobId builds the initial data.
 * EditDebtorSettings opens a second dialog, saves the debtor and rebuilds the amounts. FindJob and
 * LookupJob refresh single values, and ScheduleJob stores the final amounts and closes the form
 * with OK.
 */
using System;
using System.Windows.Forms;
using System.Web.Script.Serialization;
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using Api;
using App.Audit;
using App.Core;
using App.Data4;
using App.DocumentScanning;
using App.Resources;
using App.Views;
using Bankruptcy.Core;
using DataAccess;
using DataSync;
using log4net;
using Reporting;
using Reporting2;
using OBVEVO.Domain.DebtorFamily;

namespace App.DebtDialogs
{
    /// <summary>
    /// Класс - выполняет функции в форме основного интерфейса(модуль съема)
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class FamilyDataForm : BrowserFormBase, IJobRunner
    {

        #region Локальные поля

        //объект сериализации для передачи в JavaScript
        private JavaScriptSerializer serializer = new JavaScriptSerializer();
        private Guid uiId = Guid.Empty;
        private readonly IFormService controller;

        private static readonly ILog log = LogManager.GetLogger(typeof(FamilyDataForm));

        private DebtorTable debtorTable;
        /// <summary>
        /// The first row of debtorTable; the methods edit this row, and EditDebtorSettings saves
        /// the whole table.
        /// </summary>
        private DebtorTable.DebtorRow debtor;
        #endregion

        #region Свойства
        //основная часть 
        public double FirstAmount = 0;                   //долг перед Заявителем  фонд взыскания
        public double SecondAmount = 0;                    //текущий долг перед Заявителем по УИ     
        public double ThirdAmount = 0;               //невзысканная задолженность

        //Новый финансовый остаток по УИ после операций(расчетный).
        public double TotalAmount = 0;
        #endregion

        //конструктор для дизайнера
        public FamilyDataForm()
        {
            InitializeForm();
            // Only the other constructor sets debtor and controller, which the script methods use.
            aait.ScriptErrorsSuppressed = false;            
        }

        //конструктор класса интерфейса модуля съема денежных средств
        public FamilyDataForm(Guid uiId, DebtorTable currentDebtor, IFormService controller)
        {
            serializer = new JavaScriptSerializer();
            this.uiId = Guid.Empty;

            InitializeForm();

            this.uiId = uiId;
            debtorTable = currentDebtor;
            // currentDebtor must hold at least one row; only the first one is used.
            debtor = debtorTable.A[0];
            this.controller = controller;

            aait.ScriptErrorsSuppressed = false;
        }

        #region Локальные функции

        //функция инициализации формы
        private void InitializeForm()
        {
            SuspendLayout();
            // 
            // FamilyDataForm
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            ClientSize = new System.Drawing.Size(610, 400);
            Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            Location = new System.Drawing.Point(0, 0);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = StringTable.Exd();
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            Text = StringTable.ExE();
            Load += new System.EventHandler(OnFormLoad);
            ResumeLayout(false);
        }

        //функция вызывается при первом отображении формы (процедура нотификации)
        private void OnFormLoad(object sender, EventArgs e)
        {
            aait.Navigate(AppPaths.p());

            base.HookContextMenu();

            LogInfo(Text, new object[] { });
        }       
        #endregion

        #region Open API

        //Метод передачи данных в форму
        public string GetJobId()
        {
            //Формируем Json для передачи данных из контрола в форму.
            //Вызывается при первом отображении формы
            string familyType = string.Empty;

            // The amounts are reset on every call so that values from an earlier call do not leak
            // into this response.
            FirstAmount = 0;
            SecondAmount = 0;
            ThirdAmount = 0;

            string paymentInfo = string.Empty;
            string personNames = string.Empty;
            if(!debtor.aG)
            {
                if(!debtor.Bd())
                    familyType = debtor.I;
            }
            else
            {
                if(!debtor.Bh())
                    familyType = debtor.K;
            }

            // A name unknown to EntryLookup is replaced by the text FormatDebtorAddress builds for
            // the debtor; the table is passed only when aG is true.
            if(!EntryLookup.ContainsName(familyType))
            {
                if(!debtor.aG)
                    familyType = DebtorRepository.FormatDebtorAddress(debtor.A, null, false);
                else
                    familyType = DebtorRepository.FormatDebtorAddress(debtor.A, debtorTable, true);
            }

            string response = controller.Translate(familyType);
            bool noData = false;
            
            // noData is set by an empty response, a null deserialization, or all three amount keys
            // present with null values; keys that are absent do not count toward it, and any
            // missing or null amount stays 0.
            if(response == string.Empty)
            {
                noData = true;
            }
            else
            {
                Dictionary<string, object> values = serializer.Deserialize<Dictionary<string, object>>(response);

                if(values == null)
                {
                    noData = true;
                }
                else
                {
                    if(values.ContainsKey(StringTable.Exe()) && values[StringTable.Exe()] == null
                        && values.ContainsKey(StringTable.ExF()) && values[StringTable.ExF()] == null
                        && values.ContainsKey(StringTable.Exf()) && values[StringTable.Exf()] == null)
                    {
                        noData = true;
                    }
                    if(values.ContainsKey(StringTable.Exe()) && values[StringTable.Exe()] != null)
                        FirstAmount = Convert.ToDouble(values[StringTable.Exe()].ToString().Replace(StringTable.BJ(), StringTable.Pf()));
                    if(values.ContainsKey(StringTable.ExF()) && values[StringTable.ExF()] != null)
                        SecondAmount = Convert.ToDouble(values[StringTable.ExF()].ToString().Replace(StringTable.BJ(), StringTable.Pf()));
                    if(values.ContainsKey(StringTable.Exf()) && values[StringTable.Exf()] != null)
                        ThirdAmount = Convert.ToDouble(values[StringTable.Exf()].ToString().Replace(StringTable.BJ(), StringTable.Pf()));
                    if(values.ContainsKey(StringTable.ExG()) && values[StringTable.ExG()] != null)
                    {
                        // Each list entry must be a JSON object. It adds its cs() value to
                        // paymentInfo and, when non-empty, its bly() date as a short date after
                        // Vi(). Its Wd() value goes to personNames, and all values run together in
                        // list order.
                        ArrayList items = (ArrayList)values[StringTable.ExG()];
                        for(int i = 0; i < items.Count; i++)
                        {
                            Dictionary<string, object> item = (Dictionary<string, object>)items[i];
                            if(item.ContainsKey(StringTable.cs()))
                                paymentInfo += item[StringTable.cs()];

                            if(item.ContainsKey(StringTable.bly()) && item[StringTable.bly()] != null && item[StringTable.bly()] + string.Empty != string.Empty)
                                paymentInfo += StringTable.Vi() + DateTime.Parse(item[StringTable.bly()].ToString()).ToShortDateString();
                            if(item.ContainsKey(StringTable.Wd()))
                                personNames += item[StringTable.Wd()];
                        }
                    }
                }
            }

            string addressType = string.Empty;
            // When both aF and af are true the later assignment wins, so addressType becomes
            // ExH().
            if(debtor.aF)
                addressType = StringTable.Exg();
            if(debtor.af)
                addressType = StringTable.ExH();

            string familyTypeName = debtor.I;
            if(debtor.aG)
                familyTypeName = debtor.K;
            // LocalText511() remains the summary when the debtor has no active family members.
            string familySummary = StringTable.LocalText511();
            int totalCount = 0;
            int normalCount = 0;
            int halfCount = 0;
            DebtorFamilyRepository familyRepository = new DebtorFamilyRepository(DbConnectionManager.Connection);
            IList<DebtorFamilyModel> family = familyRepository.GetActiveByDebtor(debtor.A, null);
            // The counts feed both the summary text and the three separate numbers sent to the
            // page.
            if(family.Count > 0)
            {
                CountDependents(family, ref normalCount, ref halfCount, ref totalCount);
                familySummary = FormatFamilySummary(normalCount, halfCount, totalCount);
            }

            //Создаем объект - набор передаваемых данных для формирования на стороне Javascript
            object result = new H<string, string, string, double, double, double, int, int, int, string, string, bool>(familyTypeName, addressType, familySummary, FirstAmount, SecondAmount, ThirdAmount, totalCount, normalCount, halfCount, paymentInfo, personNames, noData);

            //Формируем Json строку из сформированного объекта.
            return serializer.Serialize(result);
        }


        /// <summary>
        /// Chooses a text from the counts. For example, 2 normal and 0 half gives Exh() with 2, and
        /// 0 and 3 gives ExI() with 3. Counts of 2 and 1 give Exi() with 3, 2, 1, and 0, 0, 0 gives
        /// LocalText511(). A positive total with both counts zero also uses Exh().
        /// </summary>
        private string FormatFamilySummary(int normalCount, int halfCount, int totalCount)
        {
            //значения (+ 1/2) не ноль
            if(normalCount > 0 && halfCount == 0 || normalCount == 0 && halfCount == 0 && totalCount > 0)
                return string.Format(StringTable.Exh(), totalCount);

            //значения (+ 1/2) равны 0
            if(normalCount == 0 && halfCount > 0)
                return string.Format(StringTable.ExI(), halfCount);

            //все не равно 0
            if(normalCount > 0 && halfCount > 0)
                return string.Format(StringTable.Exi(), totalCount, normalCount, halfCount);

            return StringTable.LocalText511();
        }

        /// <summary>
        /// Members whose LivingWageType is neither Normal nor Half are not counted, and totalCount
        /// is the sum of the two counts, not the list size: Normal, Half, Half and one other type
        /// give 1, 2 and 3.
        /// </summary>
        private void CountDependents(IEnumerable<DebtorFamilyModel> family, ref int normalCount, ref int halfCount, ref int totalCount)
        {
            normalCount = 0;
            halfCount = 0;
            totalCount = 0;

            if(family == null || !family.Any())
                return;

            foreach(DebtorFamilyModel item in family)
            {
                if(item.LivingWageType == LivingWageTypes.Normal)
                    normalCount++;

                else if(item.LivingWageType == LivingWageTypes.Half)
                    halfCount++;
            }

            totalCount = normalCount + halfCount;
        }

        /// <summary>
        /// Возвращает адрес должника 
        /// из фронтенда
        /// </summary>
        public string FindJob(string current)
        {
            var selected = controller.ShowForm(this, StringTable.ao());
            string addressType = string.Empty;

            // On a null result addressType stays empty, so no tracking event is sent and an empty
            // string is returned.
            if(selected != null)
            {
                if(selected.aF)
                    addressType = StringTable.Exg();
                else if(selected.af)
                    addressType = StringTable.ExH();
            }
            // A tracking event is sent only when a non-empty new type differs from the current
            // value the page passed in.
            if(!string.IsNullOrEmpty(addressType) && !string.IsNullOrEmpty(addressType) && addressType != current)
            {
                ReportUploader.GetInstance().Track(StringTable.ExJ(), StringTable.Exj(), StringTable.ExK());
            }

            return addressType;
        }

        /// <summary>
        /// Возвращает семейное положение должника
        /// </summary>
        public string LookupJob(string current)
        {
            var selected = controller.ShowForm(this, StringTable.Exk());
            string json = string.Empty;

            if(selected != null)
            {
                // The counts are for the debtor returned by ShowForm, not necessarily the form's
                // own debtor.
                DebtorFamilyRepository familyRepository = new DebtorFamilyRepository(DbConnectionManager.Connection);
                IList<DebtorFamilyModel> family = familyRepository.GetActiveByDebtor(selected.A, null);

                int totalCount = 0;
                int normalCount = 0;
                int halfCount = 0;
                CountDependents(family, ref normalCount, ref halfCount, ref totalCount);

                string summary = FormatFamilySummary(normalCount, halfCount, totalCount);
                json = Newtonsoft.Json.JsonConvert.SerializeObject(new Dictionary<string, object>
                {
                    { StringTable.ExL(), totalCount },
                    { StringTable.Exl(), normalCount},
                    { StringTable.ExM(), halfCount},
                    { StringTable.Exm(), summary}
                });
            }
            if(!string.IsNullOrEmpty(json))
            {
                // Reading the JSON back as strings turns the counts into text; only the Exm()
                // summary is compared with current.
                var values = Newtonsoft.Json.JsonConvert.DeserializeObject<Dictionary<string, string>>(json);
                if(!string.IsNullOrEmpty(values[StringTable.Exm()]) && values[StringTable.Exm()] != current)
                {
                    ReportUploader.GetInstance().Track(StringTable.ExJ(), StringTable.Exj(), StringTable.ExN());
                }
            }

            return json;
        }

        /// <summary>
        /// Передает значение контроллеру для удаления
        /// </summary>
        public void CancelJob(string value)
        {
            controller.Remove(value);
        }

        /// <summary>
        /// Вызывает интерфейс ввода операций, обрабатывает возвращаемые значения
        /// </summary>
        public string EditDebtorSettings()
        {
            // ShowDialog blocks until the dialog closes; only an OK result changes the debtor, and
            // any other result returns all amounts as 0 with an empty type.
            BrowserDialog dialog = new BrowserDialog(debtor);
            dialog.ShowDialog();

            //Возвращаем данные обратно в javascript форму
            string familyType = string.Empty;

            FirstAmount = 0;
            SecondAmount = 0;
            ThirdAmount = 0;

            string paymentInfo = string.Empty;
            string personNames = string.Empty;
            if(dialog.DialogResult == DialogResult.OK)
            {
                Dictionary<string, object> values = Newtonsoft.Json.JsonConvert.DeserializeObject<Dictionary<string, object>>(dialog.Result);
                if((string)values[StringTable.Exn()] == StringTable.ExO())
                {
                    debtor.I = (string)values[StringTable.bEP()];
                    familyType = debtor.I;
                    debtor.ag = Convert.ToInt32(values[StringTable.Cfl()]);
                    debtor.aG = false;
                }
                else
                {
                    debtor.K = (string)values[StringTable.bEP()];
                    familyType = debtor.K;
                    debtor.aH = Convert.ToInt32(values[StringTable.Cfl()]);
                    debtor.aG = true;
                }
                // The table is saved right after the edit and before the controller is asked for
                // amounts; IsEnabled() is passed through to SaveDebtor.
                DebtorRepository.SaveDebtor(debtorTable, controller.IsEnabled());
                if(!debtor.aG)
                    DebtorRepository.FormatDebtorAddress(debtor.A, null, false);
                else
                    DebtorRepository.FormatDebtorAddress(debtor.A, debtorTable, true);

                string response = controller.Translate(familyType);
                // The response is skipped when it is null or equals ao(); the object returned here
                // carries no noData flag.
                if(response != StringTable.ao() && response != null)
                {
                    Dictionary<string, object> amounts = serializer.Deserialize<Dictionary<string, object>>(response);
                    // As in GetJobId, the keys are checked here, so a missing or null amount
                    // stays 0.
                    if(amounts.ContainsKey(StringTable.Exe()) && amounts[StringTable.Exe()] != null)
                        FirstAmount = Convert.ToDouble(amounts[StringTable.Exe()].ToString().Replace(StringTable.BJ(), StringTable.Pf()));
                    if(amounts.ContainsKey(StringTable.ExF()) && amounts[StringTable.ExF()] != null)
                        SecondAmount = Convert.ToDouble(amounts[StringTable.ExF()].ToString().Replace(StringTable.BJ(), StringTable.Pf()));
                    if(amounts.ContainsKey(StringTable.Exf()) && amounts[StringTable.Exf()] != null)
                        ThirdAmount = Convert.ToDouble(amounts[StringTable.Exf()].ToString().Replace(StringTable.BJ(), StringTable.Pf()));
                    if(amounts.ContainsKey(StringTable.ExG()) && amounts[StringTable.ExG()] != null)
                    {
                        ArrayList items = (ArrayList)amounts[StringTable.ExG()];
                        for(int i = 0; i < items.Count; i++)
                        {
                            Dictionary<string, object> item = (Dictionary<string, object>)items[i];
                            if(item.ContainsKey(StringTable.cs()))
                                paymentInfo += item[StringTable.cs()];

                            // As in GetJobId, an empty or null date is skipped here, because
                            // DateTime.Parse would throw on it.
                            if(item.ContainsKey(StringTable.bly()) && item[StringTable.bly()] != null && item[StringTable.bly()] + string.Empty != string.Empty)
                                paymentInfo += StringTable.Vi() + DateTime.Parse(item[StringTable.bly()].ToString()).ToShortDateString();
                            if(item.ContainsKey(StringTable.Wd()))
                                personNames += item[StringTable.Wd()];
                        }
                    }
                }
            }
            //Создаем объект - набор передаваемых данных для формирования на стороне Javascript
            var result = new h<string, double, double, double, string, string>(familyType, FirstAmount, SecondAmount, ThirdAmount, paymentInfo, personNames);

            //Формируем Json строку из сформированного объекта.
            return serializer.Serialize(result);
        }

        //Передает значение контроллеру для сохранения
        public void ShowPage(string value)
        {
            controller.Save(value);
        }

        public void ScheduleJob(string total, string first, string second, string third)
        {
            //Записываем операцию в локальные переменные для из формирования на обратном проходе
            FirstAmount = Convert.ToDouble(first);
            SecondAmount = Convert.ToDouble(second);
            ThirdAmount = Convert.ToDouble(third);
            TotalAmount = Convert.ToDouble(total);

            //Возвращаем положительный результат операции
            DialogResult = DialogResult.OK;
            // Setting DialogResult already closes a form shown with ShowDialog; Close also ends a
            // form shown without it.
            Close();
        }

        public void ShowMessage(string value)
        {
            // Closes without setting DialogResult, so a modal caller sees Cancel and the amount
            // fields keep their last values.
            Close();
        }

        #endregion Public


    }
}
