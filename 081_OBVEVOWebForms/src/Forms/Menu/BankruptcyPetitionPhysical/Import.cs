/*
 * Imports a debtor's bankruptcy petition data, delivered as JSON, into an existing manager
 * procedure on a background thread. RunImport stores the JSON and procedure id and starts Run. Run
 * deserializes the document and checks that the procedure's debtor has the same INN as the import
 * profile. It then updates the debtor's own fields and has PrepareImport build unsaved datasets
 * for creditor claims, contacts, receivables, inventory items and bank accounts. The section
 * builders add a "Запись №N" line for each entry with missing or unparseable fields, and the
 * datasets are written through the BO classes only when no section logged such a line. Results
 * reach the caller through ProcArgs, IsSuccessful, IsNoDataToImport, LogWork and ImportException.
 */
using GARTARO.NameDeclension.Core;
using Declension = OBVEVO.Domain.Declension;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Common.CS.Sys;
using OBVEVO.Common.Validation;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain;
using OBVEVO.Domain.Creditor;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.Manager;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using OBVEVO.WebForms.BankruptcyPetitionPhysical;
using OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical
{
    public class Import : ThreadProc
    {
        private readonly ILog _log = LogManager.GetLogger(typeof(Import));
        /// <summary>
        /// Set by PrepareImport. It is true only when the creditor, debtor and inventory sections
        /// logged no flagged entries. When it is false, Run saves none of the prepared datasets,
        /// and LogWork holds the list of flagged entries.
        /// </summary>
        public bool IsSuccessful { get; private set; }
        /// <summary>
        /// Written only on the successful path. It is true when every prepared dataset was empty,
        /// so no Create call was made.
        /// </summary>
        public bool IsNoDataToImport { get; private set; }

        /// <summary>
        /// Holds the exception caught in Run. It stays null when the run ends in ErrorProcess
        /// because no matching procedure or debtor was found.
        /// </summary>
        private Exception _importException;

        /// <summary>
        /// PrepareImport first writes the validation report here. When the import succeeds, Run
        /// replaces it with a summary of the created objects.
        /// </summary>
        public string LogWork { get; private set; }

        /// <summary>
        /// Passed unchanged to DeptorBO.Update when the debtor's own fields are saved.
        /// </summary>
        public bool IsUseNewUpdateMethod { get; set; }

        public Exception ImportException
        {
            get { return _importException; }
        }

        /// <summary>
        /// The procedure row the import writes into. Run assigns it only after the INN check
        /// passes. Every builder reads its manproc_id or deptor_id, so no builder may run before
        /// that assignment.
        /// </summary>
        public ManagerProcedureDS.ManagerProcedureRow TargetManProc;
        /// <summary>
        /// The deserialized import document. Run fills it, and every builder method reads its
        /// sections.
        /// </summary>
        DataBankrot ImportData;

        /// <summary>
        /// Inputs captured by RunImport for the worker thread that runs Run.
        /// </summary>
        private string _json;
        private Guid _manProcId;

        /// <summary>
        /// Stores the inputs and sets up progress reporting with a count of 20. Run later moves the
        /// position to 4, 10, 15 and 20. It then creates a thread over Run and starts it, so
        /// results are read from the properties once ProcArgs.State becomes EndProcess or
        /// ErrorProcess.
        /// </summary>
        public void RunImport(string json, Guid ManProcId)
        {
            _json = json;
            _manProcId = ManProcId;
            ProcArgs.UseReversInc = true;
            ProcArgs.UseAutoInc = true;
            ProcArgs.Count = 20;
            ProcArgs.Position = 0;
            ProcArgs.CanCanceled = false;
            CurrentThread = new System.Threading.Thread(Run);
            Start();
        }

        /// <summary>
        /// The whole import runs inside one try block. The order is: deserialize, find the
        /// procedure, save the debtor fields, build and validate every section, then save the
        /// datasets only if validation passed. Any exception ends the run with ErrorProcess and is
        /// kept in ImportException.
        /// </summary>
        private void Run()
        {
            try
            {
                _log.Debug("Json: " + _json);
                // The incoming document is read with JavaScriptSerializer. The per-item JSON
                // payloads built later are written with Newtonsoft JsonConvert.
                var serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
                ImportData = serializer.Deserialize<DataBankrot>(_json);
                _log.Info("Версия файла импорта: " + ImportData.Info.version);
                // The procedure is resolved by id, then its debtor is loaded. The target is
                // accepted only when that debtor's inn equals the inn in the document profile.
                var d = ManagerProcedureBO.GetByManProcId(_manProcId);
                DeptorDS DeptorDS = null;
                if (d.ManagerProcedure.Count > 0)
                {
                    var manProc = d.ManagerProcedure[0];
                    DeptorDS = DeptorBO.GetById(manProc.deptor_id);
                    if (DeptorDS.Deptor.Count > 0 && (DeptorDS.Deptor[0]).inn == ImportData.Main.Profile.inn)
                    {
                        TargetManProc = manProc;
                    }
                }
                // A missing procedure, a missing debtor or an INN mismatch all end here in
                // ErrorProcess without an exception. ImportException therefore stays null, and
                // IsSuccessful stays false.
                if (TargetManProc == null)
                {
                    ProcArgs.State = State.ErrorProcess;
                    return;
                }
                ProcArgs.Position = 4;  
                // Containers that PrepareImport fills and the block below saves. creditorsList
                // collects the registry rows created in this run, so a creditor that appears again
                // reuses its row and its creditor number.
                IList< CreditorRegistryDS.CreditorRegistryRow> creditorsList = new List<CreditorRegistryDS.CreditorRegistryRow>();
                IList<CreditorRegistryDS> monetaryDS = new List<CreditorRegistryDS>();
                IList<CreditorRegistryDS> monetaryPenaltiesDS = new List<CreditorRegistryDS>();
                IList<CreditorRegistryDS> paymentsDS = new List<CreditorRegistryDS>();
                IList<CreditorRegistryDS> paymentsPenaltiesDS = new List<CreditorRegistryDS>();
                var monetaryDeptor = new DeptorsDebtDS();
                var paymentsDeptor = new DeptorsDebtDS();
                var itemList = new ItemListDS();
                var itemGroup = new ItemGroupDS();
                var contact = new ContactDS();
                var deptorAccount = new DeptorAccountDS();
                // The debtor's fields are saved by this call before any other section is
                // validated. The update therefore persists even when IsSuccessful later ends up
                // false and nothing else is created.
                ImportDebtorProperties(DeptorDS);
                PrepareImport(creditorsList, monetaryDS, monetaryPenaltiesDS, paymentsDS, paymentsPenaltiesDS, monetaryDeptor, paymentsDeptor, itemList, itemGroup, contact, deptorAccount);
                ProcArgs.Position = 10;
                // When validation fails, nothing in this block runs. State still becomes
                // EndProcess, and LogWork keeps the report of flagged entries.
                if (IsSuccessful)
                {
                    var logWork = new StringBuilder("В процессе импорта было создано:" + Environment.NewLine);
                    var noDataToImport = true;
                    // Contacts are saved ahead of the claims and bank accounts whose rows point at
                    // the contact ids created in this run.
                    if (contact.Contact.Count != 0)
                    {
                        ContactBO.Create(contact);
                        noDataToImport = false;
                    }
                    // Each claim dataset holds a single claim row, plus its registry row when the
                    // creditor's row was created for it. That is why the datasets are created one
                    // at a time.
                    if (monetaryDS.Count > 0)
                    {
                        foreach (var ds in monetaryDS)
                        {
                            CreditorClaimBO.Create(ds, "");
                        }
                        noDataToImport = false;
                    }
                    if (monetaryPenaltiesDS.Count > 0)
                    {
                        foreach (var ds in monetaryPenaltiesDS)
                        {
                            CreditorClaimBO.Create(ds, "");
                        }
                        noDataToImport = false;
                    }
                    if (paymentsDS.Count > 0)
                    {
                        foreach (var ds in paymentsDS)
                        {
                            CreditorClaimBO.Create(ds, "");
                        }
                        noDataToImport = false;
                    }
                    if (paymentsPenaltiesDS.Count > 0)
                    {
                        foreach (var ds in paymentsPenaltiesDS)
                        {
                            CreditorClaimBO.Create(ds, "");
                        }
                        noDataToImport = false;
                    }
                    // Counts the claim datasets, not the creditors. For example, two monetary
                    // entries, one of them with fines, plus one payment entry give 2 + 1 + 1 + 0 =
                    // 4.
                    var cnt = monetaryDS.Count + monetaryPenaltiesDS.Count + paymentsDS.Count + paymentsPenaltiesDS.Count;
                    if (cnt > 0)
                    {
                        logWork.AppendLine("Не включенных в реестр требований кредиторов: " + cnt);
                    }
                    ProcArgs.Position = 15;
                    if (monetaryDeptor.DeptorsDebt.Count > 0)
                    {
                        DeptorDebtsBO.Create(monetaryDeptor);
                        noDataToImport = false;
                    }
                    if (paymentsDeptor.DeptorsDebt.Count > 0)
                    {
                        DeptorDebtsBO.Create(paymentsDeptor);
                        noDataToImport = false;
                    }
                    if (monetaryDeptor.DeptorsDebt.Count != 0 || paymentsDeptor.DeptorsDebt.Count != 0)
                    {
                        var logCntDebt = monetaryDeptor.DeptorsDebt.Count + paymentsDeptor.DeptorsDebt.Count;
                        logWork.AppendLine("Объектов дебиторской задолженности: " + logCntDebt);
                    }
                    // Bank accounts are saved before the inventory items, whose bank field holds
                    // the new deptor_account_id values.
                    if (deptorAccount.DeptorAccount.Count != 0)
                    {
                        DeptorAccountBO.Create(deptorAccount);
                        noDataToImport = false;
                    }
                    if (itemGroup.ItemGroup.Count != 0)
                    {
                        ItemGroupBO.Create(itemGroup);
                        noDataToImport = false;
                    }
                    if (itemList.ItemList.Count != 0)
                    {
                        ItemListBO.Create(itemList);
                        noDataToImport = false;
                    }
                    // This line is always written, even with zero items. The count also covers the
                    // receivable rows from ImportDebtorsDebtList, because they share the same
                    // ItemListDS.
                    var logCntInventar = itemList.ItemList.Count;
                    logWork.AppendLine("Объектов конкурсной массы: " + logCntInventar);
                    LogWork = logWork.ToString();
                    IsNoDataToImport = noDataToImport;
                    ProcArgs.Position = 20;
                }
                ProcArgs.State = State.EndProcess;
            }
            catch (Exception ex)
            {
                // Any exception from deserialization, lookups or Create calls ends up here.
                // Objects already created by earlier Create calls in this run are not removed
                // here.
                ProcArgs.State = State.ErrorProcess;
                _importException = ex;
                CurrentThread.Abort();
            }
        }

        /// <summary>
        /// Runs the creditor, debtor and inventory builders in that order. It collects each
        /// section's flagged entries under a section heading, below a header asking for the
        /// mandatory fields to be filled. IsSuccessful then depends only on whether any section
        /// logged an entry. Parsing and lookup failures flag entries; they do not stop the import.
        /// </summary>
        private void PrepareImport(
            IList<CreditorRegistryDS.CreditorRegistryRow> creditorsList,
            IList<CreditorRegistryDS> monetaryCreditorDS,
            IList<CreditorRegistryDS> monetaryPenaltiesCreditorDS,
            IList<CreditorRegistryDS> paymentsCreditorDS,
            IList<CreditorRegistryDS> paymentsPenaltiesCreditorDS,
            DeptorsDebtDS monetaryDeptorsDS,
            DeptorsDebtDS paymentsDeptorsDS,
            ItemListDS itemDS,
            ItemGroupDS groupDS,
            ContactDS contacDS,
            DeptorAccountDS deptorAccountDS)
        {
            var commonLog = new StringBuilder();
            commonLog.AppendLine(
                "Для импорта данных в программу LORDATEC необходимо корректно заполнить все обязательные поля в следующих записях:" +
                Environment.NewLine);
            #region Кредиторы
            var logCreditors = new StringBuilder();
            ImportCreditorsList(
                creditorsList,
                monetaryCreditorDS,
                monetaryPenaltiesCreditorDS,
                paymentsCreditorDS,
                paymentsPenaltiesCreditorDS,
                contacDS,
                logCreditors);
            if (logCreditors.Length != 0)
            {
                commonLog.AppendLine("Кредиторы:");
                commonLog.Append(logCreditors);
                commonLog.AppendLine();
            }
            #endregion
            #region Должники
            var logDeptors = new StringBuilder();
            // Receivable numbering continues after the procedure's last stored debt number. For
            // example, with a last number of 12, three receivable entries take 13, 14 and 15, and
            // the counter then reads 16 when it is handed to ImportInventory.
            var numberInSecton = DeptorDebtsBO.GetLastNumber(TargetManProc.manproc_id, null) + 1;
            ImportDebtorsDebtList(itemDS, ref numberInSecton, logDeptors);
            if (logDeptors.Length != 0)
            {
                commonLog.AppendLine("Должники:");
                commonLog.Append(logDeptors);
                commonLog.AppendLine();
            }

            #endregion

            #region Опись

            var logInvenrtar = new StringBuilder();
            //Передаем номер начала в описи, тк у должников есть свои описи, на основании их декларации
            ImportInventory(itemDS, groupDS, contacDS, deptorAccountDS, ref numberInSecton, logInvenrtar);
            if (logInvenrtar.Length != 0)
            {
                commonLog.AppendLine("Имущество:");
                commonLog.Append(logInvenrtar);
            }

            #endregion

            // Empty section logs mean every entry passed validation. Only then does Run save the
            // datasets.
            IsSuccessful = logCreditors.Length == 0 && logDeptors.Length == 0 && logInvenrtar.Length == 0;
            LogWork = commonLog.ToString();
        }

        /// <summary>
        /// Copies the profile's SNILS, birth place, birth date, registration address, passport and
        /// previous names onto the debtor row, then saves it at once. Most fields are written only
        /// when the profile has a non-empty value, so stored values survive blanks. Requires
        /// deptorDS to hold at least one row, which Run checked before the target procedure was
        /// set.
        /// </summary>
        private void ImportDebtorProperties(DeptorDS deptorDS)
        {
            _log.Info("Импорт данных о должнике {");
            var deptor = deptorDS.Deptor[0];
            var profile = ImportData.Main.Profile;
            if (!string.IsNullOrEmpty(profile.snils))
            {
                deptor.snils = profile.snils;
            }
            if (!string.IsNullOrEmpty(profile.place_birth))
            {
                deptor.place_birth = profile.place_birth;
            }
            DateTime tmpDate;
            // The birth date is parsed in the current culture. An empty or unparseable value
            // leaves the stored date unchanged.
            if (DateTime.TryParse(profile.date_birth, out tmpDate))
            {
                deptor.date_birth = tmpDate;
            }
            if (profile.registration_address != null)
            {
                var address = profile.registration_address;
                if (address.Region != null)
                {
                    // The region id and name are set only when CodeByRegion returns a non-empty
                    // code. That code must convert to a 16-bit integer.
                    var code = RegionAddressHelper.CodeByRegion(address.Region.text);
                    if (!string.IsNullOrEmpty(code))
                    {
                        deptor.id_region = Convert.ToInt16(code);
                        deptor.region1 = address.Region.text;
                    }
                }
                // Whenever a registration address is present, city is overwritten, possibly with
                // an empty string. It joins Area, City and Town with ", " and skips the missing
                // parts. For example, Area "A" and Town "T" give "A, T".
                var city = string.Empty;
                if (address.Area != null)
                {
                    city = address.Area.text;
                }
                if (address.City != null)
                {
                    if (!string.IsNullOrEmpty(city)) city += ", ";
                    city += address.City.text;
                }
                if (address.Town != null)
                {
                    if (!string.IsNullOrEmpty(city)) city += ", ";
                    city += address.Town.text;
                }
                deptor.city = city;
                // The street line is built from the street, house, building and flat parts. Region
                // and city are stored separately above.
                var addressString = GetFullAddress(address);
                deptor.a_address = addressString;
            }

            // Passport fields are filled only for the identification type "passport". Any other
            // type leaves them as stored.
            if (profile.identification_type == "passport")
            {
                if (!string.IsNullOrEmpty(profile.identification_serial))
                {
                    deptor.passport_series = profile.identification_serial;
                }
                if (!string.IsNullOrEmpty(profile.identification_number))
                {
                    deptor.passport_number = profile.identification_number;
                }
                if (!string.IsNullOrEmpty(profile.identification_issued))
                {
                    deptor.passport_given = profile.identification_issued;
                }
            }

            // last_fio is split on commas into names, and each name is split on single spaces into
            // last, first and middle name. For example, "A B C,D E" gives two entries, the second
            // with no middle name. The list is stored on the debtor as a JSON string.
            if (!string.IsNullOrEmpty(profile.last_fio))
            {
                System.Web.Script.Serialization.JavaScriptSerializer serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
                var previousFIOList = new List<DebtorFIO>();
                foreach (var fio in profile.last_fio.Split(','))
                {
                    var temp = fio.Split(' ');
                    var value = new DebtorFIO
                    {
                        Lastname = temp[0]
                    };
                    if (temp.Length > 1)
                    {
                        value.Firstname = temp[1];
                    }
                    if (temp.Length > 2)
                    {
                        value.Middlename = temp[2];
                    }
                    previousFIOList.Add(value);
                }
                deptor.previous_fio_list = serializer.Serialize(previousFIOList);
            }
            DeptorBO.Update(deptorDS, IsUseNewUpdateMethod);
            _log.Info("}");
        }

        /// <summary>
        /// Builds claim datasets from monetary obligations and then from mandatory payments.
        /// Non-monetary obligations are only written to the log4net log. Claim and creditor numbers
        /// start at the next free values for the procedure. They are passed by ref so both loops
        /// draw from one sequence. Entry numbers in messages are 1-based positions within each
        /// list.
        /// </summary>
        private void ImportCreditorsList(
            IList<CreditorRegistryDS.CreditorRegistryRow> creditorsList,
            IList<CreditorRegistryDS> monetaryDS,
            IList<CreditorRegistryDS> monetaryPenaltiesDS,
            IList<CreditorRegistryDS> paymentsDS,
            IList<CreditorRegistryDS> paymentsPenaltiesDS,
            ContactDS contactDS,
            StringBuilder log)
        {
            _log.Info("Импорт списка кредиторов {");
            var creditors = ImportData.Creditors;
            var contacts = ImportData.Contacts;
            // Claim numbers are requested for queue 3, the queue that every claim built here is
            // placed in.
            var claimNo = CreditorClaimBO.GetNextNumber(_manProcId, Guid.Empty, 3);
            var creditorsNo = CreditorRegistryBO.GetNextCreditorNumber(_manProcId);
            foreach (var nonMonetary in creditors.Data.NonMonetary)
            {
                _log.Info("Неденежное обязательство не подлежит импорту: " + nonMonetary.content_obligation);
            }
            var logMonetary = new StringBuilder();
            for (var i = 0; i < creditors.Data.Monetary.Count; i++)
            {
                var monetary = creditors.Data.Monetary[i];
                // GetContactById returns null for an empty creditor_id. A null contact later flags
                // the entry and links the claim to a blank new contact.
                var contact = GetContactById(contacts, monetary.creditor_id);
                ImportCreditorsMonetary(
                    creditorsList,
                    monetary,
                    contact,
                    monetaryDS,
                    monetaryPenaltiesDS,
                    contactDS,
                    ref claimNo,
                    ref creditorsNo,
                    logMonetary,
                    i + 1);
            }
            if (logMonetary.Length != 0)
            {
                log.AppendLine("Денежные обязательства");
                // Flagged lines are sorted by the first digit in each line before being placed
                // under the heading.
                log.AppendLine(SortLinesLog(logMonetary));
            }
            var logPayments = new StringBuilder();
            for (var i = 0; i < creditors.Data.Payments.Count; i++)
            {
                var payments = creditors.Data.Payments[i];
                var contact = GetContactById(contacts, payments.creditor_id);
                ImportCreditorsPayments(
                    creditorsList,
                    payments,
                    contact,
                    paymentsDS,
                    paymentsPenaltiesDS,
                    contactDS,
                    ref claimNo,
                    ref creditorsNo,
                    logPayments,
                    i + 1);
            }
            if (logPayments.Length != 0)
            {
                log.AppendLine("Обязательные платежи");
                log.AppendLine(SortLinesLog(logPayments));
            }
            _log.Info("}");
        }

        /// <summary>
        /// Turns the debtors section into personal inventory rows in the receivables group.
        /// Monetary entries come first, then payments, and non-monetary ones are only logged. The
        /// item number is advanced here after each entry rather than in the per-entry methods, so
        /// consecutive rows get consecutive numbers starting at the incoming value.
        /// </summary>
        private void ImportDebtorsDebtList(ItemListDS monetaryDS, ref long debtNumber, StringBuilder log)
        {
            _log.Info("Импорт списка дебиторов {");
            var debtors = ImportData.Debtors;
            var contacts = ImportData.Contacts;
            for (var i = 0; i < debtors.Data.NonMonetary.Count; i++)
            {
                _log.Info("Неденежное обязательство не подлежит импорту: " + debtors.Data.NonMonetary[i].content_obligation);
            }
            var logMonetary = new StringBuilder();
            for (var i = 0; i < debtors.Data.Monetary.Count; i++)
            {
                var monetary = debtors.Data.Monetary[i];
                var contact = GetContactById(contacts, monetary.debtor_id);
                ImportDebtorsDebtMonetary(monetary, contact, monetaryDS, logMonetary, i + 1, ref debtNumber);
                debtNumber++;
            }
            if (logMonetary.Length != 0)
            {
                log.AppendLine("Денежные обязательства");
                log.AppendLine(SortLinesLog(logMonetary));
            }
            var logPayments = new StringBuilder();
            for (var i = 0; i < debtors.Data.Payments.Count; i++)
            {
                var payments = debtors.Data.Payments[i];
                var contact = GetContactById(contacts, payments.debtor_id);
                ImportDebtorsDebtPayments(payments, contact, monetaryDS, logPayments, i + 1, ref debtNumber);
                debtNumber++;
            }
            if (logPayments.Length != 0)
            {
                log.AppendLine("Обязательные платежи");
                log.AppendLine(SortLinesLog(logPayments));
            }
            _log.Info("}");
        }

        /// <summary>
        /// Fills the inventory in a fixed order: immovable, movable, accounts, shares, other
        /// securities, then cash and valuables. Item numbers therefore run across the sections in
        /// that order. Immovable, movable and cash builders add their own sorted sub-headings.
        /// Messages for accounts, shares and other securities are appended in entry order.
        /// </summary>
        private void ImportInventory(
            ItemListDS itemDS,
            ItemGroupDS groupDS,
            ContactDS contactDS,
            DeptorAccountDS deptorAccountDS,
            ref long numberInInventory,
            StringBuilder log)
        {
            _log.Info("Импорт описи {");
            var inventory = ImportData.Inventory;
            var contactList = ImportData.Contacts;
            // Numbering continues in a short local counter starting from the incoming value, and
            // the ref argument itself is not advanced. Numbers above short.MaxValue do not fit
            // this cast.
            var lastNumber = (short)numberInInventory;
            var logImmovable = new StringBuilder();
            ImportImmovable(inventory.Data.Immovable, itemDS, contactList, ref lastNumber, logImmovable);
            if (logImmovable.Length != 0)
            {
                log.AppendLine("Недвижимое имущество");
                log.AppendLine(logImmovable.ToString());
            }
            var logMovable = new StringBuilder();
            ImportMovable(inventory.Data.Movable, itemDS, contactList, ref lastNumber, logMovable);
            if (logMovable.Length != 0)
            {
                log.AppendLine("Движимое имущество");
                log.AppendLine(logMovable.ToString());
            }
            var logAccount = new StringBuilder();
            ImportAccounts(inventory.Data.Accounts, itemDS, contactDS, deptorAccountDS, ref lastNumber, logAccount);
            if (logAccount.Length != 0)
            {
                log.AppendLine("Сведения о счетах в банках и иных кредитных организациях");
                log.AppendLine(logAccount.ToString());
            }
            var logShares = new StringBuilder();
            ImportShares(inventory.Data.Shares, itemDS, ref lastNumber, logShares);
            if (logShares.Length != 0)
            {
                log.AppendLine("Акции и иное участие в коммерческих организациях");
                log.AppendLine(logShares.ToString());
            }
            var logOther = new StringBuilder();
            ImportOtherSecurities(inventory.Data.OtherSecurities, itemDS, groupDS, contactList, ref lastNumber, logOther);
            if (logOther.Length != 0)
            {
                log.AppendLine("Иные ценные бумаги");
                log.AppendLine(logOther.ToString());
            }
            var logCash = new StringBuilder();
            ImportCash(inventory.Data.Cash, itemDS, groupDS, contactList, ref lastNumber, logCash);
            if (logCash.Length != 0)
            {
                log.AppendLine("Сведения о наличных денежных средствах и ином ценном имуществе");
                log.AppendLine(logCash.ToString());
            }
            _log.Info("}");
        }

        /// <summary>
        /// Builds one claim for the principal debt and, when fines are present, a second claim for
        /// the penalties. Both claims share the foundation text and comment. Each claim gets its
        /// own dataset and the next claim number. The entry is flagged by its 1-based number when
        /// the contact is missing or invalid, or when an amount cannot be parsed.
        /// </summary>
        private void ImportCreditorsMonetary(IList<CreditorRegistryDS.CreditorRegistryRow> creditorsList,
            CreditorsMonetary monetary,
            Contact contact,
            IList<CreditorRegistryDS> notСollateralizedDS,
            IList<CreditorRegistryDS> penaltiesDS,
            ContactDS contactDS,
            ref int claimNo,
            ref long creditorNo,
            StringBuilder log,
            int number)
        {
            _log.Info("Импорт записи денежных обязательств " + monetary.content_obligation);
            bool error = false;
            DateTime foundationDate;
            string foundation;
            // The foundation reads agreement, number, date. For example, agreement "Договор",
            // number "7" and a parseable date give "Договор №7 от <short date in current
            // culture>". An unparseable date is dropped rather than flagged.
            if (DateTime.TryParse(monetary.occurrence_date, out foundationDate))
            {
                foundation = monetary.occurrence_agreement;
                if (!string.IsNullOrEmpty(monetary.occurrence_number))
                {
                    foundation += " №" + monetary.occurrence_number;
                }
                foundation += " от " + foundationDate.ToShortDateString();
            }
            else
            {
                foundation = monetary.occurrence_agreement;
                if (!string.IsNullOrEmpty(monetary.occurrence_number))
                {
                    foundation += " №" + monetary.occurrence_number;
                }
            }
            string comment = string.Empty;
            if (!string.IsNullOrEmpty(monetary.description))
            {
                comment = monetary.description;
            }
            //3 очередь осн долг
            _log.Info("3 очередь не обеспеченные залогом");
            // The principal debt goes to queue 3, part 2, and penalties go to part 4. These queue
            // and part values also select the registry row the claim is linked to.
            var ds = new CreditorRegistryDS();
            notСollateralizedDS.Add(ds);
            CreditorRegistryDS.CreditorClaimRow creditorRow;
            AttachCreditorClaimRow(creditorsList, ds, monetary.content_obligation, contact, 3, 2, out creditorRow, contactDS, ref creditorNo, ref error);
            decimal creditorRowClaimSumm;
            // The debt is parsed with the invariant culture and any number style, so "1234.56"
            // gives 1234.56. An empty string leaves claim_sum unset without flagging; any other
            // unparseable text flags the entry.
            if (decimal.TryParse(monetary.liabilities_debt, NumberStyles.Any, CultureInfo.InvariantCulture, out creditorRowClaimSumm))
            {
                creditorRow.claim_sum = creditorRowClaimSumm;
            }
            else
            {
                error |= monetary.liabilities_debt != string.Empty;
            }
            creditorRow.claim = foundation;
            // Claim numbers advance once per claim row. For example, starting at 5, an entry with
            // fines takes 5 and 6, and the next entry starts at 7.
            creditorRow.claim_no = claimNo;
            creditorRow.comment = comment;
            claimNo++;
            // A penalty claim is created only for non-empty fines. Its amount must parse through
            // TryGetMoney, otherwise the entry is flagged.
            if (!string.IsNullOrEmpty(monetary.fines))
            {
                //3 очередь штраф
                _log.Info("3 очередь штрафные санкции");
                var penalty = new CreditorRegistryDS();
                penaltiesDS.Add(penalty);
                CreditorRegistryDS.CreditorClaimRow penaltyRow;
                AttachCreditorClaimRow(creditorsList, penalty, monetary.content_obligation, contact, 3, 4, out penaltyRow, contactDS, ref creditorNo, ref error);
                decimal penaltyRowClaimSumm;
                if (monetary.fines.TryGetMoney(out penaltyRowClaimSumm))
                {
                    penaltyRow.claim_sum = penaltyRowClaimSumm;
                }
                else
                {
                    error = true;
                }
                penaltyRow.claim = foundation;
                penaltyRow.claim_no = claimNo;
                penaltyRow.comment = comment;
                claimNo++;
            }
            if (error)
            {
                log.AppendLine(GetMessage(number));
            }
        }

        /// <summary>
        /// Same scheme as ImportCreditorsMonetary, applied to a tax or fee named by name_tax.
        /// Arrears go to queue 3, part 2, and fines to part 4. Unlike monetary entries, no
        /// foundation text or comment is set on these claim rows. Claim numbers continue the shared
        /// sequence.
        /// </summary>
        private void ImportCreditorsPayments(
            IList<CreditorRegistryDS.CreditorRegistryRow> creditorsList,
            CreditorsPayments payments,
            Contact contact,
            IList<CreditorRegistryDS> notСollateralizedDS,
            IList<CreditorRegistryDS> penaltiesDS,
            ContactDS contactDS,
            ref int claimNo,
            ref long creditorNo,
            StringBuilder log,
            int number)
        {
            _log.Info("Импорт записи обязательных платежей: " + payments.name_tax);
            //3 очередь осн долг
            _log.Info("3 очередь не обеспеченные залогом");
            var error = false;
            var ds = new CreditorRegistryDS();
            notСollateralizedDS.Add(ds);
            CreditorRegistryDS.CreditorClaimRow creditorRow;
            AttachCreditorClaimRow(creditorsList, ds, payments.name_tax, contact, 3, 2, out creditorRow, contactDS, ref creditorNo, ref error);
            decimal creditorRowClaimSumm;
            if (payments.arrears.TryGetMoney(out creditorRowClaimSumm))
            {
                creditorRow.claim_sum = creditorRowClaimSumm;
            }
            else
            {
                // Empty arrears leave the sum unset without flagging; other unparseable text flags
                // the entry.
                error |= payments.arrears != string.Empty;
            }
            creditorRow.claim_no = claimNo;
            claimNo++;

            if (!string.IsNullOrEmpty(payments.fines))
            {
                //3 очередь штраф
                _log.Info("3 очередь штрафные санкции");
                var penalty = new CreditorRegistryDS();
                penaltiesDS.Add(penalty);
                CreditorRegistryDS.CreditorClaimRow penaltyRow;
                AttachCreditorClaimRow(creditorsList, penalty, payments.name_tax, contact, 3, 4, out penaltyRow, contactDS, ref creditorNo, ref error);
                decimal penaltyRowClaimSumm;
                if (payments.fines.TryGetMoney(out penaltyRowClaimSumm))
                {
                    penaltyRow.claim_sum = penaltyRowClaimSumm;
                }
                else
                {
                    error = true;
                }
                penaltyRow.claim_no = claimNo;
                claimNo++;
            }
            if (error)
            {
                log.AppendLine(GetMessage(number));
            }
        }

        /// <summary>
        /// Creates a claim row in ds, sets its commitment text, resolves or creates the creditor's
        /// contact, and links the claim to a registry row for that contact, queue and part.
        /// ImportSingleContact flags a missing or invalid contact through error, but a contact row
        /// is returned in every case, so the linking always proceeds.
        /// </summary>
        private void AttachCreditorClaimRow(
            IList<CreditorRegistryDS.CreditorRegistryRow> creditorsList,
            CreditorRegistryDS ds,
            string commitment,
            Contact contact,
            byte queueNo,
            byte part,
            out CreditorRegistryDS.CreditorClaimRow creditorRow,
            ContactDS contactDS,
            ref long creditorNo,
            ref bool error)
        {
            creditorRow = CreditorClaimBO.NewCreditorClaimRow(ds);
            ds.CreditorClaim.AddCreditorClaimRow(creditorRow);
            creditorRow.commitment = commitment;
            var contactRow = ImportSingleContact(contact, contactDS, ref error);
            BindingContactInCreditorRegistry(creditorsList, ds, queueNo, part, contactRow.contact_id, creditorRow, ref creditorNo);
        }

        /// <summary>
        /// Links the claim to a creditor registry row for the contact, queue and part. It first
        /// looks for a stored row for this procedure, then for a row created earlier in this run.
        /// Only when neither exists is a new registry row added to ds and recorded in
        /// creditorsList, so later claims of the same creditor find it.
        /// </summary>
        private void BindingContactInCreditorRegistry(IList<CreditorRegistryDS.CreditorRegistryRow> creditorsList, CreditorRegistryDS ds, byte queueNo, byte part, Guid contactId, CreditorRegistryDS.CreditorClaimRow creditorRow, ref long creditorNo)
        {
            var tmpDs = new CreditorRegistryDS();
            CreditorRegistryBO.GetByCreditor(TargetManProc.manproc_id, queueNo, part, contactId, tmpDs);
            var creditorInList =
                creditorsList.Where(c => c.contact_id == contactId && c.queue == queueNo && c.part == part).
                    FirstOrDefault();
            if (tmpDs.CreditorRegistry.Count == 0 && creditorInList == null)
            {
                var creditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(ds);
                creditorRegistryRow.contact_id = contactId;
                creditorRegistryRow.queue = queueNo;
                creditorRegistryRow.part = part;                
                creditorRegistryRow.manproc_id = TargetManProc.manproc_id;

                // A new registry row reuses the creditor number of any row created in this run for
                // the same contact, whatever its queue or part. Otherwise it takes creditorNo and
                // advances it. For example, contact A's principal takes number 7, A's penalty row
                // reuses 7, and the next new contact gets 8.
                var creditor = creditorsList.Where(c => c.contact_id == contactId).FirstOrDefault();
                if (creditor != null)
                {
                    creditorRegistryRow.creditor_no = creditor.creditor_no;
                }
                else
                {
                    creditorRegistryRow.creditor_no = creditorNo;
                    creditorNo++;
                }

                ds.CreditorRegistry.AddCreditorRegistryRow(creditorRegistryRow);
                creditorsList.Add(creditorRegistryRow);

                creditorRow.registry_id = creditorRegistryRow.registry_id;
            }
            else
            {
                // The in-run row is preferred over the stored row when both exist.
                creditorRow.registry_id = creditorInList != null ? creditorInList.registry_id : tmpDs.CreditorRegistry[0].registry_id;
            }
        }

        /// <summary>
        /// Adds one receivable item per monetary obligation owed to the debtor. Its balance and
        /// manager price are the debt plus fines, and the details go into a DebtorsDebtItem JSON
        /// payload marked as unpaid. The item number is the current debtNumber; the caller advances
        /// it.
        /// </summary>
        private void ImportDebtorsDebtMonetary(
            DebtorsMonetary monetary,
            Contact contact,
            ItemListDS ds,
            StringBuilder log,
            int numberInSection,
            ref long debtNumber)
        {
            _log.Info("Импорт записи денежных обязательств " + monetary.content_obligation);
            var item = ItemListBO.NewItemListRow(ds);
            var error = false;
            item.manproc_id = TargetManProc.manproc_id;

            //добавляем группу имущества для описи дебитора
            var targeItemGroup = DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.Receivables);
            item.group_id = targeItemGroup;

            item.item_number = (int)debtNumber;
            item.is_personal = true;

            double valueTmpDouble = 0;
            double balance = 0;
            // Amounts are parsed in the current culture after dots are turned into commas. For
            // example, debt "1000.50" and fines "200" give a balance of 1200.5. A debt that does
            // not parse flags the entry, while fines flag it only when non-empty.
            if (double.TryParse(monetary.liabilities_debt.Replace('.', ','), out valueTmpDouble))
            {
                balance = valueTmpDouble;
            }
            else
            {
                error = true;
            }
            if (double.TryParse(monetary.fines.Replace('.', ','), out valueTmpDouble))
            {
                balance += valueTmpDouble;
            }
            else
            {
                error = error || !string.IsNullOrEmpty(monetary.fines);
            }

            item.price_balance = balance;
            item.price_manager = item.price_balance;
            var itemData = new DebtorsDebtItem
            {
                GroupId = targeItemGroup,
                AccountsReceivableStatus = AccountsReceivableStatuses.NotPayed
            };
            if (contact != null && !string.IsNullOrEmpty(contact.name)) itemData.Name = contact.name;
            if (contact != null && !string.IsNullOrEmpty(contact.inn)) itemData.INN = contact.inn;
            itemData.Price = balance.ToString();
            itemData.PriceByManager = balance.ToString();
            if (!string.IsNullOrEmpty(monetary.content_obligation))
                itemData.ContentOfObligation = monetary.content_obligation;
            if (!string.IsNullOrEmpty(monetary.occurrence_agreement))
                itemData.Foundation = monetary.occurrence_agreement;
            // The foundation is built from the agreement, then " № number", then " от " with the
            // date text exactly as imported. Unlike the creditor claims, the date is not parsed.
            if (!string.IsNullOrEmpty(monetary.occurrence_number))
                itemData.Foundation += " № " + monetary.occurrence_number;
            if (!string.IsNullOrEmpty(monetary.occurrence_date))
                itemData.Foundation += " от " + monetary.occurrence_date;
            itemData.ReportString = itemData.GetReportString();
            item.json = JsonConvert.SerializeObject(itemData);
            item.price_permanent = 0;
            item.price_estimation = 0;
            item.price_sold = 0;
            item.item_sum = 0;
            item.tag = 0;
            ds.ItemList.AddItemListRow(item);
            if (error)
            {
                log.AppendLine(GetMessage(numberInSection));
            }
        }

        private void ImportDebtorsDebtPayments(
            DebtorsPayments payments,
            Contact contact,
            ItemListDS ds,
            StringBuilder log,
            int number,
            ref long debtNumber)
        {
            _log.Info("Импорт записи обязательных платежей: " + payments.name);
            // A receivable payment without a contact is flagged from the start, because the debtor
            // cannot be named.
            var error = contact == null;
            var item = ItemListBO.NewItemListRow(ds);
            item.manproc_id = TargetManProc.manproc_id;

            //добавляем группу имущества для описи дебитора
            var targeItemGroup = DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.Receivables);
            item.group_id = targeItemGroup;

            item.item_number = (int)debtNumber;
            item.is_personal = true;
            double balance;
            // When credited_total does not parse, balance is 0. The payload's Price and
            // PriceByManager then hold "0", and the entry is flagged.
            if (double.TryParse(payments.credited_total.Replace(".", ","), out balance))
            {
                item.price_balance = balance;
            }
            else
            {
                error = true;
            }
            item.price_manager = item.price_balance;
            // Builds a one-line note from the payment name, credited percents and description,
            // leaving out empty parts. These values have no dedicated fields in the payload.
            var comment = string.Format(
                "Импортированные данные: {0} {1} {2}",
                payments.name != string.Empty ? "наименование платежа - " + payments.name : string.Empty,
                payments.credited_percents != string.Empty ? ", проценты суммы к зачету или возврату - " + payments.credited_percents : string.Empty,
                payments.description != string.Empty ? ", примечание - " + payments.description : string.Empty);
            var itemData = new DebtorsDebtItem
            {
                GroupId = targeItemGroup,
                AccountsReceivableStatus = AccountsReceivableStatuses.NotPayed
            };
            if (contact != null && !string.IsNullOrEmpty(contact.name)) itemData.Name = contact.name;
            itemData.Price = balance.ToString();
            itemData.PriceByManager = balance.ToString();
            itemData.ContentOfObligation = payments.name;
            itemData.Description = comment;
            itemData.ReportString = itemData.GetReportString();
            item.json = JsonConvert.SerializeObject(itemData);
            item.price_permanent = 0;
            item.price_estimation = 0;
            item.price_sold = 0;
            item.item_sum = 0;
            item.tag = 0;
            ds.ItemList.AddItemListRow(item);
            if (error)
            {
                log.AppendLine(GetMessage(number));
            }
        }

        /// <summary>
        /// Imports each immovable sub-list in a fixed order: land, houses, apartments, garages,
        /// other. All items go under the immovable property group. Each sub-list has its own
        /// 1-based entry numbers and a sorted message block under its heading. A mortgageeId that
        /// matches no contact makes GetContactById throw.
        /// </summary>
        private void ImportImmovable(ImmovableProperty immovableItems, ItemListDS itemDS, IList<Contact> contactList, ref short lastNumber, StringBuilder log)
        {
            #region Земельный участок
            StringBuilder logType;
            var logLand = new StringBuilder();
            for (var i = 0; i < immovableItems.Land.Count; i++)
            {
                ImportImmovableItem(
                    immovableItems.Land[i],
                    itemDS,
                    DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.ImmovableProperty),
                    GetContactById(contactList, immovableItems.Land[i].mortgageeId),
                    ref lastNumber,
                    logLand,
                    i + 1);
            }
            if (logLand.Length != 0)
            {
                logType = new StringBuilder();
                logType.AppendLine("Земельные участки");
                logType.AppendLine(SortLinesLog(logLand));
                log.Append(logType);
            }
            #endregion

            #region Жилой дом
            var logHome = new StringBuilder();
            for (var i = 0; i < immovableItems.Home.Count; i++)
            {
                ImportImmovableItem(
                    immovableItems.Home[i],
                    itemDS,
                    DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.ImmovableProperty),
                    GetContactById(contactList, immovableItems.Home[i].mortgageeId),
                    ref lastNumber,
                    logHome,
                    i + 1);
            }
            if (logHome.Length != 0)
            {
                logType = new StringBuilder();
                logType.AppendLine("Жилые дома");
                logType.AppendLine(SortLinesLog(logHome));
                log.Append(logType);
            }
            #endregion

            #region Квартиры
            var logAparts = new StringBuilder();
            for (var i = 0; i < immovableItems.Apartments.Count; i++)
            {
                ImportImmovableItem(
                    immovableItems.Apartments[i],
                    itemDS,
                    DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.ImmovableProperty),
                    GetContactById(contactList, immovableItems.Apartments[i].mortgageeId),
                    ref lastNumber,
                    logAparts,
                    i + 1);
            }
            if (logAparts.Length != 0)
            {
                logType = new StringBuilder();
                logType.AppendLine("Квартиры");
                logType.AppendLine(SortLinesLog(logAparts));
                log.Append(logType);
            }
            #endregion

            #region Гаражи
            var logGarage = new StringBuilder();
            for (var i = 0; i < immovableItems.Garages.Count; i++)
            {
                ImportImmovableItem(
                    immovableItems.Garages[i],
                    itemDS,
                    DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.ImmovableProperty),
                    GetContactById(contactList, immovableItems.Garages[i].mortgageeId),
                    ref lastNumber,
                    logGarage,
                    i + 1);
            }
            if (logGarage.Length != 0)
            {
                logType = new StringBuilder();
                logType.AppendLine("Гаражи");
                logType.AppendLine(SortLinesLog(logGarage));
                log.Append(logType);
            }
            #endregion

            #region Иное
            var logOther = new StringBuilder();
            for (var i = 0; i < immovableItems.Other.Count; i++)
            {
                ImportImmovableItem(
                    immovableItems.Other[i],
                    itemDS,
                    DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.ImmovableProperty),
                    GetContactById(contactList, immovableItems.Other[i].mortgageeId),
                    ref lastNumber,
                    logOther,
                    i + 1);
            }
            if (logOther.Length != 0)
            {
                logType = new StringBuilder();
                logType.AppendLine("Иное недвижимое имущество");
                logType.AppendLine(SortLinesLog(logOther));
                log.Append(logType);
            }
            #endregion
        }

        /// <summary>
        /// Adds one inventory row for a piece of real estate. The row's name combines name, area
        /// and address, and its price comes from cost. The full details, the mortgagee taken from
        /// the contact, and the report string go into an ImmovableItem JSON payload. It uses the
        /// current item number and then advances it. The address must be non-null, because its text
        /// is read directly.
        /// </summary>
        private void ImportImmovableItem(ImmovableBase immovable, ItemListDS itemDS, Guid groupId, Contact contact, ref short lastNumber, StringBuilder log, int numberInSecton)
        {
            var targetItem = ItemListBO.NewItemListRow(itemDS);
            var error = false;
            var format = "{0}, {1}, {2}";
            // For example, name "Квартира", area "45" and address text "X" give "Квартира, 45
            // кв.м, X". An empty name flags the entry, but the row is still added.
            targetItem.name = string.Format(format, immovable.name, immovable.area + " кв.м", immovable.address.text);
            if (immovable.name == string.Empty)
            {
                error = true;
            }
            targetItem.manproc_id = TargetManProc.manproc_id;

            targetItem.group_id = groupId;

            targetItem.item_number = lastNumber;
            targetItem.is_personal = true;
            lastNumber++;
            double cost;
            // When cost does not parse, price_balance and price_manager get the out value. Only
            // non-empty text flags the entry.
            if (!immovable.cost.TryGetMoney(out cost))
            {
                error |= immovable.cost != string.Empty;
            }
            targetItem.price_balance = cost;
            targetItem.price_manager = cost;
            var itemData = new ImmovableItem
            {
                Name = immovable.name,
                GroupId = groupId,
                Address = GetAddressForItemIG(immovable.address),
                Price = immovable.cost
            };
            if (!string.IsNullOrEmpty(immovable.purchase_name))
            {
                itemData.PurchaseDocumentName = immovable.purchase_name;
            }
            if (!string.IsNullOrEmpty(immovable.purchase_number))
            {
                itemData.PurchaseDocumentNumber = immovable.purchase_number;
            }
            if (!string.IsNullOrEmpty(immovable.purchase_date))
            {
                itemData.PurchaseDocumentDate = immovable.purchase_date;
            }
            if (!string.IsNullOrEmpty(immovable.area))
            {
                itemData.Area = immovable.area;
            }
            if (!string.IsNullOrEmpty(immovable.cost))
            {
                itemData.PriceByManager = immovable.cost;
            }
            if (!string.IsNullOrEmpty(immovable.description))
            {
                itemData.Description = immovable.description;
            }
            if (!string.IsNullOrEmpty(immovable.ownership))
            {
                itemData.OwnershipAmount = immovable.ownership;
            }
            if (!string.IsNullOrEmpty(immovable.ownership_type))
            {
                itemData.OwnershipType = immovable.ownership_type;
            }
            if (!string.IsNullOrEmpty(immovable.type))
            {
                itemData.ItemType = immovable.type;
            }
            // The report string is taken before the mortgagee is attached. Only the fields set
            // above feed into it.
            itemData.ReportString = itemData.GetReportString();
            itemData.MortgageeItem = GetMortgagee(contact);
            targetItem.json = JsonConvert.SerializeObject(itemData);
            if (!string.IsNullOrEmpty(immovable.description))
            {
                targetItem.comment = immovable.description;
            }
            targetItem.price_permanent = 0;
            targetItem.price_estimation = 0;
            targetItem.price_sold = 0;
            targetItem.item_sum = 0;
            targetItem.tag = 0;
            itemDS.ItemList.AddItemListRow(targetItem);

            if (error)
            {
                log.AppendLine(GetMessage(numberInSecton));
            }
        }

        /// <summary>
        /// Imports each vehicle sub-list in a fixed order: cars, lorries, motorcycles,
        /// agricultural, water, air, other. All items go into the movable property group. The type
        /// label is used both as the row name fallback and as the section heading, and each
        /// sub-list has its own 1-based entry numbers.
        /// </summary>
        private void ImportMovable(MovableProperty movableItems, ItemListDS itemDS, IList<Contact> contactList, ref short lastNumber, StringBuilder log)
        {
            #region Легковой автомобиль
            StringBuilder logVehicleType;
            var logCar = new StringBuilder();
            for (var i = 0; i < movableItems.Cars.Count; i++)
            {
                ImportMovableItem(itemDS, ref lastNumber, logCar, movableItems.Cars[i],
                    GetContactById(contactList, movableItems.Cars[i].mortgageeId), "Легковой автомобиль", i + 1);
            }
            if (logCar.Length != 0)
            {
                logVehicleType = new StringBuilder();
                logVehicleType.AppendLine("Легковой автомобиль");
                logVehicleType.AppendLine(SortLinesLog(logCar));
                log.Append(logVehicleType);
            }
            #endregion
            #region Грузовой автомобиль
            var logLorries = new StringBuilder();
            for (var i = 0; i < movableItems.Lorries.Count; i++)
            {
                ImportMovableItem(itemDS, ref lastNumber, logLorries, movableItems.Lorries[i],
                    GetContactById(contactList, movableItems.Lorries[i].mortgageeId), "Грузовой автомобиль", i + 1);
            }
            if (logLorries.Length != 0)
            {
                logVehicleType = new StringBuilder();
                logVehicleType.AppendLine("Грузовой автомобиль");
                logVehicleType.AppendLine(SortLinesLog(logLorries));
                log.Append(logVehicleType);
            }

            #endregion
            #region Мототранспортное средство
            var logMoto = new StringBuilder();
            for (var i = 0; i < movableItems.Moto.Count; i++)
            {
                ImportMovableItem(itemDS, ref lastNumber, logMoto, movableItems.Moto[i],
                    GetContactById(contactList, movableItems.Moto[i].mortgageeId), "Мототранспортное средство", i + 1);
            }
            if (logMoto.Length != 0)
            {
                logVehicleType = new StringBuilder();
                logVehicleType.AppendLine("Мототранспортное средство");
                logVehicleType.AppendLine(SortLinesLog(logMoto));
                log.Append(logVehicleType);
            }

            #endregion
            #region Сельскохзяйственная техника
            var logAgricultural = new StringBuilder();
            for (var i = 0; i < movableItems.Agricultural.Count; i++)
            {
                ImportMovableItem(itemDS, ref lastNumber, logAgricultural, movableItems.Agricultural[i],
                    GetContactById(contactList, movableItems.Agricultural[i].mortgageeId), "Сельскохозяйственная техника", i + 1);
            }
            if (logAgricultural.Length != 0)
            {
                logVehicleType = new StringBuilder();
                logVehicleType.AppendLine("Сельскохозяйственная техника");
                logVehicleType.AppendLine(SortLinesLog(logAgricultural));
                log.Append(logVehicleType);
            }
            #endregion
            #region Водный транспорт
            var logWater = new StringBuilder();
            for (var i = 0; i < movableItems.Water.Count; i++)
            {
                ImportMovableItem(itemDS, ref lastNumber, logWater, movableItems.Water[i],
                    GetContactById(contactList, movableItems.Water[i].mortgageeId), "Водный транспорт", i + 1);
            }
            if (logWater.Length != 0)
            {
                logVehicleType = new StringBuilder();
                logVehicleType.AppendLine("Водный транспорт");
                logVehicleType.AppendLine(SortLinesLog(logWater));
                log.Append(logVehicleType);
            }
            #endregion
            #region Воздушный транспорт
            var logAir = new StringBuilder();
            for (var i = 0; i < movableItems.Air.Count; i++)
            {
                ImportMovableItem(itemDS, ref lastNumber, logAir, movableItems.Air[i],
                    GetContactById(contactList, movableItems.Air[i].mortgageeId), "Воздушный транспорт", i + 1);
            }
            if (logAir.Length != 0)
            {
                logVehicleType = new StringBuilder();
                logVehicleType.AppendLine("Воздушный транспорт");
                logVehicleType.AppendLine(SortLinesLog(logAir));
                log.Append(logVehicleType);
            }
            #endregion
            #region Иные транспортные средства
            var logOther = new StringBuilder();
            for (var i = 0; i < movableItems.Other.Count; i++)
            {
                ImportMovableItem(itemDS, ref lastNumber, logOther, movableItems.Other[i],
                    GetContactById(contactList, movableItems.Other[i].mortgageeId), "Иное транспортное средство", i + 1);
            }
            if (logOther.Length != 0)
            {
                logVehicleType = new StringBuilder();
                logVehicleType.AppendLine("Иное транспортное средство");
                logVehicleType.AppendLine(SortLinesLog(logOther));
                log.Append(logVehicleType);
            }
            #endregion
        }

        /// <summary>
        /// Adds one inventory row for a vehicle. The row's name is the vehicle name, or the type
        /// label when the name is empty. Year, cost and description go onto the row, and the rest
        /// of the details go into a MovableItem JSON payload.
        /// </summary>
        private void ImportMovableItem(ItemListDS itemDS, ref short lastNumber, StringBuilder log, MovableBase movable, Contact contact, String typeName, int numberInSection)
        {
            var error = false;
            var targetItem = ItemListBO.NewItemListRow(itemDS);
            targetItem.name = !string.IsNullOrEmpty(movable.name) ? movable.name : typeName;

            var groupId = DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.MovableProperty);

            targetItem.manproc_id = TargetManProc.manproc_id;

            targetItem.group_id = groupId;

            targetItem.item_number = lastNumber;
            targetItem.is_personal = true;
            var itemData = new MovableItem
            {
                Name = movable.name,
                GroupId = groupId
            };
            if (!string.IsNullOrEmpty(movable.type))
            {
                itemData.ItemType = movable.type;
            }
            itemData.Address = GetAddressForItemIG(movable.address);
            if (!string.IsNullOrEmpty(movable.cost))
            {
                itemData.PriceByManager = movable.cost;
            }
            if (!string.IsNullOrEmpty(movable.year))
            {
                itemData.MadeYear = movable.year;
            }
            if (!string.IsNullOrEmpty(movable.identification_number))
            {
                itemData.VehicleNumber = movable.identification_number;
            }
            if (!string.IsNullOrEmpty(movable.model))
            {
                itemData.VehicleModel = movable.model;
            }
            if (!string.IsNullOrEmpty(movable.description))
            {
                itemData.Description = movable.description;
            }
            if (!string.IsNullOrEmpty(movable.ownership))
            {
                itemData.OwnershipAmount = movable.ownership;
            }
            if (!string.IsNullOrEmpty(movable.ownership_type))
            {
                itemData.OwnershipType = movable.ownership_type;
            }
            itemData.MortgageeItem = GetMortgagee(contact);
            itemData.ReportString = itemData.GetReportString();

            lastNumber++;
            // The year must be exactly four digits to be stored in made_year. An empty or
            // malformed year flags the entry.
            var regex = new Regex(@"^\d{4}$");
            if (regex.IsMatch(movable.year))
            {
                targetItem.made_year = short.Parse(movable.year);
            }
            else
            {
                error = true;
            }

            targetItem.price_balance = 0;
            double cost;
            // The cost is parsed in the current culture after dots become commas. An unparseable
            // cost leaves price_balance at 0 and flags the entry only when the cost text is
            // non-empty.
            if (double.TryParse(movable.cost.Replace('.', ','), out cost))
            {
                targetItem.price_balance = cost;
            }
            else
            {
                error = error || !string.IsNullOrEmpty(movable.cost);
            }

            targetItem.price_manager = targetItem.price_balance;
            // The description is appended to any existing comment behind a fixed prefix, even when
            // it is empty.
            targetItem.comment += "Импортированные данные: примечание - " + movable.description;

            targetItem.price_permanent = 0;
            targetItem.price_estimation = 0;
            targetItem.price_sold = 0;
            targetItem.item_sum = 0;
            targetItem.json = JsonConvert.SerializeObject(itemData);
            targetItem.tag = 0;
            itemDS.ItemList.AddItemListRow(targetItem);
            if (error)
            {
                log.AppendLine(GetMessage(numberInSection));
            }
        }

        /// <summary>
        /// Maps an imported address onto a new AddressEng, copying the full text, house, building,
        /// flat and each named part that is present. For a null address, an empty AddressEng is
        /// returned. Town is set to empty strings when it is missing.
        /// </summary>
        private AddressEng GetAddressForItemIG(Serialization.Address address)
        {
            var newAddress = new AddressEng();
            if (address != null)
            {
                newAddress.FullAddress = address.text;
                newAddress.FlatNumber = address.FlatNumber;
                newAddress.KorpusNumber = address.KorpusNumber;
                newAddress.HouseNumber = address.HouseNumber;
                if (address.Street != null)
                {
                    newAddress.Street.Id = address.Street.id;
                    newAddress.Street.Text = address.Street.text;
                }
                if (address.Area != null)
                {
                    newAddress.Area.Id = address.Area.id;
                    newAddress.Area.Text = address.Area.text;
                }
                if (address.City != null)
                {
                    newAddress.City.Id = address.City.id;
                    newAddress.City.Text = address.City.text;
                }
                if (address.Region != null)
                {
                    // The region id is the code from CodeByRegion. When no code is found, it falls
                    // back to the region text, so Id is never left empty when a region is given.
                    newAddress.Region.Id = RegionAddressHelper.CodeByRegion(address.Region.text);
                    if (string.IsNullOrEmpty(newAddress.Region.Id))
                    {
                        newAddress.Region.Id = address?.Region?.text ?? string.Empty;
                    }
                    newAddress.Region.Text = address.Region.text;
                }
                if (address.Country != null)
                {
                    newAddress.Country.Id = address.Country.id;
                    newAddress.Country.Text = address.Country.text;
                }
                newAddress.Town.Id = address?.Town?.id ?? string.Empty;
                newAddress.Town.Text = address?.Town?.text ?? string.Empty;
            }
            return newAddress;
        }

        /// <summary>
        /// Builds the mortgagee block for an item's payload from the imported contact: name, INN,
        /// address parts and agreement, each only when present. A null contact gives an empty
        /// MortgageeItem with no Address object. A contact without an address gets an empty
        /// MortgageeAddress.
        /// </summary>
        private MortgageeItem GetMortgagee(Contact contact)
        {
            MortgageeItem mortgagee = new MortgageeItem();
            if (contact != null)
            {
                if (!string.IsNullOrEmpty(contact.name))
                {
                    mortgagee.Name = contact.name;
                }
                if (!string.IsNullOrEmpty(contact.inn))
                {
                    mortgagee.Inn = contact.inn;
                }
                mortgagee.Address = new MortgageeAddress();
                if (contact.address != null)
                {
                    var address = contact.address;
                    if (address.Region != null)
                    {
                        mortgagee.Address.Регион = address.Region.text;
                    }
                    if (address.Town != null)
                    {
                        mortgagee.Address.Район = address.Town.text;
                    }
                    if (address.City != null)
                    {
                        mortgagee.Address.Город = address.City.text;
                    }
                    if (address.Street != null)
                    {
                        mortgagee.Address.Улица = address.Street.text;
                    }
                    if (!string.IsNullOrEmpty(address.HouseNumber))
                    {
                        mortgagee.Address.Дом = address.HouseNumber;
                    }
                    if (!string.IsNullOrEmpty(address.KorpusNumber))
                    {
                        mortgagee.Address.Корпус = address.KorpusNumber;
                    }
                    if (!string.IsNullOrEmpty(address.FlatNumber))
                    {
                        mortgagee.Address.Квартира = address.FlatNumber;
                    }
                    if (!string.IsNullOrEmpty(address.text))
                    {
                        mortgagee.Address.полныйАдрес = address.text;
                    }
                }
                if (!string.IsNullOrEmpty(contact.agreement))
                {
                    mortgagee.Agreement = contact.agreement;
                }
            }
            return mortgagee;
        }

        /// <summary>
        /// Adds one inventory row in the cash group per bank account. Its item_sum and manager
        /// price are the balance, while its balance price is 0. Each row is linked to a new or
        /// existing debtor account through its bank field, and it carries an AccountItem JSON
        /// payload. An entry is flagged when its bank name or account number is empty, its balance
        /// is non-empty but unparseable, or its bank contact data fails validation.
        /// </summary>
        private void ImportAccounts(IList<Serialization.Accounts> accountses,
            ItemListDS itemDS,
            ContactDS contactDS,
            DeptorAccountDS deptorAccountDS,
            ref short lastNumber,
            StringBuilder log)
        {
            // cnt turns into the 1-based position: the first pass sets it from IndexOf, and later
            // passes add 1. For example, three accounts give 1, 2 and 3.
            var cnt = -1;
            foreach (var accounts in accountses)
            {
                var error = false;
                var targetItem = ItemListBO.NewItemListRow(itemDS);
                if (accounts.name == string.Empty || accounts.account_number == string.Empty)
                {
                    error = true;
                }
                // The row name is "<bank> р/с <account number>". The same text is passed into the
                // payload builder as its last argument.
                var name = string.Format("{0} р/с {1}", accounts.name, accounts.account_number);
                targetItem.name = name;

                targetItem.manproc_id = TargetManProc.manproc_id;

                var groupId = DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.Cash);
                targetItem.group_id = groupId;

                targetItem.item_number = lastNumber++;
                targetItem.is_personal = true;
                targetItem.type6 = (short)EquityItemLists.Account;
                targetItem.valuta = accounts.valuta;
                double balance;
                if (double.TryParse(accounts.balance.Replace('.', ','), out balance))
                {
                    targetItem.item_sum = balance;
                }
                else
                {
                    error |= accounts.balance != string.Empty;
                    targetItem.item_sum = 0;
                }
                targetItem.price_manager = targetItem.item_sum;
                // Reuses the debtor's stored account with the same number and bank name, or adds a
                // new one. The returned id is what both the row and the payload store.
                var bankId = CreateDeptorAccount(accounts, ref error, contactDS, deptorAccountDS);
                targetItem.bank = bankId;
                var itemData = GetAccountItemModel(0, accounts, bankId, groupId, name);
                var comment = "Импортированные данные: {0} {1}";
                targetItem.comment += string.Format(
                    comment,
                    accounts.date_opening != string.Empty ? "дата открытия счета - " + accounts.date_opening : string.Empty,
                    accounts.description != string.Empty ? ", примечание - " + accounts.description : string.Empty);

                targetItem.price_balance = 0;
                targetItem.price_permanent = 0;
                targetItem.price_estimation = 0;
                targetItem.price_sold = 0;
                targetItem.tag = 0;
                targetItem.json = JsonConvert.SerializeObject(itemData);
                itemDS.ItemList.AddItemListRow(targetItem);
                cnt = cnt == -1 ? accountses.IndexOf(accounts) + 1 : cnt + 1;
                if (error)
                {
                    log.AppendLine(GetMessage(cnt));
                }
            }
        }

        /// <summary>
        /// Builds the AccountItem payload for an imported bank account. type becomes
        /// AccountItemSubGroup; only subgroup 0 records the linked debtor account id.
        /// ImportAccounts always passes 0.
        /// </summary>
        private AccountItem GetAccountItemModel(int type, Serialization.Accounts accounts, Guid deptorAccountId, Guid groupId, string reportString)
        {
            var itemData = new AccountItem();
            if (!string.IsNullOrEmpty(accounts.name))
            {
                itemData.Name = accounts.name;
            }
            itemData.Balance = accounts.balance;
            itemData.Address = GetAddressForItemIG(accounts.address);
            itemData.AccountItemSubGroup = type;
            itemData.AccountNumber = accounts.account_number;
            itemData.ReportString = itemData.GetReportString();
            itemData.GroupId = groupId;
            itemData.CurrencyName = accounts.valuta;
            if (!string.IsNullOrEmpty(accounts.description))
            {
                itemData.Description = accounts.description;
            }
            if (type == 0)
            {
                itemData.DebtorAccountId = deptorAccountId;
            }
            if (!string.IsNullOrEmpty(accounts.date_opening))
            {
                itemData.DateOpening = accounts.date_opening;
            }
            return itemData;
        }

        /// <summary>
        /// Adds one inventory row in the shares group per participation in a company. The row's
        /// name is built from the capital type and the legal form, both declined into Russian
        /// grammatical cases, plus the company name and address. The remaining fields go into a
        /// one-line comment and a SharesItem JSON payload. The address must be non-null, because
        /// its text is read directly.
        /// </summary>
        private void ImportShares(IList<Serialization.Shares> shareses, ItemListDS itemDS, ref short lastNumber, StringBuilder log)
        {
            var cnt = -1;
            foreach (var shares in shareses)
            {
                var error = false;
                var targetItem = ItemListBO.NewItemListRow(itemDS);
                string[] forms = new[]
                {
                    "Акционерное общество",
                    "Публичное акционерное общество",
                    "Общество с ограниченной ответственностью",
                    "Полное товарищество",
                    "Товарищество на вере",
                    "Крестьянское (фермерское) хозяйство",
                    "Производственный кооператив",
                    "Хозяйственное партнерство"
                };
                if (shares.name == string.Empty || shares.address.text == string.Empty)
                {
                    error = true;
                }
                // Declension of the capital word into the accusative case is done by the
                // GetTextToPadezh extension from the declension library.
                string capital = string.IsNullOrEmpty(shares.capital) ? string.Empty : shares.capital.GetTextToPadezh(Declension::Padezh.Accusative);
                // form_incorporation is an integer index from 0 to 7 into forms; non-empty text that is
                // not a number flags the entry.
                string formIncorporation = string.Empty;
                int formIndex;
                if (int.TryParse(shares.form_incorporation, out formIndex))
                {
                    formIncorporation = forms[formIndex].GetTextToPadezh(Declension::Padezh.Genitive);
                }
                else
                {
                    error = error || !string.IsNullOrEmpty(shares.form_incorporation);
                }
                // For example, capital text C, legal form index 2, name N and address text X give
                // "Доля в <C accusative> <form 2 genitive> N (X)". Unknown parts are left as empty
                // gaps.
                targetItem.name = string.Format("Доля в {0} {1} {2} ({3})", capital, formIncorporation, shares.name, shares.address.text);
                targetItem.manproc_id = TargetManProc.manproc_id;
                var groupId = DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.Shares);
                targetItem.group_id = groupId;

                targetItem.item_number = lastNumber;
                targetItem.is_personal = true;
                lastNumber++;
                var comment = "Импортированные данные: {0} {1} {2} {3} {4} {5} {6} {7}";
                targetItem.comment += string.Format(
                    comment,
                    shares.capital_sum != string.Empty ? shares.capital.GetTextToPadezh(Declension::Padezh.Genitive) + " - " + shares.capital_sum : string.Empty,
                    shares.proportion_portion != string.Empty ? ", доля участия - " + shares.proportion_portion : string.Empty,
                    shares.proportion_nominal != string.Empty ? ", номинальная стоимость - " + shares.proportion_nominal : string.Empty,
                    shares.proportion_stock != string.Empty ? ", количество акций - " + shares.proportion_stock : string.Empty,
                    shares.participation_agreement != string.Empty ? ", договор/акт - " + shares.participation_agreement : string.Empty,
                    shares.participation_date != string.Empty ? ", дата - " + shares.participation_date : string.Empty,
                    shares.participation_number != string.Empty ? ", номер - " + shares.participation_number : string.Empty,
                    shares.description != string.Empty ? ", примечание - " + shares.description : string.Empty);
                double capitalSummD = 0d;
                targetItem.item_sum = 0;
                // A capital sum that does not parse leaves item_sum and both prices at 0 without
                // flagging the entry.
                if (double.TryParse(shares.capital_sum.Replace('.', ','), out capitalSummD))
                {
                    targetItem.item_sum = capitalSummD;
                }
                targetItem.price_balance = capitalSummD;
                targetItem.price_manager = capitalSummD;
                targetItem.price_permanent = 0;
                targetItem.price_estimation = 0;
                targetItem.price_sold = 0;
                targetItem.tag = 0;

                var itemData = new SharesItem
                {
                    GroupId = groupId
                };
                if (!string.IsNullOrEmpty(shares.capital_sum))
                {
                    itemData.Price = itemData.CapitalSum = shares.capital_sum;
                }
                if (!string.IsNullOrEmpty(shares.description))
                {
                    itemData.Description = shares.description;
                }
                if (!string.IsNullOrEmpty(shares.proportion_nominal))
                {
                    itemData.ProportionNominal = shares.proportion_nominal;
                }
                if (!string.IsNullOrEmpty(shares.proportion_portion))
                {
                    itemData.ProportionPortion = shares.proportion_portion;
                }
                if (!string.IsNullOrEmpty(shares.proportion_stock))
                {
                    itemData.ProportionStock = shares.proportion_stock;
                }
                if (!string.IsNullOrEmpty(shares.name))
                {
                    itemData.Name = itemData.ShortName = shares.name;
                }
                if (!string.IsNullOrEmpty(shares.form_incorporation))
                {
                    itemData.FormIncorporation = shares.form_incorporation;
                }
                if (!string.IsNullOrEmpty(shares.participation_date))
                {
                    itemData.DocumentDate = shares.participation_date;
                }
                if (!string.IsNullOrEmpty(shares.participation_number))
                {
                    itemData.DocumentNumber = shares.participation_number;
                }
                if (!string.IsNullOrEmpty(shares.description))
                {
                    itemData.Description = shares.description;
                }
                itemData.Address = GetAddressForItemIG(shares.address);
                itemData.ReportString = itemData.GetReportString();
                targetItem.json = JsonConvert.SerializeObject(itemData);
                itemDS.ItemList.AddItemListRow(targetItem);
                cnt = cnt == -1 ? shareses.IndexOf(shares) + 1 : cnt + 1;
                if (error)
                {
                    log.AppendLine(GetMessage(cnt));
                }
            }
        }

        /// <summary>
        /// Adds one inventory row in the other securities group per security. Its name is the
        /// security name plus the issuer in the genitive case, and its quantity is the count. Its
        /// unit is "шт.", and the full details go into an OtherSecuritiesItem JSON payload. An
        /// empty list adds nothing.
        /// </summary>
        private void ImportOtherSecurities(IList<Serialization.OtherSecurities> otherSecuritieses, ItemListDS itemDS, ItemGroupDS groupDS,
            IList<Contact> contactList, ref short lastNumber, StringBuilder log)
        {
            if (otherSecuritieses.Any())
            {
                var cnt = -1;
                foreach (var otherSecurities in otherSecuritieses)
                {
                    var targetItem = ItemListBO.NewItemListRow(itemDS);
                    // An empty issuer flags the entry.
                    var error = otherSecurities.person_released_security == string.Empty;
                    targetItem.name = otherSecurities.name + " " +
                        otherSecurities.person_released_security.GetTextToPadezh(Declension::Padezh.Genitive);
                    targetItem.manproc_id = TargetManProc.manproc_id;
                    var groupId = DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.OtherSecurities);
                    targetItem.group_id = groupId;
                    targetItem.item_number = lastNumber;
                    targetItem.is_personal = true;
                    lastNumber++;
                    double varCheckParse;
                    // Both the total cost and the count must parse, after dots become commas, or
                    // the entry is flagged, even when the text is empty.
                    if (double.TryParse(otherSecurities.total_cost.Replace('.', ','), out varCheckParse))
                    {
                        targetItem.price_balance = varCheckParse;
                        targetItem.price_manager = varCheckParse;
                    }
                    else
                    {
                        error = true;
                    }
                    if (double.TryParse(otherSecurities.total.Replace('.', ','), out varCheckParse))
                    {
                        targetItem.quantity = varCheckParse;
                    }
                    else
                    {
                        error = true;
                    }
                    targetItem.valuta = "шт.";
                    targetItem.comment = targetItem.comment + ("Импортированные данные:" +
                                                               (otherSecurities.nominal != string.Empty ? " номинальная величина обязательства - " + otherSecurities.nominal : string.Empty) +
                                                               (otherSecurities.description != string.Empty ? ", примечание - " + otherSecurities.description : string.Empty));
                    targetItem.item_sum = 0;
                    targetItem.price_permanent = 0;
                    targetItem.price_estimation = 0;
                    targetItem.price_sold = 0;
                    targetItem.tag = 0;
                    var itemData = new OtherSecuritiesItem
                    {
                        GroupId = groupId
                    };
                    if (!string.IsNullOrEmpty(otherSecurities.name))
                    {
                        itemData.Name = otherSecurities.name;
                    }
                    if (!string.IsNullOrEmpty(otherSecurities.description))
                    {
                        itemData.Description = otherSecurities.description;
                    }
                    var address = string.Empty;
                    if (otherSecurities.address != null)
                    {
                        address = otherSecurities.address.text;
                    }
                    // A location address is appended to the description on its own line, so the
                    // location appears in the text as well as in the structured Address.
                    if (!string.IsNullOrEmpty(address))
                    {
                        if (!string.IsNullOrEmpty(itemData.Description)) itemData.Description += "\n";
                        itemData.Description += "место нахождения: " + address;
                    }
                    itemData.Address = GetAddressForItemIG(otherSecurities.address);
                    if (!string.IsNullOrEmpty(otherSecurities.nominal))
                    {
                        itemData.Nominal = otherSecurities.nominal;
                    }
                    if (!string.IsNullOrEmpty(otherSecurities.person_released_security))
                    {
                        itemData.PersonReleasedSecurity = otherSecurities.person_released_security;
                    }
                    if (!string.IsNullOrEmpty(otherSecurities.total_cost))
                    {
                        itemData.Price = otherSecurities.total_cost;
                    }
                    if (!string.IsNullOrEmpty(otherSecurities.total))
                    {
                        itemData.Total = otherSecurities.total;
                    }
                    itemData.ReportString = itemData.GetReportString();
                    targetItem.json = JsonConvert.SerializeObject(itemData);
                    itemDS.ItemList.AddItemListRow(targetItem);
                    cnt = cnt == -1 ? otherSecuritieses.IndexOf(otherSecurities) + 1 : cnt + 1;
                    if (error)
                    {
                        log.AppendLine(GetMessage(cnt));
                    }
                }
            }
        }

        /// <summary>
        /// Imports cash funds first, each as a cash-group row, then four valuable-property lists
        /// through ImportOthersCashItems with type codes "0" to "3": jewelry, art, professional
        /// items, other. Numbering continues across all of them. The error flag is declared once
        /// for the whole method.
        /// </summary>
        private void ImportCash(Serialization.Cash cashItems, ItemListDS itemDS, ItemGroupDS groupDS,
            IList<Contact> contactList, ref short lastNumber, StringBuilder log)
        {
            var error = false;
            // Each fund entry gets its own log buffer. The heading "Наличные денежные средства" is
            // therefore written once per flagged fund entry, not once for the section.
            for (var i = 0; i < cashItems.Fund.Count; i++)
            {
                var cash = cashItems.Fund[i];
                var item = ItemListBO.NewItemListRow(itemDS);
                var log2 = new StringBuilder();
                ImportCashMoney(item, cash, ref lastNumber, ref error);
                ImportEndCash(itemDS, log2, cash, item, cashItems.Fund.Cast<CashBase>().ToList(), i, error);
                if (log2.Length != 0)
                {
                    log.AppendLine("Наличные денежные средства");
                    log.AppendLine(SortLinesLog(log2));
                }
            }
            const string nameGroupOtherCash = "Ценное имущество";
            var log3 = new StringBuilder();
            ImportOthersCashItems(cashItems.Jewelry.Cast<CashBase>().ToList(), itemDS, "0", contactList, ref lastNumber,
                log3, nameGroupOtherCash, error);
            if (log3.Length != 0)
            {
                log.AppendLine("Драгоценности, в том числе ювелирные украшения, и другие предметы роскоши");
                log.AppendLine(SortLinesLog(log3));
            }
            var log4 = new StringBuilder();
            ImportOthersCashItems(cashItems.Art.Cast<CashBase>().ToList(), itemDS, "1", contactList, ref lastNumber,
                log4, nameGroupOtherCash, error);
            if (log4.Length != 0)
            {
                log.AppendLine("Предметы искусства");
                log.AppendLine(SortLinesLog(log4));
            }
            var log5 = new StringBuilder();
            ImportOthersCashItems(cashItems.Professional.Cast<CashBase>().ToList(), itemDS, "2", contactList,
                ref lastNumber, log5, nameGroupOtherCash, error);
            if (log5.Length != 0)
            {
                log.AppendLine("Имущество, необходимое для профессиональных занятий");
                log.AppendLine(SortLinesLog(log5));
            }

            var log6 = new StringBuilder();

            ImportOthersCashItems(cashItems.Other.Cast<CashBase>().ToList(), itemDS, "3", contactList,
                ref lastNumber, log6, nameGroupOtherCash, error);

            if (log6.Length != 0)
            {
                log.AppendLine("Иное ценное имущество");
                log.AppendLine(SortLinesLog(log6));
            }
        }

        /// <summary>
        /// Imports one valuable-property list into the valuable property group. For each entry it
        /// looks up the mortgagee, fills a new row with ImportCashOther, then adds the row and logs
        /// it through ImportEndCash. type is stored as the payload's ItemType.
        /// </summary>
        private void ImportOthersCashItems(IList<CashBase> cashItems,
            ItemListDS itemDS,
            string type,
            IList<Contact> contactList,
            ref short lastNumber,
            StringBuilder log,
            string groupOtherCashName,
            bool error)
        {
            var groupId = DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.ValuableProperty);
            for (var i = 0; i < cashItems.Count; i++)
            {
                var cash = cashItems[i];
                var contact = GetContactById(contactList, cash.mortgageeId);
                var item = ItemListBO.NewItemListRow(itemDS);
                ImportCashOther(item, cash, groupId, type, contact, ref lastNumber, ref error);
                ImportEndCash(itemDS, log, cash, item, cashItems, i, error);
            }
        }

        /// <summary>
        /// Finishes a cash or valuable row. It appends the location and description to the comment,
        /// adds the row to the dataset, and logs the entry by its 1-based number when error is set.
        /// Rows prepared by ImportCashMoney and ImportCashOther are added to the dataset only here.
        /// </summary>
        private void ImportEndCash(ItemListDS itemDS, StringBuilder log, CashBase cash, ItemListDS.ItemListRow item,
            IList<CashBase> cashItems, int numberInSection, bool error)
        {
            const string format = "{0} {1} {2} {3}";
            // location_type is parsed as an integer and throws on non-numeric text. Type 0 uses
            // the address text, which must be non-null. Any other type lists the credit
            // institution, agreement, number and date, leaving out empty parts.
            var cashAdress = int.Parse(cash.location_type) == 0 ? cash.address.text : string.Format(format,
                cash.location_credit_institution != string.Empty ? " наименование кредитной организации - " + cash.location_credit_institution : string.Empty,
                cash.location_agreement != string.Empty ? ", договор - " + cash.location_agreement : string.Empty,
                cash.location_number != string.Empty ? ", номер - " + cash.location_number : string.Empty,
                cash.location_date != string.Empty ? ", дата - " + cash.location_date : string.Empty);
            item.comment = item.comment + ("Импортированные данные:" +
                                           (cashAdress != string.Empty ? " место нахождения/место хранения - " + cashAdress : string.Empty) +
                                           (cash.description != string.Empty ? ", примечание - " + cash.description : string.Empty));
            itemDS.ItemList.AddItemListRow(item);
            // Callers pass the zero-based index, which is never -1, so this always yields index +
            // 1. For example, index 0 is logged as entry 1.
            numberInSection = numberInSection == -1 ? cashItems.IndexOf(cash) + 1 : numberInSection + 1;
            if (error)
            {
                log.AppendLine(GetMessage(numberInSection));
            }
        }

        /// <summary>
        /// Fills, but does not add, a cash-group row for a fund of cash. The amount goes to
        /// item_sum and the manager price, while the balance price is 0. An AccountItem payload
        /// with subgroup 1 is written. The item number is the current counter value, which is then
        /// advanced.
        /// </summary>
        private void ImportCashMoney(ItemListDS.ItemListRow item, CashFund cash, ref short lastNumber, ref bool error)
        {
            item.manproc_id = TargetManProc.manproc_id;
            Guid targetItemGroup = DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.Cash);
            item.group_id = targetItemGroup;
            item.type6 = (short)EquityItemLists.Cash;
            item.item_number = lastNumber++;
            item.is_personal = true;
            item.name = cash.name;
            double cashCost;
            // When the amount does not parse, the out value becomes the manager price. Only
            // non-empty text flags the entry.
            if (cash.cost_sum.TryGetMoney(out cashCost))
            {
                item.item_sum = cashCost;
            }
            else
            {
                error |= cash.cost_sum != string.Empty;
                item.item_sum = 0;
            }
            item.price_manager = cashCost;
            item.price_balance = 0;
            item.price_permanent = 0;
            item.price_estimation = 0;
            item.price_sold = 0;
            var itemData = new AccountItem();
            itemData.GroupId = targetItemGroup;
            itemData.Name = cash.name;
            itemData.Description = cash.description;
            itemData.AccountItemSubGroup = 1;
            itemData.Balance = cash.cost_sum;
            itemData.ReportString = itemData.GetReportString();
            item.json = JsonConvert.SerializeObject(itemData);
            item.tag = 0;
        }

        /// <summary>
        /// Fills, but does not add, a row for a valuable item. It uses the given group, the next
        /// item number and the cost as both prices. It also writes a ValueableItem payload that
        /// includes the storage place and the mortgagee. An empty name flags the entry.
        /// </summary>
        private void ImportCashOther(ItemListDS.ItemListRow item, CashBase cash, Guid groupId, string type,
            Contact contact, ref short lastNumber, ref bool error)
        {
            item.manproc_id = TargetManProc.manproc_id;
            item.group_id = groupId;
            item.item_number = lastNumber++;
            item.is_personal = true;
            if (cash.name == string.Empty)
            {
                error = true;
            }
            item.name = cash.name;
            double cost;
            if (double.TryParse(cash.cost_sum.Replace('.', ','), out cost))
            {
                item.price_balance = cost;
            }
            else
            {
                error = error || cash.cost_sum != string.Empty;
                item.price_balance = 0;
            }
            item.price_manager = item.price_balance;
            item.item_sum = 0;
            item.price_permanent = 0;
            item.price_estimation = 0;
            item.price_sold = 0;
            var itemData = new ValueableItem();
            // Location type "0" means an address, which is stored as both Address and
            // StorageAddress. Any other value is treated as a bank deposit box described by its
            // institution and requisites.
            if (cash.location_type == "0")
            {
                itemData.StorageType = ValueableStorageType.Address;
                itemData.Address = GetAddressForItemIG(cash.address);
                itemData.StorageAddress = GetAddressForItemIG(cash.address);
            }
            else
            {
                itemData.StorageType = ValueableStorageType.BankDepositBox;
                if (!string.IsNullOrEmpty(cash.location_credit_institution))
                {
                    itemData.StorageCreditInstitution = cash.location_credit_institution;
                }
                // The requisites read agreement, then " от date", then " № number". For example,
                // agreement A, date D and number 9 give "A от D № 9".
                if (!string.IsNullOrEmpty(cash.location_agreement))
                {
                    itemData.StorageRequisitet = cash.location_agreement;
                }
                if (!string.IsNullOrEmpty(cash.location_date))
                {
                    itemData.StorageRequisitet += " от " + cash.location_date;
                }
                if (!string.IsNullOrEmpty(cash.location_number))
                {
                    itemData.StorageRequisitet += " № " + cash.location_number;
                }
            }
            itemData.GroupId = groupId;
            itemData.PriceByManager = cash.cost_sum;
            itemData.Name = cash.name;
            itemData.ItemType = type;
            itemData.Description = cash.description;
            itemData.MortgageeItem = GetMortgagee(contact);
            itemData.ReportString = itemData.GetReportString();
            item.json = JsonConvert.SerializeObject(itemData);
            item.tag = 0;
        }

        /// <summary>
        /// Returns the id of the debtor account for an imported bank account. It reuses a stored
        /// account whose number and bank name both match. Otherwise it adds a new account row to
        /// deptorAccountDS, linked to a bank contact found by name or newly created in contactDS. A
        /// new bank contact needs a nine-digit BIK and a twenty-digit account number, or the entry
        /// is flagged.
        /// </summary>
        private Guid CreateDeptorAccount(
            Serialization.Accounts accounts,
            ref bool error,
            ContactDS contactDS,
            DeptorAccountDS deptorAccountDS)
        {
            var ds = DeptorAccountBO.GetByDeptorId(TargetManProc.deptor_id);
            // Only accounts already stored for the debtor are searched. Accounts added earlier in
            // this run are not considered here.
            var temp = ds.DeptorAccount.Where(r => r.account == accounts.account_number && r.bank_fullname == accounts.name).FirstOrDefault();
            if (temp != null)
            {
                return temp.deptor_account_id;
            }
            var row = DeptorAccountBO.NewDeptorAccountRow(deptorAccountDS);
            deptorAccountDS.DeptorAccount.AddDeptorAccountRow(row);
            row.deptor_id = TargetManProc.deptor_id;
            row.account = accounts.account_number;
            // The new account is active only when none of the debtor's stored accounts, nor any added
            // earlier in this same run, is active.
            row.is_active = !ds.DeptorAccount.Cast<DeptorAccountDS.DeptorAccountRow>().Any(row1 => !row1.Isis_activeNull() && row1.is_active)
                && !deptorAccountDS.DeptorAccount.Cast<DeptorAccountDS.DeptorAccountRow>().Any(row1 => row1 != row && !row1.Isis_activeNull() && row1.is_active);
            row.account_form = accounts.type;
            row.account_type = 0;
            // A bank contact is looked up by exact name and bank type. Only when none is found is
            // a new one built here.
            var tempDs = ContactBO.GetContactByNameByType(accounts.name, DBCommon.ContactType.Bank);
            if (tempDs == null)
            {
                var cRow = ContactBO.NewContactRow(contactDS);
                cRow.ContactFullName = accounts.name;
                cRow.lastname = accounts.name;
                cRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank);
                // The new bank contact keeps the BIK in firstname and the account number in
                // middlename, and only when each matches its digit pattern.
                var regex = new Regex(@"^\d{9}$");
                if (regex.IsMatch(accounts.account_bik))
                {
                    cRow.firstname = accounts.account_bik;
                }
                else
                {
                    error = true;
                }
                regex = new Regex(@"^\d{20}$");
                if (regex.IsMatch(accounts.account_number))
                {
                    cRow.middlename = accounts.account_number;
                }
                else
                {
                    error = true;
                }
                cRow.contact_id = Guid.NewGuid();
                // The contact's address is the street text alone, while region and city fill their
                // own fields. accounts.address must be non-null here.
                var addrAddress = accounts.address.Street != null ? accounts.address.Street.text : string.Empty;
                cRow.a_address2 = cRow.a_address = addrAddress;
                var addrregion1 = string.Empty;
                if (accounts.address.Region != null)
                {
                    addrregion1 = accounts.address.Region.text;
                }
                cRow.region2 = cRow.region1 = addrregion1;
                var addrcity = accounts.address.City != null ? accounts.address.City.text : string.Empty;
                cRow.city2 = cRow.city = addrcity;
                contactDS.Contact.AddContactRow(cRow);
                row.account_contact_id = cRow.contact_id;
            }
            else
            {
                row.account_contact_id = tempDs.Contact[0].contact_id;
            }
            row.bank_fullname = accounts.name;
            row.is_close = false;
            return row.deptor_account_id;
        }

        /// <summary>
        /// Builds a street line from the street, house, building and flat. For example, street "S",
        /// house "5" and flat "12" give "S, дом 5, кв. 12". Without a street, the text starts with
        /// the first present part's separator.
        /// </summary>
        private string GetFullAddress(Serialization.Address addressData)
        {
            var addrressString = string.Empty;
            if (addressData.Street != null)
            {
                addrressString = addressData.Street.text;
            }
            if (!string.IsNullOrEmpty(addressData.HouseNumber))
            {
                addrressString += ", дом " + addressData.HouseNumber;
            }
            if (!string.IsNullOrEmpty(addressData.KorpusNumber))
            {
                addrressString += ", корпус " + addressData.KorpusNumber;
            }
            if (!string.IsNullOrEmpty(addressData.FlatNumber))
            {
                addrressString += ", кв. " + addressData.FlatNumber;
            }
            return addrressString;
        }

        /// <summary>
        /// Returns null for an empty id. Otherwise it returns the first contact whose id matches,
        /// and First throws InvalidOperationException when none matches.
        /// </summary>
        private static Contact GetContactById(IList<Contact> contacts, string creditorId)
        {
            if (string.IsNullOrEmpty(creditorId))
            {
                return null;
            }
            return contacts.Where(c => c.id == creditorId).First();
        }

        /// <summary>
        /// The entry label used in every flagged-entry line, for example "Запись №3".
        /// </summary>
        private string GetMessage(int number)
        {
            return "Запись №" + number;
        }

        /// <summary>
        /// Splits the log into non-empty lines and orders them by the first digit character in each
        /// line; lines without digits sort first. OrderBy is stable, so lines with the same first
        /// digit keep their order. For example, "Запись №12" and "Запись №1" both sort on '1',
        /// ahead of "Запись №2".
        /// </summary>
        private string SortLinesLog(StringBuilder log)
        {
            var logLines = log.ToString().Split(
                   new[] { Environment.NewLine },
                   StringSplitOptions.RemoveEmptyEntries).ToList();
            var lines = logLines.OrderBy(line =>
            {
                var index = line.IndexOfAny("0123456789".ToCharArray());
                if (index >= 0)
                {
                    return line[index];
                }
                return '\x0';
            }).ToArray();
            return string.Join(Environment.NewLine, lines);
        }

        /// <summary>
        /// Resolves the contact for a creditor. A null contact flags the entry and returns a new
        /// blank row. Otherwise it takes the stored contact with the same id, or one created
        /// earlier in this run. Only when neither exists does it build a new contact with that id
        /// and add it to contactDS. An imported id that is not a GUID makes the Guid constructor
        /// throw.
        /// </summary>
        private ContactDS.ContactRow ImportSingleContact(Contact contact, ContactDS contactDS, ref bool error)
        {
            if (contact == null)
            {
                error = true;
                var newContact = ContactBO.NewContactRow(contactDS);
                contactDS.Contact.AddContactRow(newContact);
                return newContact;
            }
            var idContact = new Guid(contact.id);
            var contactDs = ContactBO.GetById(idContact);
            // Searching contactDS lets one creditor with several claims share one new contact
            // instead of creating one per claim.
            var contactRow = contactDs.Contact.Count != 0 ? contactDs.Contact[0] : contactDS.Contact.Where(c => c.contact_id == idContact).FirstOrDefault();
            if (contactRow == null)
            {
                var cRow = ContactBO.NewContactRow(contactDS);
                cRow.ContactFullName = contact.name;
                // Organizations keep the whole name as lastname. Other contacts are split on
                // spaces: "X Y Z" gives last, first and middle name, and "X Y" gives no middle
                // name. A single word flags the entry and leaves the name parts unset, and with
                // four or more words the middle name is left unset.
                string[] names = contact.name.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                if (contact.type == "organization")
                {
                    cRow.lastname = contact.name;
                    cRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company);
                }
                else
                {
                    cRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person);
                    if (names.Length < 2)
                    {
                        error = true;
                    }
                    else
                    {
                        cRow.lastname = names[0];
                        cRow.firstname = names[1];
                        if (names.Length == 3)
                        {
                            cRow.middlename = names[2];
                        }
                    }
                }
                // The INN is stored only when ValidateINN accepts it. A rejected non-empty INN
                // flags the entry.
                if (ValidationContext.ValidateINN(contact.inn))
                {
                    cRow.inn = contact.inn;
                }
                else
                {
                    error |= contact.inn != string.Empty;
                }
                var addressString = contact.address != null ? GetFullAddress(contact.address) : string.Empty;
                if (contact.address != null)
                {
                    if (contact.address.Country != null)
                    {
                        cRow.country = cRow.country2 = contact.address.Country.text;
                    }
                    if (contact.address.Region != null)
                    {
                        var temp = RegionAddressHelper.CodeByRegion(contact.address.Region.text);
                        if (!string.IsNullOrEmpty(temp))
                        {
                            cRow.id_region = cRow.id_region_postal = Convert.ToInt16(temp);
                            cRow.region2 = cRow.region1 = contact.address.Region.text;
                        }
                    }
                    var addrcity = string.Empty;
                    if (contact.address.Area != null)
                    {
                        addrcity = contact.address.Area.text;
                    }
                    if (contact.address.City != null)
                    {
                        if (!string.IsNullOrEmpty(addrcity)) addrcity += ", ";
                        addrcity += contact.address.City.text;
                    }
                    if (contact.address.Town != null)
                    {
                        if (!string.IsNullOrEmpty(addrcity)) addrcity += ", ";
                        addrcity += contact.address.Town.text;
                    }
                    cRow.city2 = cRow.city = addrcity;
                    cRow.a_address2 = cRow.a_address = addressString;
                }
                // The new contact keeps the imported id, so later claims in this run can find it
                // in contactDS.
                cRow.contact_id = idContact;
                contactDS.Contact.AddContactRow(cRow);
                return cRow;
            }
            return contactRow;
        }
    }
}
