/*
 * Hosts a web page inside a browser-based form that registers a new receivable debt or edits an
 * existing one within a managed procedure, and exposes COM-visible methods that the page calls.
 * The constructors load the procedure and its debtor, plus either an existing debt row with a
 * snapshot copy or a fresh empty row. The page reads the current debt through GetDebitorModel,
 * picks or prepares a counterparty contact through SetContactId, and submits its JSON through
 * AddDebtorDebts. AddDebtorDebts writes the row, logs the action and may queue a background
 * request to an external analytics service. SetContactId has to run before AddDebtorDebts for a
 * newly prepared contact to be saved, because both methods share _contact_row and
 * _need_add_contact.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Web.Script.Serialization;

using OBVEVO.WebForms;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces.BrowsersExternal.BankruptyDebt;

using OBVEVO.Data.BO;
using System.Text;

using GARTARO.Common.CS;
using static GARTARO.Common.CS.AppCommands;
using GARTARO.UserPermission;
using OBVEVO.Domain.Logs;
using GARTARO.Data.CS.DebitorDebt.Model;
using GARTARO.Data.CS.SearchResult;
using GARTARO.Data.CS.ActionLog.Controllers;
using OBVEVO.Data;
using OBVEVO.Analytics.Serialization;


using Interop.Mimelio.DebtorAnalytics;
using Interop.Mimelio.DebtorAnalytics.Model;
using System.ComponentModel;

namespace GARTARO.Data.CS.DebitorDebt.Forms
{
  /// <summary>
  /// Форма граффизации дебиторской задолженности для АУ
  /// </summary>
  [System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public partial class FormDebtorDebtRegister : OBVEVO.WebForms.WebBrowserFormBase, IExternalBankruptyDebtRegister, IUserPermissionChecker
    {
      /// <summary>
      /// Shared by every instance; it records failures from saving, from building the summary text,
      /// from building and sending analytics data, and from permission checks.
      /// </summary>
      private static readonly log4net.ILog _logger = log4net.LogManager.GetLogger(typeof(FormDebtorDebtRegister));

      private readonly Guid _manProcId;
      private readonly Guid procedureid;
      private readonly Guid _userId;
      /// <summary>
      /// Set to Guid.Empty by the second constructor and only gets a value once AddDebtorDebts
      /// creates the row. GetDebitorModel relies on that to tell an unsaved debt apart.
      /// </summary>
      private Guid _debitorDebtId;
      /// <summary>
      /// The bankrupt debtor of the procedure, not the counterparty who owes the debt. It feeds the
      /// region code and the debtor block of the analytics request.
      /// </summary>
      private DeptorDS.DeptorRow _debtorRow;
      private ContactDS _contactDS;
      /// <summary>
      /// Contact row that will become the debt's debitor_contact_id on save. SetContactId can
      /// replace it with an existing contact or with a new unsaved row.
      /// </summary>
      private ContactDS.ContactRow _contact_row;
      private ManagerProcedureDS.ManagerProcedureRow _managerProcedure;

      public readonly DeptorsDebtDS debitorDebtDs;
      public readonly DeptorsDebtDS.DeptorsDebtRow debitorDebtRow;
      /// <summary>
      /// Detached copy of the debt row as it was loaded. AddDebtorDebts passes it as the "before"
      /// state when it logs an edit.
      /// </summary>
      private DeptorsDebtDS.DeptorsDebtRow _debitor_old_row;
      private readonly IDebtorDebtBridge _debtorBridge;
      private readonly ISaleObjectKMBridge _saleObjectKMBridge;
      /// <summary>
      /// Set by SetContactId only when no matching contact exists. AddDebtorDebts clears it after
      /// creating the contact, so a repeated save does not insert the same contact twice.
      /// </summary>
      private bool _need_add_contact;
      private ContactFull _contact;
      private readonly JavaScriptSerializer jss = new JavaScriptSerializer();
      private readonly string _licToken;
      private readonly bool _licSupport;

      /// <summary>
      /// Stays true for the second constructor. The first constructor sets it to false, and that
      /// switches AddDebtorDebts from create to update.
      /// </summary>
      private bool _isNewDebitor = true;

      /// <summary>
      /// Filled only after an edit is saved, so code that reads this field after the form closes
      /// sees empty strings for a newly created debt.
      /// </summary>
      public  string DebitorInfo = "";
      public string Summ = "";

      private BackgroundWorker _bkSearchInMimelio;    
      

      #region Конструктор формы
      /// <summary>
      /// Конструктор класса формы графизации дебиторской задолженности
      /// </summary>
      /// <param name="manProcId">Идентификатор графизации</param>
      /// <param name="debitorDebtId">Идентификатор дебиторской задолженности</param>
      /// <param name="userId">Идентификатор пользователя</param>
      /// <param name="debtorDebtBridge"> Мост между внешним сайтом и приложением Аналитик АУ для работы с графизацией дебиторской задолженности</param>
      public FormDebtorDebtRegister(Guid manProcId, Guid debitorDebtId, Guid userId, IDebtorDebtBridge debtorDebtBridge, ISaleObjectKMBridge saleObjectKMBridge)
            {
                // Runs before InitScreenSize because the size to correct comes from the designer
                // settings.
                this.InitializeComponent();
                this.InitScreenSize();
                _licSupport = debtorDebtBridge.HasSupportLicense;
                _licToken = debtorDebtBridge.LicenseToken;
                 Text = "Свойства дебиторской задолженности";
                _debitorDebtId = debitorDebtId;
                // Loads the stored debt and takes its first row. The code assumes the id exists;
                // an empty table would make the indexer throw.
                debitorDebtDs = DeptorDebtsBO.GetByID(_debitorDebtId);               
                debitorDebtRow = debitorDebtDs.DeptorsDebt[0];

                //создаем копию стоковой строки
                _debitor_old_row = debitorDebtDs.DeptorsDebt.NewDeptorsDebtRow();
                // Copying ItemArray into a detached new row keeps the original values intact while
                // debitorDebtRow is edited in place by later saves.
                _debitor_old_row.ItemArray = debitorDebtRow.ItemArray.Clone() as object[]; 
                
                _isNewDebitor = false;

                // Looks up an existing contact by the debtor's stored name. The first match is
                // reused; otherwise an empty contact row is prepared but not yet added to the
                // table.
                _contactDS = ContactBO.ExistsByName(debitorDebtRow.DebitorName);

                if(_contactDS.Contact.Count > 0)
                {
                    _contact_row = _contactDS.Contact[0];
                }
                else
                {
                    _contact_row = ContactBO.NewContactRow(_contactDS);
                }            

                _manProcId = manProcId;
                // Takes the first manager-procedure row, then the debtor row that it references.
                // Both lookups assume at least one row comes back.
                _managerProcedure = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure[0];
                _debtorRow = DeptorBO.GetById(_managerProcedure.deptor_id).Deptor[0];
                procedureid = _managerProcedure.procedure_id;
                _userId = userId;
                _debtorBridge = debtorDebtBridge;
                _saleObjectKMBridge = saleObjectKMBridge;

            }

        /// <summary>
        /// Конструктор класса формы графизации дебиторской задолженности
        /// </summary>
        /// <param name="manProcId">Идентификатор графизации</param>
        /// <param name="userId">Идентификатор пользователя</param>
        /// <param name="debtorDebtBridge">Мост между внешним сайтом и приложением Аналитик АУ для работы с графизацией дебиторской задолженности</param>
        public FormDebtorDebtRegister(Guid manProcId, Guid userId, string token, bool supportIsActive, IDebtorDebtBridge debtorDebtBridge, ISaleObjectKMBridge saleObjectKMBridge)
        {
            this.InitializeComponent();
            this.InitScreenSize();

            _licSupport = supportIsActive;
            _licToken = token;

            // A new dataset with a single new row already added. This is the row AddDebtorDebts
            // fills and passes to DeptorDebtsBO.Create.
            debitorDebtDs = new DeptorsDebtDS();
            debitorDebtRow = DeptorDebtsBO.NewDeptorsDebtRow(debitorDebtDs);
            debitorDebtDs.DeptorsDebt.AddDeptorsDebtRow(debitorDebtRow);

            _contactDS = new ContactDS();
            _contact_row = ContactBO.NewContactRow(_contactDS);

            _manProcId = manProcId;


            _userId = userId;
            _debtorBridge = debtorDebtBridge;
            _saleObjectKMBridge = saleObjectKMBridge;

            _managerProcedure = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure[0];
            procedureid = _managerProcedure.procedure_id;
            _debtorRow = DeptorBO.GetById(_managerProcedure.deptor_id).Deptor[0];


        }


      /// <summary>
      ///  Устанавливаем правильный размер окна, если макет имеет высоту больше 96
      /// </summary>
      private void InitScreenSize()
      {
        // Shrinks the designer size back to 96-DPI units on high-DPI screens. For example, a
        // height of 433 at 144 DPI gives 433 / 144 * 96 ≈ 288.7, stored as 289. At 96 DPI or
        // lower, nothing changes.
        using (System.Drawing.Graphics graphics = this.CreateGraphics())
        {
          int currentDpi = Convert.ToInt32(graphics.DpiX);
         
          if (currentDpi > 96)
          {
            double height = (Convert.ToDouble(this.Height) / currentDpi) * 96;
            double width = (Convert.ToDouble(this.Width) / currentDpi) * 96;

            this.Height = Convert.ToInt32(height);
            this.Width = Convert.ToInt32(width);
          } 
          
        }
       
        // Assigns the current width and height back as one Size value, whether or not they were
        // rescaled above.
        this.Size = new System.Drawing.Size(this.Width, this.Height); 
      }


        /// <summary>
        /// Reference DPI for the scale factor computed in AdjustDpi.
        /// </summary>
        float _dpiXdefault = 96;
        float _dpiXreal;

        /// <summary>
        /// Called from the Load handler. At 120 DPI, coefX is 120 / 96 = 1.25, so automatic scaling
        /// is turned off and every control is scaled by 1.25 in both directions. At exactly 96 DPI,
        /// it returns without changes.
        /// </summary>
        private void AdjustDpi()
        {
            // Установка масштаба элементов управления
            float coefX = 1;          

            using (System.Drawing.Graphics graphics = this.CreateGraphics())
            {
                _dpiXreal = graphics.DpiX;
                coefX = graphics.DpiX / _dpiXdefault;
            }

            if (coefX == 1)
            {
                return;
            }

            this.AutoScaleMode = AutoScaleMode.None;
            this.Scale(new System.Drawing.SizeF(coefX, coefX));
        }


        #endregion

        #region Реализация IExternalBankruptyDebtRegister
        /// <summary>
        /// Отобразить дебиторскую задолженность на интернет-странице
        /// </summary>
        public string GetDebitorModel()
        {
            // Returns null rather than JSON for a debt that has not been saved yet, so the page
            // receives nothing to prefill.
            string jsonmodel = string.Empty;

            // Новая дебиторская задолженность, без сохранения на форме
            if (this._debitorDebtId.Equals(Guid.Empty))
                return null;

            // Nullable columns are replaced by empty strings or fallback values so the serializer
            // always emits every key. Dates are written as short date strings in the current
            // culture. continueCreateDebitor always starts as false.
            var debitorModel = new
                {
                    id = debitorDebtRow.ID,
                    debitor = new
                        {
                            name = debitorDebtRow.DebitorName,
                            address = debitorDebtRow.DebitorAddress,
                            inn = debitorDebtRow.inn,
                            ogrn = debitorDebtRow.debitor_ogrn
                        },
                    debt = new
                        {
                            sum = debitorDebtRow.Summ,
                            date = !debitorDebtRow.IsDebtDateNull() ? debitorDebtRow.DebtDate.ToShortDateString() : "",
                        },
                    vid_doc = !debitorDebtRow.Isdebt_document_reasonNull() ? debitorDebtRow.debt_document_reason : "",
                    num_doc = !debitorDebtRow.Isdebt_number_reasonNull() ? debitorDebtRow.debt_number_reason : "",
                    date_doc = !debitorDebtRow.Isdebt_date_reasonNull() ? debitorDebtRow.debt_date_reason.ToShortDateString() : "",
                    price = !debitorDebtRow.Isanalyse_priceNull() ? debitorDebtRow.analyse_price : "н/д",
                    url = !debitorDebtRow.Isanalyse_urlNull() ? debitorDebtRow.analyse_url : "https://mimelio.ru",
                    info = !debitorDebtRow.Isanalyse_dataNull() ? debitorDebtRow.analyse_data : "",
                    allowSendToMimelio = !debitorDebtRow.Isallow_send_to_mimelioNull() && debitorDebtRow.allow_send_to_mimelio,
                    continueCreateDebitor = false
                };


                jsonmodel = jss.Serialize(debitorModel);

            return jsonmodel;
        }

        /// <summary>
        /// Добавить дебиторскую задолженность в Аналитик АУ. Сохранить изменения в базе данных
        /// </summary>
        public void AddDebtorDebts(string jsonString)
        {
            try
            {
                // Expects the same shape that GetDebitorModel produces. A missing key or a value
                // of the wrong type throws; the catch below logs it and rethrows it to the caller.
                var dict = (Dictionary<string, object>)jss.DeserializeObject(jsonString);

                var debitor = (Dictionary<string, object>)dict["debitor"];
                var debt = (Dictionary<string, object>)dict["debt"];

    
                if (_isNewDebitor)
                {
                    // A new debt gets a fresh id, copied into _debitorDebtId so the analytics
                    // request, GetDebitorModel and the properties form all use the saved id.
                    debitorDebtRow.ID = Guid.NewGuid();
                    _debitorDebtId = debitorDebtRow.ID;
                }
                else
                {
                    debitorDebtRow.ID = new Guid((string)dict["id"]);
                }

                debitorDebtRow.DebitorName = (string)debitor["name"];
                // Names of 255 characters or more are cut to their first 255 characters. The same
                // rule applies to the contact's last name and to the name in SetContactId.
                if (!string.IsNullOrEmpty(debitorDebtRow.DebitorName) && debitorDebtRow.DebitorName.Length >= 255)
                {
                    debitorDebtRow.DebitorName = debitorDebtRow.DebitorName.Substring(0, 255);
                }
                debitorDebtRow.DebitorAddress = (string)debitor["address"];
                debitorDebtRow.inn = (string)debitor["inn"];
                debitorDebtRow.debitor_ogrn = (string)debitor["ogrn"];

                // The conversion uses the current culture, and dots are turned into commas first.
                // For example, "1500.75" becomes "1500,75", which parses as 1500.75 where the
                // decimal separator is a comma.
                debitorDebtRow.Summ = Convert.ToDouble(debt["sum"].ToString().Replace(".", ","));

                // An empty date string leaves the existing DebtDate unchanged, which is null for a
                // new row. The document date below follows the same rule.
                if (debt["date"].ToString() != string.Empty)
                {
                    debitorDebtRow.DebtDate = Convert.ToDateTime(debt["date"]);
                }

                debitorDebtRow.debt_document_reason = (string)dict["vid_doc"];
                debitorDebtRow.debt_number_reason = (string)dict["num_doc"];
                if (dict["date_doc"].ToString() != string.Empty)
                {
                    debitorDebtRow.debt_date_reason = Convert.ToDateTime(dict["date_doc"]);
                }

                // By default the debt links to the current contact row's id. It is replaced only
                // when a new contact has to be created first.
                Guid contactId = _contact_row.contact_id;
                if (!string.IsNullOrEmpty(_contact_row.ContactFullName) && _need_add_contact)
                {

                    if ( !string.IsNullOrEmpty(_contact_row.lastname) && _contact_row.lastname.Length >= 255)
                    {
                        _contact_row.lastname = _contact_row.lastname.Substring(0, 255);
                    }

                    _contactDS.Contact.AddContactRow(_contact_row);
                    contactId = ContactBO.Create(_contactDS);
                    _need_add_contact = false;
                }

                // Both branches assign the same id, so after this step the row always points at
                // contactId.
                if (debitorDebtRow.Isdebitor_contact_idNull())
                {
                    debitorDebtRow.debitor_contact_id = contactId;
                }
                else if (debitorDebtRow.debitor_contact_id != contactId)
                {
                    debitorDebtRow.debitor_contact_id = contactId;
                }

                debitorDebtRow.allow_send_to_mimelio = (bool)dict["allowSendToMimelio"];

                if (_isNewDebitor)
                {
                    // Numbers the new debt one past the count of debts already stored for the
                    // procedure. For example, three existing debts make this debt number 4.
                    debitorDebtRow.DebtNumber = DeptorDebtsBO.GetDeptors(_manProcId, false).DeptorsDebt.Count + 1;

                    debitorDebtRow.DebtStatus = 0;
                    debitorDebtRow.price_sold = 0;
                    debitorDebtRow.item_sold = false;
                    debitorDebtRow.item_exclude = false;

                    debitorDebtRow.ExactSumm = 0;
                    debitorDebtRow.sum_repaid_debtor = 0;
                    debitorDebtRow.sum_exacted = 0;
                    debitorDebtRow.DebtValue = 0;
                    debitorDebtRow.sum_debited = 0;
                    // A positive sum puts the debt into stage 1; a zero or negative sum leaves it
                    // at stage 0.
                    debitorDebtRow.bidding_stage_id = debitorDebtRow.Summ > 0 ? (short)1 : (short)0;

                    debitorDebtRow.fedresurs_class_json = GetClass();
                    FillRegionData(debitorDebtRow);
                    debitorDebtRow.manproc_id = _manProcId;

                    // Create is followed by the action log and the statistics call only for new
                    // rows. Edits go through Update and log the snapshot taken in the constructor.
                    DeptorDebtsBO.Create(debitorDebtDs);

                    ActionLogController.TrySaveDebtorDebtInfoInDB(_manProcId, _userId, ActionType.CreateRecord, debitorDebtRow, null);
                    _debtorBridge.SendStatisticsToDatamartCreateDebtorDebt();
                }
                else
                {
                    DeptorDebtsBO.Update(debitorDebtDs);
                    ActionLogController.TrySaveDebtorDebtInfoInDB(_manProcId, _userId, ActionType.EditRecord, debitorDebtRow, _debitor_old_row);

                    // Builds the summary from the raw JSON strings rather than from the parsed row
                    // values, so dates and sums keep the format the page sent.
                    DebitorInfo = CreateDebitorInfo(debt["sum"].ToString(), debt["date"].ToString(), debitor["name"].ToString(), dict["vid_doc"].ToString(), dict["num_doc"].ToString(), dict["date_doc"].ToString());
                    Summ = debt["sum"].ToString();
                }

          
                // Sending to the external analytics service depends only on the flag saved on the
                // row. SendMimelioRequest applies its own license and data checks.
                if (debitorDebtRow.allow_send_to_mimelio)
                {                    
                    SendMimelioRequest(CreateMimelioData());
                }

                // When the page asks to continue, the form stays open. Otherwise, a new debt moves
                // on to the properties form, and an edit closes this form with OK.
                if (!((bool)dict["continueCreateDebitor"]))
                {
                    if (_isNewDebitor)
                    {
                        OpenDebitorDebtProps();
                    }
                    else
                    {
                        DialogResult = DialogResult.OK;
                        Close();
                    }
                }

            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Ошибка при сохранении дебиторской задолжнности: {0}", ex);
                throw ex;
            }
        }


        /// <summary>
        /// Maps the debtor's region name to a code and keeps it only if it parses as a 16-bit
        /// integer. For example, "05" is stored as "5". An unknown region or a non-numeric code
        /// leaves region_code unset.
        /// </summary>
        private void FillRegionData(DeptorsDebtDS.DeptorsDebtRow row)
        {
            if(!_debtorRow.Isregion1Null())
            {
                var code = RegionAddressHelper.CodeByRegion(_debtorRow.region1);
                if (!string.IsNullOrEmpty(code))
                {
                    short regionCode = 0;
                    if (Int16.TryParse(code, out regionCode))
                    {
                        debitorDebtRow.region_code = regionCode.ToString();
                    }
                }
            }
        }        

        /// <summary>
        /// Produces a one-element JSON array that holds a fixed property classification. It is
        /// stored on every new debt.
        /// </summary>
        private string GetClass()
        {
            var dcls = new gartaro.datamart.Efrsb_property_class { code = "0301", name = "Права требования на краткосрочные долговые обязательства (дебиторская задолженность)" };
            return jss.Serialize(new gartaro.datamart.Efrsb_property_class[] { dcls });
        }

        /// <summary>
        /// Example: sum "1500", empty date, name "X", doc type "contract", number "7" and empty doc
        /// date give "1500 рублей от X, contract № 7". Each optional part is appended only when it
        /// is non-empty.
        /// </summary>
        private string CreateDebitorInfo(string sum, string date, string debName, string docType, string numDoc, string dateDoc)
        {
            try
            {
               var sb = new StringBuilder();

                sb.AppendFormat("{0} рублей", sum);
                if (!string.IsNullOrEmpty(date))
                {
                    sb.AppendFormat(" c {0}", date);
                }

                sb.AppendFormat(" от {0}", debName);

                if (!string.IsNullOrEmpty(docType))
                {
                    sb.AppendFormat(", {0}", docType);
                }

                if (!string.IsNullOrEmpty(numDoc))
                {
                    sb.AppendFormat(" № {0}", numDoc);
                }

                if (!string.IsNullOrEmpty(dateDoc))
                {
                    sb.AppendFormat(" от {0}", dateDoc);
                }

                return sb.ToString();

            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Ошибка при формировании итоговой строки с дебиторской задолженностью");
                throw ex;
            }
        }

        /// <summary>
        /// Builds a request that holds one debt keyed by the saved debt id. The creation date is
        /// the debt date, or today when none is set, in yyyy-MM-dd form. Start and rest amounts are
        /// both the full sum. Null debtor fields become empty strings. On failure it logs and
        /// returns null.
        /// </summary>
        private DebitorAnalyticsRequest CreateMimelioData()
        {
            try
            {
                return new DebitorAnalyticsRequest
                {
                    DebtList = new Dictionary<Guid, DebtData>
                        {
                            {
                                _debitorDebtId,
                                new DebtData
                                {
                                    DateOfCreation = debitorDebtRow.IsDebtDateNull() ? DateTime.Now.ToString("yyyy-MM-dd") : debitorDebtRow.DebtDate.ToString("yyyy-MM-dd"),
                                    Debitor = new Debitor
                                    {
                                        Inn = debitorDebtRow.inn, //Это и ниже ИНН должника от которого существует долг
                                        Ogrn = debitorDebtRow.debitor_ogrn,
                                        Snils = "",
                                        Title = debitorDebtRow.DebitorName
                                    },
                                    RestAmount = debitorDebtRow.Summ.ToString(),
                                    StartAmount = debitorDebtRow.Summ.ToString()
                                    }
                            }

                        },
                    Debtor = new Interop.Mimelio.DebtorAnalytics.Model.Debtor
                    {
                        FullName = _debtorRow.fullname,
                        Inn = _debtorRow.IsinnNull() ? string.Empty : _debtorRow.inn,
                        Ogrn = _debtorRow.IsogrnNull() ? string.Empty : _debtorRow.ogrn,
                        Snils = _debtorRow.IssnilsNull() ? string.Empty : _debtorRow.snils
                    }
                };
            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Ошибка при подготовке данных о дебиторской задолжнности: {0}", ex);
            }

            return null;
        }

        /// <summary>
        /// Отмена регистрации новой дебиторской задолжнности- Закрытие формы
        /// </summary>
        public void CancelCreate()
        {
            // Closes without saving, leaving DialogResult at its default.
            this.Close();
        }

        
        /// <summary>
        /// Hides this form while the properties form for the just-saved debt is shown modally. Once
        /// that form closes, this one closes with OK.
        /// </summary>
        public void OpenDebitorDebtProps()
        {
            Visible = false;
            var frmDebitor = new FormDebtorDebtProps(_manProcId, _debitorDebtId, procedureid, _userId, _debtorBridge, _saleObjectKMBridge);
            frmDebitor.ShowDialog(this);
            DialogResult = DialogResult.OK;
            Close();
        }

       

        public string LoadContacts()
        {
            
            // Loads all contacts and hands them to the page as JSON search results.
            var forms = ContactBO.GetAll();

            var searchResults = SearchResultMapper.GetJsonResults(forms);
            
            return searchResults;

        }

        public string SetContactId(string contact_data, string info)
        {
            // The contact name comes from shortname, with stitle as the fallback, and is cut to
            // 255 characters.
            var dict = (Dictionary<string, object>)new JavaScriptSerializer().DeserializeObject(contact_data);
            var id = dict["id"].ToString();
            var name = dict["shortname"].ToString();
            if(string.IsNullOrEmpty(name))
            {
                name = dict["stitle"].ToString();
            }
            if (!string.IsNullOrEmpty(name) && name.Length >= 255)
            {
                name = name.Substring(0, 255);
            }

            var isExists = false;

            // An empty id means the page did not pick an existing contact. The search runs only if
            // the name differs from the name already on the debt.
            if (string.IsNullOrEmpty(id))//Создать KO
            {
                if (debitorDebtRow != null && debitorDebtRow.DebitorName != name) // new

                    //Поиск кредитора по ИНН, ОГРН а так же по названию и краткому названию
                {
                    // Searches in order: INN, then OGRN, then full name, then short name. The
                    // first non-empty result sets _contact_row and stops the search.
                    var contactsIns = ContactBO.GetContactByInn(dict["inn"].ToString());
                    if (contactsIns.Contact.Count > 0)
                    {
                        _contact_row = contactsIns.Contact[0];
                        isExists = true;
                    }
                    else
                    {
                        var contactsOgrn = ContactBO.ExistsByOgrn(dict["ogrn"].ToString());
                        if (contactsOgrn.Contact.Count > 0)
                        {
                            _contact_row = contactsOgrn.Contact[0];
                            isExists = true;
                        }
                        else
                        {
                            var contactsName = ContactBO.ExistsByName(name);
                            if(contactsName.Contact.Count > 0)
                            {
                                _contact_row = contactsName.Contact[0];
                                isExists = true;
                            }
                            else
                            {
                                var contactsShort = ContactBO.ExistsByShortName(name);
                                if (contactsShort.Contact.Count > 0)
                                {
                                    _contact_row = contactsShort.Contact[0];
                                    isExists = true;
                                }
                            }
                        }
                    }

                    var dict_info = (Dictionary<string, object>)new JavaScriptSerializer().DeserializeObject(info);

                    // When nothing matches, a new contact row is filled through the bridge and
                    // marked for creation. It is inserted only when AddDebtorDebts runs.
                    if (!isExists) // Если в КО такого кредитора нет - создаем нового
                    {
                        _contact = _debtorBridge.GetContactFull(dict);
                        _contact_row = ContactBO.NewContactRow(_contactDS);
                        _debtorBridge.SetInfoContact(_contact_row, _contact, dict_info, debitorDebtRow.DebitorName);
                        _need_add_contact = true;
                    }

                    return "";
                }
            }
            else// Указать
            {
                // A picked contact only clears _contact. _contact_row keeps whatever it held
                // before. Every path returns an empty string.
                _contact = null;
            }

            return "";
        }


        public bool IsOperationAvailable(string operation)
        {
            var result = true;

            // The check always uses CommonEmployer.Create, whatever operation string is passed in.
            var operationChecked = CommonEmployer.Create;

            try
            {
                // Outside the PRO edition the result stays true. Any exception during the check
                // turns the result into false.
                if (OBVEVO.Common.Common.g_IsProPlus)  // Должна быть версия ПРО (не ЛАЙТ и не СУБСИДИАРНАЯ)
                {                

                    result = PermissionChecker.IsOperationAvailable(_debtorBridge.GetCurrentUser(),
                        _debtorBridge.GetCurrentProjectGroup(), operationChecked);
                }
            }
            catch (Exception ex)
            {
                result = false;

                _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex);
               

            }

            return result;
        }
        #endregion

        #region События формы
        private void SendMimelioRequest(DebitorAnalyticsRequest debitorAnalyticsData)
        {
            // Nothing is sent when no request could be built, when the debtor has no OGRN, or when
            // the bridge reports no support license or no subscription.
            if (debitorAnalyticsData == null || debitorAnalyticsData.Debtor == null || string.IsNullOrEmpty(debitorAnalyticsData.Debtor.Ogrn))
            {
                return;
            }

            if (!_debtorBridge.HasSupportLicense)
            {
                return;
            }

            if (!_debtorBridge.HasMimelioSubscribe)
            {
                return;
            }            

            //Отправка запроса к Mimelio выполняется в отдельном потоке
            _bkSearchInMimelio = new BackgroundWorker();
            // Each call creates a new worker and overwrites the field. An earlier worker that is
            // still running keeps going.
            _bkSearchInMimelio.DoWork += SearchInMimelio;
            _bkSearchInMimelio.RunWorkerCompleted += SearchInMimelioCompleted;
            _bkSearchInMimelio.RunWorkerAsync(debitorAnalyticsData);
        }

        /// <summary>
        /// Завершение фоновой отправки данных о дебиторке в решение Mimelio
        /// </summary>
        private void SearchInMimelioCompleted( object sender, RunWorkerCompletedEventArgs e)
        {
            //Отдельно ничего делать не надо..
        }


        /// <summary>
        /// Фоновая отправка данных о дебиторской задолженности в решение Mimelio
        /// </summary>
        private void SearchInMimelio(object sender, DoWorkEventArgs e)
        {
            try
            {
                var debitorAnalyticsData = (DebitorAnalyticsRequest)e.Argument;

                // Uses the analytics address from settings and the license token captured at
                // construction.
                var da = new DebtorAnalyticsAPI(OBVEVO.Common.Settings.Instance.ALinkAnalytics, "", _licToken);

                da.SendReceivableAnalyseRequest(debitorAnalyticsData);
            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Ошибка при отправки данных о дебиторской задолжнности: {0}", ex);
                // An exception rethrown inside DoWork is handed by BackgroundWorker to
                // RunWorkerCompleted as e.Error, and SearchInMimelioCompleted does not read it.
                throw ex;
            }
        }

       /// <summary>
        /// Событие загрузки формы в компонент WebBrowser
        /// </summary>
        private void FormDebitorDebtRegister_Load(object sender, EventArgs e)
        {
            // Loads the registration page into the embedded browser. The page then calls the
            // public methods above through the COM-visible form.
            WebBrowser.Navigate(PathHelper.FormDebtorDebtRegister);

            this.SetContextMenuItemForInputElement();
            this.SendScreenToGoogleAnalitycs(this.Text);
            // Control scaling runs after navigation has started and after the constructor's size
            // correction, so both adjustments take effect on high-DPI screens.
            AdjustDpi();
        }

        #endregion

        #region Утилиты
       
        public string GetSearchOptions()
        {

            // Search is reported as available only when a license token is present. The search URL
            // is the analytics address followed by "/rest/company".
            var result = new OBVEVO.Domain.Search.SearchSettings
            { Token = this._licToken, SearchUrl = string.Format("{0}/rest/company", OBVEVO.Common.Settings.Instance.ALinkAnalytics), SupportIsActive = this._licSupport, SearchAvailable = !string.IsNullOrEmpty(this._licToken), Version = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL };

            return Newtonsoft.Json.JsonConvert.SerializeObject(result);
        }  

        #endregion
    }
}
