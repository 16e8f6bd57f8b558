/*
 * Imports a case bundle, delivered as JSON, into an existing procedure. Start records the text and
 * the procedure id, and DoWork, running on WorkThread, deserializes the bundle and checks that the
 * procedure's first debtor matches the petition. It then updates and saves that debtor, and builds
 * creditor claims, receivables and debtor property rows in memory. ImportData drives the section
 * importers, which share the bundle in sData, the matched procedure in MatchedRecord and running
 * counters passed by reference; each collects per-line error messages into nested StringBuilder
 * reports. Only when no section reported an error does DoWork write the collected contacts,
 * claims, accounts and property rows and replace the error report with a summary.
 */
using AmaCore;
using App.ClaimQueries;
using App.Core2;
using App.Data4;
using App.Resources;
using Bankruptcy.Core;
using CreditorRegistry;
using DataAccess;
using DataSync;
using log4net;
using Newtonsoft.Json;
using Reporting;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;

namespace App.Records
{
    /// <summary>
    /// Each instance handles one import run: Start stores the inputs, DoWork fills the private
    /// fields below, and the public accessors only read what DoWork left in them.
    /// </summary>
    public class ReportWorker : App.Core2.ReportWorker
    {
        #region Поля
        /// <summary>
        /// Признак того, что данные разобраны без ошибок
        /// </summary>
        private bool isDataValid;

        /// <summary>
        /// Признак того, что в базу ничего не было записано
        /// </summary>
        private bool nothingSaved;

        /// <summary>
        /// Текст с информацией об обработке
        /// </summary>
        private string reportInfo;

        /// <summary>
        /// Признак черновика при сохранении должника
        /// </summary>
        private bool isDraft;

        /// <summary>
        /// Ошибка при выполнении
        /// </summary>
        private Exception exception;
        /// <summary>
        /// Процедура, к которой относятся загружаемые данные
        /// </summary>
        public ManagerProcedureDataSet.ManagerProcedureRow MatchedRecord;
        /// <summary>
        /// Bundle deserialized from sEdJSON at the start of DoWork; every import method reads its
        /// sections from here, so none of them can run before that step.
        /// </summary>
        private CaseBundle sData;
        /// <summary>
        /// Raw JSON text handed to Start; DoWork logs it and deserializes it into sData.
        /// </summary>
        private string sEdJSON;
        /// <summary>
        /// Procedure id handed to Start; used to load the procedure and to seed the claim and
        /// creditor counters in ImportCreditors.
        /// </summary>
        private Guid id_card;
        #endregion
        /// <summary>
        /// Logger for the step messages and the item names written while the import runs.
        /// </summary>
        private readonly ILog log = LogManager.GetLogger(typeof(ReportWorker));
        #region Поверхностные методы
        /// <summary>
        /// Признак того, что данные разобраны без ошибок
        /// </summary>
        public bool ReadLastSequence()
        {
            // Returns the flag that ImportData sets; DoWork writes nothing to the database while
            // it is false.
            return isDataValid;
        }
        private void SetDataValid(bool value)
        {
            // Called only from ImportData, with true when all three section error reports are
            // empty.
            isDataValid = value;
        }

        /// <summary>
        /// Признак того, что в базу ничего не было записано
        /// </summary>
        public bool GetProcessedCount()
        {
            // Returns the flag that DoWork sets after its save step; it is assigned only on the
            // path where the data was valid, so a run that stops earlier leaves whatever value it
            // held before.
            return nothingSaved;
        }

        private void SetNothingSaved(bool value)
        {
            nothingSaved = value;
        }
        /// <summary>
        /// Текст с информацией об обработке
        /// </summary>
        public string StatusMessage
        {
            // Holds the error report built by ImportData, which DoWork replaces with a count
            // summary when the data is valid.
            get { return reportInfo; }
            private set { reportInfo = value; }
        }

        /// <summary>
        /// Признак черновика при сохранении должника
        /// </summary>
        public bool IsDraft
        {
            // Read by UpdateDebtor and passed to DebtorRepository.SaveDebtor, so it has to be set
            // before the worker thread reaches that step.
            get { return isDraft; }
            set { isDraft = value; }
        }

        /// <summary>
        /// Ошибка при выполнении
        /// </summary>
        public Exception GetLastException()
        {
            // Returns the exception caught in DoWork, or null if no run on this instance has
            // thrown.
            return exception;
        }
        #endregion
        /// <summary>
        /// Stores the JSON text and the procedure id in fields before the worker thread is created,
        /// because DoWork reads them only from there.
        /// </summary>
        public void Start(string data, Guid procedureId)
        {
            sEdJSON = data;

            id_card = procedureId;

            // Sets the progress flags and starting values on Progress before any work begins;
            // DoWork later reports 4, 10, 15 and 20 through Progress.A, then a Priority level.
            Progress.jbg = true;
            Progress.jbh = true;
            Progress.a(20);
            Progress.A(0);
            Progress.jbf = false;

            // WorkThread is bound to DoWork; constructing a Thread does not start it.
            WorkThread = new System.Threading.Thread(DoWork);
            // The base-class ReadLastSequence is called explicitly, because inside this class the
            // unqualified name refers to the bool accessor declared above.
            base.ReadLastSequence();
        }
        /// <summary>
        /// Загрузка данных дела и сохранение их в базу
        /// </summary>
        private void DoWork()
        {
            // Any exception from deserialization, loading, import or saving lands in the catch
            // below, which records it and reports Priority.Level1.
            try
            {
                // Logs the whole incoming JSON after a fixed prefix.
                log.Debug(StringTable.dUS() + sEdJSON);

                //Десериализуем данные дела
                JavaScriptSerializer Serializer = new JavaScriptSerializer();
                // JavaScriptSerializer maps the JSON onto CaseBundle by property name; the result
                // feeds every later step through sData.
                sData = Serializer.Deserialize<CaseBundle>(sEdJSON);
                log.Info(StringTable.dUs() + sData.Court.A);

                // Loads the procedure rows for id_card; only the first row is considered.
                ManagerProcedureDataSet procedures = ProcedureService.LoadByIdentifier(id_card);
                DebtorTable debtors = null;
                if (procedures.A.au > 0)
                {
                    ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
                    // The procedure's default debtor is loaded through its B value; this same
                    // table is later changed and saved by UpdateDebtor.
                    debtors = DebtorRepository.LoadDebtorDefault(procedure.B);
                    // The bundle is accepted only if the procedure has at least one debtor and
                    // that first debtor's C value equals the petition's Attorney; otherwise
                    // MatchedRecord is not assigned here.
                    if (debtors.A.ao > 0 && debtors.A[0].C == sData.Petition.A.Attorney)
                    {
                        MatchedRecord = procedure;
                    }
                }
                // Without a match the run reports Priority.Level1 and returns before UpdateDebtor,
                // so no data is changed.
                if (MatchedRecord == null)
                {
                    Progress.A(Priority.Level1);
                    return;
                }

                Progress.A(4);

                // Empty containers that the import methods fill in memory; apart from the debtor
                // saved by UpdateDebtor, nothing reaches the database until the validity check
                // below.
                IList<CreditorRegistryDataSet.CreditorRow> creditorLinks = new List<CreditorRegistryDataSet.CreditorRow>();
                IList<CreditorRegistryDataSet> claims = new List<CreditorRegistryDataSet>();
                IList<CreditorRegistryDataSet> penalties = new List<CreditorRegistryDataSet>();
                IList<CreditorRegistryDataSet> securedClaims = new List<CreditorRegistryDataSet>();
                IList<CreditorRegistryDataSet> securedPenalties = new List<CreditorRegistryDataSet>();
                DebtorsDataSet debtorsData = new DebtorsDataSet();
                DebtorsDataSet trusteeData = new DebtorsDataSet();
                DebtAccount property = new DebtAccount();
                ItemGroup itemGroup = new ItemGroup();
                BankContactCollection contacts = new BankContactCollection();
                AccountSet accounts = new AccountSet();
                // The debtor is updated and saved before the sections are imported, so its changes
                // stay in place even when the import later reports errors.
                UpdateDebtor(debtors);
                // Fills the containers and sets both the validity flag and StatusMessage.
                ImportData(creditorLinks, claims, penalties, securedClaims, securedPenalties, debtorsData, trusteeData, property, itemGroup, contacts, accounts);

                Progress.A(10);

                // Calls this class's accessor for isDataValid; if any section reported an error,
                // no insert is made and StatusMessage keeps the error report.
                if (ReadLastSequence())
                {
                    StringBuilder stProtocolInfo = new StringBuilder(StringTable.dUT() + Environment.NewLine);
                    // noneSaved starts true and each non-empty insert below clears it, so it stays
                    // true only when every container was empty.
                    bool noneSaved = true;
                    // Contact rows created during import, creditor and bank contacts alike, go in
                    // first, ahead of the claim sets whose creditor link rows carry those
                    // contacts' ids.
                    if (contacts.A.ab != 0)
                    {
                        AddressRepository.InsertAddresses(contacts, null);
                        noneSaved = false;
                    }
                    if (claims.Count > 0)
                    {
                        // Every claim set is saved on its own through
                        // AmountQueries.SaveAndReturnId with the same StringTable.ao() argument;
                        // the penalty and both secured lists use the same call.
                        foreach (CreditorRegistryDataSet claim in claims)
                        {
                            AmountQueries.SaveAndReturnId(claim, StringTable.ao(), null);
                        }
                        noneSaved = false;
                    }
                    if (penalties.Count > 0)
                    {
                        foreach (CreditorRegistryDataSet penalty in penalties)
                        {
                            AmountQueries.SaveAndReturnId(penalty, StringTable.ao(), null);
                        }
                        noneSaved = false;
                    }
                    if (securedClaims.Count > 0)
                    {
                        foreach (CreditorRegistryDataSet claim in securedClaims)
                        {
                            AmountQueries.SaveAndReturnId(claim, StringTable.ao(), null);
                        }
                        noneSaved = false;
                    }
                    if (securedPenalties.Count > 0)
                    {
                        foreach (CreditorRegistryDataSet penalty in securedPenalties)
                        {
                            AmountQueries.SaveAndReturnId(penalty, StringTable.ao(), null);
                        }
                        noneSaved = false;
                    }

                    // Counts all four claim lists together: for example, 3 claims, 1 penalty and 2
                    // secured claims give 6. The line is written only when the total is above
                    // zero.
                    int claimCount = claims.Count + penalties.Count + securedClaims.Count + securedPenalties.Count;
                    if (claimCount > 0)
                    {
                        stProtocolInfo.AppendLine(StringTable.dUt() + claimCount.ToString());
                    }
                    Progress.A(15);
                    // Both debtor data sets go through OrderDataAccess.InsertAdded, each only when
                    // its Debtors table has rows.
                    if (debtorsData.Debtors.ac > 0)
                    {
                        OrderDataAccess.InsertAdded(debtorsData, null);
                        noneSaved = false;
                    }
                    if (trusteeData.Debtors.ac > 0)
                    {
                        OrderDataAccess.InsertAdded(trusteeData, null);
                        noneSaved = false;
                    }
                    if (debtorsData.Debtors.ac != 0 || trusteeData.Debtors.ac != 0)
                    {
                        // The summary shows one combined figure for both data sets; for example, 2
                        // and 1 give 3.
                        int debtorCount = debtorsData.Debtors.ac + trusteeData.Debtors.ac;
                        stProtocolInfo.AppendLine(StringTable.dUU() + debtorCount.ToString());
                    }
                    // New account entries made by GetOrCreateDebtorAccount are inserted here;
                    // accounts that already existed were never added to this set.
                    if (accounts.A.M != 0)
                    {
                        EntryRepository.InsertEntry(accounts, null);
                        noneSaved = false;
                    }
                    // itemGroup is written only when its table has rows.
                    if (itemGroup.A.G != 0)
                    {
                        BalanceRepository.InsertAdded(itemGroup);
                        noneSaved = false;
                    }
                    if (property.A.ae != 0)
                    {
                        // Every receivable and property row built by the import lives in property
                        // and is written in this one call.
                        RecordRepository2.InsertRecords(property, null);
                        noneSaved = false;
                    }

                    // The item count line is appended even when it is zero, unlike the claim and
                    // debtor lines.
                    int itemCount = property.A.ae;
                    stProtocolInfo.AppendLine(StringTable.dUu() + itemCount.ToString());
                    // Replaces the error report that ImportData left in StatusMessage with this
                    // summary.
                    StatusMessage = stProtocolInfo.ToString();
                    SetNothingSaved(noneSaved);
                    Progress.A(20);
                }
                // Reached both after a successful save and after an invalid import; only a failed
                // match and exceptions report Priority.Level1.
                Progress.A(Priority.Level4);
            }
            catch (Exception exc)
            {
                Progress.A(Priority.Level1);
                // Stored so the caller can read it through GetLastException after the run.
                exception = exc;
                WorkThread.Abort();
            }
        }

        /// <summary>
        /// Разбор всех разделов дела с формированием протокола ошибок
        /// </summary>
        private void ImportData(IList<CreditorRegistryDataSet.CreditorRow> creditorLinks, IList<CreditorRegistryDataSet> claims, IList<CreditorRegistryDataSet> penalties, IList<CreditorRegistryDataSet> securedClaims, IList<CreditorRegistryDataSet> securedPenalties, DebtorsDataSet debtorsData, DebtorsDataSet trusteeData, DebtAccount property, ItemGroup itemGroup, BankContactCollection contacts, AccountSet accounts)
        {
            // Builds the error report: a fixed heading, then a titled block for each of the three
            // sections that produced errors.
            StringBuilder report = new StringBuilder();
            report.AppendLine(StringTable.dUV() + Environment.NewLine);

            StringBuilder creditorErrors = new StringBuilder();
            // Creditors are imported first; they add contact rows to contacts, which the account
            // step later extends with bank rows.
            ImportCreditors(creditorLinks, claims, penalties, securedClaims, securedPenalties, contacts, creditorErrors);
            if (creditorErrors.Length != 0)
            {
                report.AppendLine(StringTable.dUv());
                report.Append(creditorErrors);
                report.AppendLine();
            }

            StringBuilder receivableErrors = new StringBuilder();
            // Receivable and property row numbers continue after the count returned for the
            // procedure; for example, a count of 5 makes the first receivable row number 6.
            long number = OrderDataAccess.CountById(MatchedRecord.IdentifierValue4, null) + 1L;
            // number comes back advanced by one per receivable: 6 plus three receivables gives 9,
            // which becomes the first property row number.
            ImportReceivables(property, ref number, receivableErrors);
            if (receivableErrors.Length != 0)
            {
                report.AppendLine(StringTable.dUW());
                report.Append(receivableErrors);
                report.AppendLine();
            }

            StringBuilder propertyErrors = new StringBuilder();
            // The property step keeps its own short counter and does not advance number any
            // further.
            ImportDebtorProperty(property, itemGroup, contacts, accounts, ref number, propertyErrors);
            if (propertyErrors.Length != 0)
            {
                // Unlike the two blocks above, the property block gets no trailing blank line.
                report.AppendLine(StringTable.dUw());
                report.Append(propertyErrors);
            }

            // The data counts as valid only when every section's error builder is empty; a single
            // flagged line anywhere blocks all inserts in DoWork.
            SetDataValid(creditorErrors.Length == 0 && receivableErrors.Length == 0 && propertyErrors.Length == 0);
            // StatusMessage holds the report even when it contains only the heading.
            StatusMessage = report.ToString();
        }

        /// <summary>
        /// Обновление сведений о должнике
        /// </summary>
        private void UpdateDebtor(DebtorTable debtors)
        {
            log.Info(StringTable.dUX());
            // Uses the first debtor row; DoWork calls this only after confirming that the table
            // has at least one row.
            DebtorTable.DebtorRow debtor = debtors.A[0];
            Petition petition = sData.Petition.A;
            // Each petition field overwrites the stored value only when it is non-empty, so blank
            // fields keep what the debtor already had.
            if (!string.IsNullOrEmpty(petition.Division))
            {
                debtor.y = petition.Division;
            }
            if (!string.IsNullOrEmpty(petition.CaseNumber))
            {
                debtor.aC = petition.CaseNumber;
            }
            DateTime date;
            // District is parsed with the current culture; text that is not a date leaves ab
            // unchanged.
            if (DateTime.TryParse(petition.District, out date))
            {
                debtor.ab = date;
            }
            if (petition.Details != null)
            {
                PartyDetails address = petition.Details;
                if (address.Spouse != null)
                {
                    // The name in Spouse.a is looked up through EntryLookup.GetName. A non-empty
                    // result is converted to short for ag, and the raw name goes into I. A result
                    // that is not a number makes Convert.ToInt16 throw, ending the run in DoWork's
                    // catch.
                    string regionCode = EntryLookup.GetName(address.Spouse.a, false);
                    if (!string.IsNullOrEmpty(regionCode))
                    {
                        debtor.ag = (long)Convert.ToInt16(regionCode);
                        debtor.I = address.Spouse.a;
                    }
                }
                // Joins the Employer, Lender and Attorney names, putting LocalText487() between
                // non-empty parts. For example, Employer X, no Lender and Attorney Y give X, the
                // separator, then Y. When all three are absent, i becomes the empty string.
                string locality = string.Empty;
                if (address.Employer != null)
                {
                    locality = address.Employer.a;
                }
                if (address.Lender != null)
                {
                    if (!string.IsNullOrEmpty(locality))
                    {
                        locality += StringTable.LocalText487();
                    }
                    locality += address.Lender.a;
                }
                if (address.Attorney != null)
                {
                    if (!string.IsNullOrEmpty(locality))
                    {
                        locality += StringTable.LocalText487();
                    }
                    locality += address.Attorney.a;
                }
                debtor.i = locality;
                // The street line comes from FormatStreetAddress applied to the same details.
                string street = FormatStreetAddress(address);
                debtor.J = street;
            }
            // Reason, Amount and Notes are copied only when the petition's Status equals
            // StringTable.bjP().
            if (petition.Status == StringTable.bjP())
            {
                if (!string.IsNullOrEmpty(petition.Reason))
                {
                    debtor.Z = petition.Reason;
                }
                if (!string.IsNullOrEmpty(petition.Amount))
                {
                    debtor.z = petition.Amount;
                }
                if (!string.IsNullOrEmpty(petition.Notes))
                {
                    debtor.aB = petition.Notes;
                }
            }
            // Venue is read as a comma-separated list of names, each split on single spaces into
            // last, first and middle name; parts past the third are dropped. For example, A B C,D
            // E becomes two entries, the second without a middle name. The list is stored in aE as
            // JSON.
            if (!string.IsNullOrEmpty(petition.Venue))
            {
                JavaScriptSerializer serializer = new JavaScriptSerializer();
                List<OBVEVO.Domain.Debtor.DebtorFIO> names = new List<OBVEVO.Domain.Debtor.DebtorFIO>();
                foreach (string fullName in petition.Venue.Split(new char[] { ',' }))
                {
                    string[] parts = fullName.Split(new char[] { ' ' });
                    OBVEVO.Domain.Debtor.DebtorFIO name = new OBVEVO.Domain.Debtor.DebtorFIO();
                    name.Lastname = parts[0];
                    if (parts.Length > 1)
                    {
                        name.Firstname = parts[1];
                    }
                    if (parts.Length > 2)
                    {
                        name.Middlename = parts[2];
                    }
                    names.Add(name);
                }
                debtor.aE = serializer.Serialize(names);
            }
            // Writes the debtor table through DebtorRepository, passing the IsDraft flag.
            DebtorRepository.SaveDebtor(debtors, IsDraft);
            log.Info(StringTable.Lp());
        }

        /// <summary>
        /// Загрузка требований кредиторов
        /// </summary>
        private void ImportCreditors(IList<CreditorRegistryDataSet.CreditorRow> creditorLinks, IList<CreditorRegistryDataSet> claims, IList<CreditorRegistryDataSet> penalties, IList<CreditorRegistryDataSet> securedClaims, IList<CreditorRegistryDataSet> securedPenalties, BankContactCollection contacts, StringBuilder errors)
        {
            log.Info(StringTable.dUx());
            CreditorHolder creditors = sData.Creditors;
            IList<CaseFile> caseFiles = sData.CaseFiles;
            // Claim numbers continue from AmountQueries.NextSequence for this procedure with kind
            // 3, and creditor numbers from DataSetLoader2.GetCountB; both counters run on across
            // the unsecured and secured lists.
            long claimNumber = AmountQueries.NextSequence(id_card, Guid.Empty, (byte)3, null);
            long creditorNumber = DataSetLoader2.GetCountB(id_card, null);
            // Creditors in aamf are only logged by name; no claims are built for them.
            foreach (PriorityCreditor creditor in creditors.Creditors.aamf)
            {
                log.Info(StringTable.dUY() + creditor.Name);
            }

            StringBuilder unsecuredErrors = new StringBuilder();
            // Each unsecured creditor gets its 1-based position in this list as its error line
            // number, and its case file is looked up by creditor Id.
            for (int i = 0; i < creditors.Creditors.A.Count; i++)
            {
                Creditor2 creditor = creditors.Creditors.A[i];
                CaseFile caseFile = FindCaseFile(caseFiles, creditor.Id);
                AddCreditorClaims(creditorLinks, creditor, caseFile, claims, penalties, contacts, ref claimNumber, ref creditorNumber, unsecuredErrors, i + 1);
            }
            // The list's error lines are ordered by SortLines before being added under their
            // heading.
            if (unsecuredErrors.Length != 0)
            {
                errors.AppendLine(StringTable.dUy());
                errors.AppendLine(SortLines(unsecuredErrors));
            }

            StringBuilder securedErrors = new StringBuilder();
            // Secured creditors are numbered from 1 again in their own error block, but share the
            // claim and creditor counters with the list above.
            for (int i = 0; i < creditors.Creditors.aame.Count; i++)
            {
                SecuredCreditor creditor = creditors.Creditors.aame[i];
                AddSecuredCreditorClaims(creditorLinks, creditor, FindCaseFile(caseFiles, creditor.Id), securedClaims, securedPenalties, contacts, ref claimNumber, ref creditorNumber, securedErrors, i + 1);
            }
            if (securedErrors.Length != 0)
            {
                errors.AppendLine(StringTable.dUZ());
                errors.AppendLine(SortLines(securedErrors));
            }
            log.Info(StringTable.Lp());
        }

        /// <summary>
        /// Загрузка дебиторской задолженности
        /// </summary>
        private void ImportReceivables(DebtAccount property, ref long number, StringBuilder errors)
        {
            log.Info(StringTable.dUz());
            TrusteeSection trustee = sData.Trustee;
            IList<CaseFile> caseFiles = sData.CaseFiles;
            // Entries in aamp are only logged.
            for (int i = 0; i < trustee.Data.aamp.Count; i++)
            {
                log.Info(StringTable.dUY() + trustee.Data.aamp[i].a);
            }

            StringBuilder unsecuredErrors = new StringBuilder();
            // Unsecured receivables use their 1-based list position for error lines; number is
            // advanced here after each row, and AddReceivable only reads it.
            for (int i = 0; i < trustee.Data.A.Count; i++)
            {
                TrusteeAsset asset = trustee.Data.A[i];
                AddReceivable(asset, FindCaseFile(caseFiles, asset.Id), property, unsecuredErrors, i + 1, ref number);
                number = number + 1L;
            }
            if (unsecuredErrors.Length != 0)
            {
                errors.AppendLine(StringTable.dUy());
                errors.AppendLine(SortLines(unsecuredErrors));
            }

            StringBuilder securedErrors = new StringBuilder();
            // Secured receivables continue the same number sequence.
            for (int i = 0; i < trustee.Data.aamo.Count; i++)
            {
                SecuredTrusteeAsset asset = trustee.Data.aamo[i];
                AddSecuredReceivable(asset, FindCaseFile(caseFiles, asset.Id), property, securedErrors, i + 1, ref number);
                number = number + 1L;
            }
            if (securedErrors.Length != 0)
            {
                errors.AppendLine(StringTable.dUZ());
                errors.AppendLine(SortLines(securedErrors));
            }
            log.Info(StringTable.Lp());
        }

        /// <summary>
        /// Загрузка имущества должника
        /// </summary>
        private void ImportDebtorProperty(DebtAccount property, ItemGroup itemGroup, BankContactCollection contacts, AccountSet accounts, ref long number, StringBuilder errors)
        {
            log.Info(StringTable.duA());
            DebtorSection debtor = sData.Debtor;
            IList<CaseFile> caseFiles = sData.CaseFiles;
            // Property rows are numbered in a short that starts at number, so the counter has to
            // stay within short's range.
            short itemNumber = (short)number;

            StringBuilder immovableErrors = new StringBuilder();
            // Six importers run in a fixed order and share itemNumber, so row numbers follow that
            // order: immovable, movable, accounts, shares, securities, then cash and valuables.
            // Blocks are appended here as returned, without sorting again.
            ImportImmovableProperty(debtor.Info.A, property, caseFiles, ref itemNumber, immovableErrors);
            if (immovableErrors.Length != 0)
            {
                errors.AppendLine(StringTable.atG());
                errors.AppendLine(immovableErrors.ToString());
            }

            StringBuilder movableErrors = new StringBuilder();
            ImportMovableProperty(debtor.Info.aamt, property, caseFiles, ref itemNumber, movableErrors);
            if (movableErrors.Length != 0)
            {
                errors.AppendLine(StringTable.atg());
                errors.AppendLine(movableErrors.ToString());
            }

            StringBuilder accountErrors = new StringBuilder();
            ImportAccounts(debtor.Info.aamu, property, contacts, accounts, ref itemNumber, accountErrors);
            if (accountErrors.Length != 0)
            {
                errors.AppendLine(StringTable.dua());
                errors.AppendLine(accountErrors.ToString());
            }

            StringBuilder shareErrors = new StringBuilder();
            ImportShares(debtor.Info.aamv, property, ref itemNumber, shareErrors);
            if (shareErrors.Length != 0)
            {
                errors.AppendLine(StringTable.ath());
                errors.AppendLine(shareErrors.ToString());
            }

            StringBuilder securityErrors = new StringBuilder();
            ImportSecurities(debtor.Info.aamw, property, itemGroup, caseFiles, ref itemNumber, securityErrors);
            if (securityErrors.Length != 0)
            {
                errors.AppendLine(StringTable.atI());
                errors.AppendLine(securityErrors.ToString());
            }

            StringBuilder valuableErrors = new StringBuilder();
            ImportCashAndValuables(debtor.Info.aamx, property, itemGroup, caseFiles, ref itemNumber, valuableErrors);
            if (valuableErrors.Length != 0)
            {
                errors.AppendLine(StringTable.duB());
                errors.AppendLine(valuableErrors.ToString());
            }
            log.Info(StringTable.Lp());
        }

        private void AddCreditorClaims(IList<CreditorRegistryDataSet.CreditorRow> creditorLinks, Creditor2 creditor, CaseFile caseFile, IList<CreditorRegistryDataSet> claims, IList<CreditorRegistryDataSet> penalties, BankContactCollection contacts, ref long claimNumber, ref long creditorNumber, StringBuilder errors, int lineNumber)
        {
            log.Info(StringTable.dub() + creditor.Name);
            // hasErrors gathers every problem on this creditor's line, including those found by
            // CreateClaimRow, and yields one error line at the end.
            bool hasErrors = false;
            DateTime date;
            string foundation;
            // The basis text is Address, then VJ() and State if State is set, then Vi() and the
            // short date when City parses as a date. An unparsable City just drops the date part
            // and raises no error.
            if (DateTime.TryParse(creditor.City, out date))
            {
                foundation = creditor.Address;
                if (!string.IsNullOrEmpty(creditor.State))
                {
                    foundation = foundation + StringTable.VJ() + creditor.State;
                }
                foundation = foundation + StringTable.Vi() + date.ToShortDateString();
            }
            else
            {
                foundation = creditor.Address;
                if (!string.IsNullOrEmpty(creditor.State))
                {
                    foundation = foundation + StringTable.VJ() + creditor.State;
                }
            }
            string note = string.Empty;
            if (!string.IsNullOrEmpty(creditor.Notes))
            {
                note = creditor.Notes;
            }

            log.Info(StringTable.duC());
            CreditorRegistryDataSet claim = new CreditorRegistryDataSet();
            // The claim set joins the list before its row is filled, so a flagged creditor still
            // contributes a claim set.
            claims.Add(claim);
            CreditorRegistryDataSet.CreditorRegistryRow claimRow;
            // Kind 3 with type 2 is used for the main claim; the penalty below uses type 4 with
            // the same kind.
            CreateClaimRow(creditorLinks, claim, creditor.Name, caseFile, 3, 2, out claimRow, contacts, ref creditorNumber, ref hasErrors);
            decimal amount;
            // Phone is parsed into Fee2 with NumberStyles.Any under the invariant culture; a
            // failed parse flags the line unless Phone is the empty string, and Fee2 stays unset
            // either way.
            if (decimal.TryParse(creditor.Phone, NumberStyles.Any, CultureInfo.InvariantCulture, out amount))
            {
                claimRow.Fee2 = amount;
            }
            else
            {
                hasErrors = hasErrors || creditor.Phone != string.Empty;
            }
            claimRow.Address = foundation;
            // Rows take the next claim number in turn: from 10, the claim gets 10 and a penalty
            // 11, and the next creditor starts at 12.
            claimRow.Amount = claimNumber;
            claimRow.Language = note;
            claimNumber = claimNumber + 1L;

            // A penalty claim is made only when Email is non-empty; Email then goes through F.A
            // into Fee2, and a false result flags the line.
            if (!string.IsNullOrEmpty(creditor.Email))
            {
                log.Info(StringTable.duc());
                CreditorRegistryDataSet penalty = new CreditorRegistryDataSet();
                penalties.Add(penalty);
                CreditorRegistryDataSet.CreditorRegistryRow penaltyRow;
                CreateClaimRow(creditorLinks, penalty, creditor.Name, caseFile, 3, 4, out penaltyRow, contacts, ref creditorNumber, ref hasErrors);
                decimal penaltyAmount;
                if (App.ClaimQueries.F.A(creditor.Email, out penaltyAmount))
                {
                    penaltyRow.Fee2 = penaltyAmount;
                }
                else
                {
                    hasErrors = true;
                }
                penaltyRow.Address = foundation;
                penaltyRow.Amount = claimNumber;
                penaltyRow.Language = note;
                claimNumber = claimNumber + 1L;
            }
            // At most one error line per creditor, carrying its list position.
            if (hasErrors)
            {
                errors.AppendLine(FormatLineError(lineNumber));
            }
        }

        private void AddSecuredCreditorClaims(IList<CreditorRegistryDataSet.CreditorRow> creditorLinks, SecuredCreditor creditor, CaseFile caseFile, IList<CreditorRegistryDataSet> claims, IList<CreditorRegistryDataSet> penalties, BankContactCollection contacts, ref long claimNumber, ref long creditorNumber, StringBuilder errors, int lineNumber)
        {
            // Secured creditors use Address as the creditor name, City for the claim's Fee2 and
            // Name for the penalty's Fee2; no basis or note text is set.
            log.Info(StringTable.duD() + creditor.Address);
            log.Info(StringTable.duC());
            bool hasErrors = false;
            CreditorRegistryDataSet claim = new CreditorRegistryDataSet();
            claims.Add(claim);
            CreditorRegistryDataSet.CreditorRegistryRow claimRow;
            CreateClaimRow(creditorLinks, claim, creditor.Address, caseFile, 3, 2, out claimRow, contacts, ref creditorNumber, ref hasErrors);
            decimal amount;
            // City goes through F.A; when F.A returns false, an empty City does not flag the line.
            if (App.ClaimQueries.F.A(creditor.City, out amount))
            {
                claimRow.Fee2 = amount;
            }
            else
            {
                hasErrors = hasErrors || creditor.City != string.Empty;
            }
            claimRow.Amount = claimNumber;
            claimNumber = claimNumber + 1L;

            // As with unsecured creditors, a non-empty Name creates a second claim set with type 4
            // and the next claim number.
            if (!string.IsNullOrEmpty(creditor.Name))
            {
                log.Info(StringTable.duc());
                CreditorRegistryDataSet penalty = new CreditorRegistryDataSet();
                penalties.Add(penalty);
                CreditorRegistryDataSet.CreditorRegistryRow penaltyRow;
                CreateClaimRow(creditorLinks, penalty, creditor.Address, caseFile, 3, 4, out penaltyRow, contacts, ref creditorNumber, ref hasErrors);
                decimal penaltyAmount;
                if (App.ClaimQueries.F.A(creditor.Name, out penaltyAmount))
                {
                    penaltyRow.Fee2 = penaltyAmount;
                }
                else
                {
                    hasErrors = true;
                }
                penaltyRow.Amount = claimNumber;
                claimNumber = claimNumber + 1L;
            }
            if (hasErrors)
            {
                errors.AppendLine(FormatLineError(lineNumber));
            }
        }

        private void CreateClaimRow(IList<CreditorRegistryDataSet.CreditorRow> creditorLinks, CreditorRegistryDataSet claim, string creditorName, CaseFile caseFile, byte claimKind, byte claimType, out CreditorRegistryDataSet.CreditorRegistryRow claimRow, BankContactCollection contacts, ref long creditorNumber, ref bool hasErrors)
        {
            // Creates the claim row through AmountQueries and adds it to the set's a table before
            // any of its fields are set.
            claimRow = AmountQueries.CreateNewItem(claim);
            claim.a.A(claimRow);
            claimRow.Title2 = creditorName;
            // The contact is resolved from the case file; a missing case file flags the line but
            // still yields a new blank contact, so a link is made in every case.
            BankContactCollection.ContactRow contact = GetOrCreateContact(caseFile, contacts, ref hasErrors);
            // Fills CreditorId on claimRow, possibly adding a new creditor link row and advancing
            // creditorNumber.
            LinkCreditor(creditorLinks, claim, claimKind, claimType, contact.A, claimRow, ref creditorNumber);
        }

        private void LinkCreditor(IList<CreditorRegistryDataSet.CreditorRow> creditorLinks, CreditorRegistryDataSet claim, byte claimKind, byte claimType, Guid contactId, CreditorRegistryDataSet.CreditorRegistryRow claimRow, ref long creditorNumber)
        {
            CreditorRegistryDataSet existing = new CreditorRegistryDataSet();
            // Loads into existing any creditor link already stored for this procedure with the
            // same kind, type and contact.
            DataSetLoader2.LinkEntriesByType(MatchedRecord.IdentifierValue4, claimKind, claimType, contactId, existing, false, null);
            // Also checks the links created earlier in this run, which are not yet in the
            // database.
            CreditorRegistryDataSet.CreditorRow link = creditorLinks.Where(x => x.a == contactId && x.D == claimKind && x.d == claimType).FirstOrDefault();
            // A new link row is made only when neither the database nor this run has one for this
            // contact, kind and type.
            if (existing.A.am == 0 && link == null)
            {
                CreditorRegistryDataSet.CreditorRow newLink = DataSetLoader2.CreateEntry(claim);
                newLink.a = contactId;
                newLink.D = claimKind;
                newLink.d = claimType;
                newLink.RecordId = MatchedRecord.IdentifierValue4;
                // A contact already linked in this run under another kind or type shares that
                // link's b number; otherwise it takes creditorNumber and the counter advances. For
                // example, with creditorNumber 7, a contact's claim link gets 7, its penalty link
                // reuses 7, and the next new contact gets 8. Only links from this run are searched
                // for reuse.
                CreditorRegistryDataSet.CreditorRow sameCreditor = creditorLinks.Where(x => x.a == contactId).FirstOrDefault();
                if (sameCreditor != null)
                {
                    newLink.b = sameCreditor.b;
                }
                else
                {
                    newLink.b = creditorNumber;
                    creditorNumber = creditorNumber + 1L;
                }
                claim.A.A(newLink);
                // Recording the link in creditorLinks is what lets later claims in this run find
                // it.
                creditorLinks.Add(newLink);
                claimRow.CreditorId = newLink.A;
                return;
            }
            // A link from this run takes precedence over a stored one; otherwise the first stored
            // row is used.
            claimRow.CreditorId = link != null ? link.A : existing.A[0].A;
        }

        private void AddReceivable(TrusteeAsset asset, CaseFile caseFile, DebtAccount property, StringBuilder errors, int lineNumber, ref long number)
        {
            log.Info(StringTable.dub() + asset.Name);
            // Builds one receivable row in property for the matched procedure; the detailed item
            // is stored as JSON in T.
            DebtAccount.ItemListRow item = RecordRepository2.CreateRecord(property);
            bool hasErrors = false;
            item.a = MatchedRecord.IdentifierValue4;
            Guid groupId = RecordHelper.GetEnumGuid(RecordHelper.AssetKind.Receivables);
            item.B = groupId;
            // The row number saved here is the running counter passed by reference.
            item.b = number;
            item.U = true;
            double total = 0d;
            double debt;
            // Phone is read as the debt and Email as the penalty. Each has '.' replaced by ','
            // before double.TryParse, which uses the current culture, so under a culture with a
            // comma decimal separator 100.50 reads as 100.5.
            if (double.TryParse(asset.Phone.Replace('.', ','), out debt))
            {
                total = debt;
            }
            else
            {
                // A debt that does not parse flags the line, even when empty, and adds nothing to
                // the total.
                hasErrors = true;
            }
            double penalty;
            if (double.TryParse(asset.Email.Replace('.', ','), out penalty))
            {
                total += penalty;
            }
            else
            {
                // An empty penalty is accepted, but a non-empty one that fails to parse flags the
                // line. For example, debt 100 and penalty 20 give 120 in E and v.
                hasErrors = hasErrors || !string.IsNullOrEmpty(asset.Email);
            }
            item.E = total;
            item.v = item.E;
            // The item is created in the receivables group with the NotPayed status.
            DebtorsDebtItem debtItem = new DebtorsDebtItem() { GroupId = groupId, AccountsReceivableStatus = AccountsReceivableStatuses.NotPayed };
            // A receivable with no matching case file is saved without a name or tax number.
            if (caseFile != null && !string.IsNullOrEmpty(caseFile.Status))
            {
                debtItem.Name = caseFile.Status;
            }
            if (caseFile != null && !string.IsNullOrEmpty(caseFile.Notes))
            {
                debtItem.INN = caseFile.Notes;
            }
            // Price and PriceByManager are the total formatted with the current culture.
            debtItem.Price = total.ToString();
            debtItem.PriceByManager = total.ToString();
            // Foundation is Address, then BnU() and State, then Vi() and City, each part only when
            // set; with Address empty but State set, the text starts with the separator.
            if (!string.IsNullOrEmpty(asset.Name))
            {
                debtItem.ContentOfObligation = asset.Name;
            }
            if (!string.IsNullOrEmpty(asset.Address))
            {
                debtItem.Foundation = asset.Address;
            }
            if (!string.IsNullOrEmpty(asset.State))
            {
                debtItem.Foundation = string.Concat(debtItem.Foundation, StringTable.BnU(), asset.State);
            }
            if (!string.IsNullOrEmpty(asset.City))
            {
                debtItem.Foundation = string.Concat(debtItem.Foundation, StringTable.Vi(), asset.City);
            }
            // ReportString is computed once every other field of the item has been assigned, and
            // the item is then serialized with Json.NET.
            debtItem.ReportString = debtItem.GetReportString();
            item.T = JsonConvert.SerializeObject(debtItem);
            // The row's remaining numeric members are set to zero explicitly.
            item.e = 0d;
            item.F = 0d;
            item.f = 0d;
            item.K = 0d;
            item.p = (short)0;
            // The row is added even when its line is flagged; the flag only counts toward
            // ImportData's overall validity.
            property.A.A(item);
            if (hasErrors)
            {
                errors.AppendLine(FormatLineError(lineNumber));
            }
        }

        private void AddSecuredReceivable(SecuredTrusteeAsset asset, CaseFile caseFile, DebtAccount property, StringBuilder errors, int lineNumber, ref long number)
        {
            log.Info(StringTable.duD() + asset.Name);
            // A secured receivable with no case file is flagged from the start, unlike the
            // unsecured kind.
            bool hasErrors = caseFile == null;
            DebtAccount.ItemListRow item = RecordRepository2.CreateRecord(property);
            item.a = MatchedRecord.IdentifierValue4;
            Guid groupId = RecordHelper.GetEnumGuid(RecordHelper.AssetKind.Receivables);
            item.B = groupId;
            item.b = number;
            item.U = true;
            double debt;
            // City is read as the debt after the BJ() text is replaced with the Pf() text; any
            // failed parse, empty input included, flags the line.
            if (double.TryParse(asset.City.Replace(StringTable.BJ(), StringTable.Pf()), out debt))
            {
                item.E = debt;
            }
            else
            {
                hasErrors = true;
            }
            // On a failed parse E keeps whatever the new row holds and debt is 0, because TryParse
            // sets its out value to 0, so Price and PriceByManager become 0 as text.
            item.v = item.E;
            // Fills the three slots of the dud() format with Name, State and Address, each
            // prefixed by its own label only when non-empty.
            string description = string.Format(StringTable.dud(),
                asset.Name != string.Empty ? string.Concat(StringTable.duE(), asset.Name) : string.Empty,
                asset.State != string.Empty ? string.Concat(StringTable.due(), asset.State) : string.Empty,
                asset.Address != string.Empty ? string.Concat(StringTable.duF(), asset.Address) : string.Empty);
            DebtorsDebtItem debtItem = new DebtorsDebtItem();
            debtItem.GroupId = groupId;
            debtItem.AccountsReceivableStatus = AccountsReceivableStatuses.NotPayed;
            if (caseFile != null && !string.IsNullOrEmpty(caseFile.Status))
            {
                debtItem.Name = caseFile.Status;
            }
            debtItem.Price = debt.ToString();
            debtItem.PriceByManager = debt.ToString();
            debtItem.ContentOfObligation = asset.Name;
            debtItem.Description = description;
            debtItem.ReportString = debtItem.GetReportString();
            item.T = JsonConvert.SerializeObject(debtItem);
            item.e = 0d;
            item.F = 0d;
            item.f = 0d;
            item.K = 0d;
            item.p = (short)0;
            property.A.A(item);
            if (hasErrors)
            {
                errors.AppendLine(FormatLineError(lineNumber));
            }
        }

        /// <summary>
        /// Загрузка недвижимого имущества
        /// </summary>
        private void ImportImmovableProperty(DebtSet debts, DebtAccount property, IList<CaseFile> caseFiles, ref short itemNumber, StringBuilder errors)
        {
            StringBuilder securedErrors = new StringBuilder();
            // Five lists are imported in order, each with its own error block and heading. Line
            // numbers restart at 1 per list while itemNumber keeps counting across all of them,
            // and each entry's case file is looked up by its Notes.
            for (int i = 0; i < debts.SecuredDebts.Count; i++)
            {
                // All five lists go into the ImmovableProperty group.
                AddImmovableItem((Obligation)debts.SecuredDebts[i], property, RecordHelper.GetEnumGuid(RecordHelper.AssetKind.ImmovableProperty), FindCaseFile(caseFiles, debts.SecuredDebts[i].Notes), ref itemNumber, securedErrors, i + 1);
            }
            if (securedErrors.Length != 0)
            {
                errors.AppendLine(StringTable.BpH());
                errors.AppendLine(SortLines(securedErrors));
            }

            StringBuilder secondErrors = new StringBuilder();
            for (int i = 0; i < debts.aamy.Count; i++)
            {
                AddImmovableItem((Obligation)debts.aamy[i], property, RecordHelper.GetEnumGuid(RecordHelper.AssetKind.ImmovableProperty), FindCaseFile(caseFiles, debts.aamy[i].Notes), ref itemNumber, secondErrors, i + 1);
            }
            if (secondErrors.Length != 0)
            {
                errors.AppendLine(StringTable.atk());
                errors.AppendLine(SortLines(secondErrors));
            }

            StringBuilder priorityErrors = new StringBuilder();
            for (int i = 0; i < debts.PriorityDebts.Count; i++)
            {
                AddImmovableItem((Obligation)debts.PriorityDebts[i], property, RecordHelper.GetEnumGuid(RecordHelper.AssetKind.ImmovableProperty), FindCaseFile(caseFiles, debts.PriorityDebts[i].Notes), ref itemNumber, priorityErrors, i + 1);
            }
            if (priorityErrors.Length != 0)
            {
                errors.AppendLine(StringTable.atL());
                errors.AppendLine(SortLines(priorityErrors));
            }

            StringBuilder fourthErrors = new StringBuilder();
            for (int i = 0; i < debts.aana.Count; i++)
            {
                AddImmovableItem((Obligation)debts.aana[i], property, RecordHelper.GetEnumGuid(RecordHelper.AssetKind.ImmovableProperty), FindCaseFile(caseFiles, debts.aana[i].Notes), ref itemNumber, fourthErrors, i + 1);
            }
            if (fourthErrors.Length != 0)
            {
                errors.AppendLine(StringTable.atl());
                errors.AppendLine(SortLines(fourthErrors));
            }

            StringBuilder disputedErrors = new StringBuilder();
            for (int i = 0; i < debts.DisputedDebts.Count; i++)
            {
                AddImmovableItem((Obligation)debts.DisputedDebts[i], property, RecordHelper.GetEnumGuid(RecordHelper.AssetKind.ImmovableProperty), FindCaseFile(caseFiles, debts.DisputedDebts[i].Notes), ref itemNumber, disputedErrors, i + 1);
            }
            if (disputedErrors.Length != 0)
            {
                errors.AppendLine(StringTable.atM());
                errors.AppendLine(SortLines(disputedErrors));
            }
        }

        private void AddImmovableItem(Obligation immovable, DebtAccount property, Guid groupId, CaseFile caseFile, ref short itemNumber, StringBuilder errors, int lineNumber)
        {
            DebtAccount.ItemListRow item = RecordRepository2.CreateRecord(property);
            bool hasErrors = false;
            string nameFormat = StringTable.BIV();
            // The row title fills BIV() with aanc, Reason followed by CCE(), and the address text
            // from Details, which may be null.
            item.C = string.Format(nameFormat, immovable.aanc, string.Concat(immovable.Reason, StringTable.CCE()), immovable.Details?.Occupation);
            // An empty aanc flags the line, but the row is still built.
            if (immovable.aanc == string.Empty)
            {
                hasErrors = true;
            }
            item.a = MatchedRecord.IdentifierValue4;
            item.B = groupId;
            item.b = (long)itemNumber;
            item.U = true;
            // itemNumber advances here, before any parsing, so a flagged row still uses up a
            // number.
            itemNumber = (short)(itemNumber + 1);
            double price;
            // Terms goes through F.A; an empty Terms does not flag the line, and E and v take
            // whatever F.A returned through its out parameter.
            if (!App.ClaimQueries.F.A(immovable.Terms, out price))
            {
                hasErrors = hasErrors || immovable.Terms != string.Empty;
            }
            item.E = price;
            item.v = price;
            ImmovableItem immovableItem = new ImmovableItem();
            immovableItem.Name = immovable.aanc;
            immovableItem.GroupId = groupId;
            // The item's address comes from Details through ToAddress, and its mortgagee from the
            // case file through ToMortgagee.
            immovableItem.Address = ToAddress(immovable.Details);
            immovableItem.Price = immovable.Terms;
            if (!string.IsNullOrEmpty(immovable.Status))
            {
                immovableItem.PurchaseDocumentName = immovable.Status;
            }
            if (!string.IsNullOrEmpty(immovable.Frequency))
            {
                immovableItem.PurchaseDocumentNumber = immovable.Frequency;
            }
            if (!string.IsNullOrEmpty(immovable.Period))
            {
                immovableItem.PurchaseDocumentDate = immovable.Period;
            }
            if (!string.IsNullOrEmpty(immovable.Reason))
            {
                immovableItem.Area = immovable.Reason;
            }
            if (!string.IsNullOrEmpty(immovable.Terms))
            {
                immovableItem.PriceByManager = immovable.Terms;
            }
            if (!string.IsNullOrEmpty(immovable.Creditor))
            {
                immovableItem.Description = immovable.Creditor;
            }
            if (!string.IsNullOrEmpty(immovable.Amount))
            {
                immovableItem.OwnershipAmount = immovable.Amount;
            }
            if (!string.IsNullOrEmpty(immovable.Account))
            {
                immovableItem.OwnershipType = immovable.Account;
            }
            if (!string.IsNullOrEmpty(immovable.Code))
            {
                immovableItem.ItemType = immovable.Code;
            }
            immovableItem.ReportString = immovableItem.GetReportString();
            immovableItem.MortgageeItem = ToMortgagee(caseFile);
            item.T = JsonConvert.SerializeObject(immovableItem);
            // Creditor text also goes into the row's h member.
            if (!string.IsNullOrEmpty(immovable.Creditor))
            {
                item.h = immovable.Creditor;
            }
            item.e = 0d;
            item.F = 0d;
            item.f = 0d;
            item.K = 0d;
            item.p = (short)0;
            property.A.A(item);
            if (hasErrors)
            {
                errors.AppendLine(FormatLineError(lineNumber));
            }
        }

        /// <summary>
        /// Загрузка движимого имущества
        /// </summary>
        private void ImportMovableProperty(IncomeSet movables, DebtAccount property, IList<CaseFile> caseFiles, ref short itemNumber, StringBuilder errors)
        {
            // Seven lists are imported in this order; the type name passed for each list is also
            // that list's error heading and its fallback row title.
            StringBuilder wagesErrors = new StringBuilder();
            for (int i = 0; i < movables.Wages.Count; i++)
            {
                AddMovableItem(property, ref itemNumber, wagesErrors, (Income)movables.Wages[i], FindCaseFile(caseFiles, movables.Wages[i].Code), StringTable.bjQ(), i + 1);
            }
            if (wagesErrors.Length != 0)
            {
                errors.AppendLine(StringTable.bjQ());
                errors.AppendLine(SortLines(wagesErrors));
            }

            StringBuilder secondErrors = new StringBuilder();
            for (int i = 0; i < movables.aand.Count; i++)
            {
                AddMovableItem(property, ref itemNumber, secondErrors, (Income)movables.aand[i], FindCaseFile(caseFiles, movables.aand[i].Code), StringTable.bjq(), i + 1);
            }
            if (secondErrors.Length != 0)
            {
                errors.AppendLine(StringTable.bjq());
                errors.AppendLine(SortLines(secondErrors));
            }

            StringBuilder thirdErrors = new StringBuilder();
            for (int i = 0; i < movables.aane.Count; i++)
            {
                AddMovableItem(property, ref itemNumber, thirdErrors, (Income)movables.aane[i], FindCaseFile(caseFiles, movables.aane[i].Code), StringTable.duf(), i + 1);
            }
            if (thirdErrors.Length != 0)
            {
                errors.AppendLine(StringTable.duf());
                errors.AppendLine(SortLines(thirdErrors));
            }

            StringBuilder fourthErrors = new StringBuilder();
            for (int i = 0; i < movables.aanf.Count; i++)
            {
                AddMovableItem(property, ref itemNumber, fourthErrors, (Income)movables.aanf[i], FindCaseFile(caseFiles, movables.aanf[i].Code), StringTable.atQ(), i + 1);
            }
            if (fourthErrors.Length != 0)
            {
                errors.AppendLine(StringTable.atQ());
                errors.AppendLine(SortLines(fourthErrors));
            }

            StringBuilder fifthErrors = new StringBuilder();
            for (int i = 0; i < movables.aang.Count; i++)
            {
                AddMovableItem(property, ref itemNumber, fifthErrors, (Income)movables.aang[i], FindCaseFile(caseFiles, movables.aang[i].Code), StringTable.atq(), i + 1);
            }
            if (fifthErrors.Length != 0)
            {
                errors.AppendLine(StringTable.atq());
                errors.AppendLine(SortLines(fifthErrors));
            }

            StringBuilder alimonyErrors = new StringBuilder();
            for (int i = 0; i < movables.Alimony.Count; i++)
            {
                AddMovableItem(property, ref itemNumber, alimonyErrors, (Income)movables.Alimony[i], FindCaseFile(caseFiles, movables.Alimony[i].Code), StringTable.atR(), i + 1);
            }
            if (alimonyErrors.Length != 0)
            {
                errors.AppendLine(StringTable.atR());
                errors.AppendLine(SortLines(alimonyErrors));
            }

            StringBuilder lastErrors = new StringBuilder();
            for (int i = 0; i < movables.aani.Count; i++)
            {
                AddMovableItem(property, ref itemNumber, lastErrors, (Income)movables.aani[i], FindCaseFile(caseFiles, movables.aani[i].Code), StringTable.duG(), i + 1);
            }
            if (lastErrors.Length != 0)
            {
                errors.AppendLine(StringTable.duG());
                errors.AppendLine(SortLines(lastErrors));
            }
        }

        private void AddMovableItem(DebtAccount property, ref short itemNumber, StringBuilder errors, Income movable, CaseFile caseFile, string typeName, int lineNumber)
        {
            bool hasErrors = false;
            DebtAccount.ItemListRow item = RecordRepository2.CreateRecord(property);
            // The row title is Label, or typeName when Label is empty, while the item's own Name
            // keeps Label as given.
            if (!string.IsNullOrEmpty(movable.Label))
            {
                item.C = movable.Label;
            }
            else
            {
                item.C = typeName;
            }
            Guid groupId = RecordHelper.GetEnumGuid(RecordHelper.AssetKind.MovableProperty);
            item.a = MatchedRecord.IdentifierValue4;
            item.B = groupId;
            item.b = (long)itemNumber;
            item.U = true;
            MovableItem movableItem = new MovableItem();
            movableItem.Name = movable.Label;
            movableItem.GroupId = groupId;
            if (!string.IsNullOrEmpty(movable.Currency))
            {
                movableItem.ItemType = movable.Currency;
            }
            movableItem.Address = ToAddress(movable.Details);
            if (!string.IsNullOrEmpty(movable.Reason))
            {
                movableItem.PriceByManager = movable.Reason;
            }
            if (!string.IsNullOrEmpty(movable.Start))
            {
                movableItem.MadeYear = movable.Start;
            }
            if (!string.IsNullOrEmpty(movable.Status))
            {
                movableItem.VehicleNumber = movable.Status;
            }
            if (!string.IsNullOrEmpty(movable.Employer))
            {
                movableItem.VehicleModel = movable.Employer;
            }
            if (!string.IsNullOrEmpty(movable.Account))
            {
                movableItem.Description = movable.Account;
            }
            if (!string.IsNullOrEmpty(movable.Amount))
            {
                movableItem.OwnershipAmount = movable.Amount;
            }
            if (!string.IsNullOrEmpty(movable.Note))
            {
                movableItem.OwnershipType = movable.Note;
            }
            movableItem.MortgageeItem = ToMortgagee(caseFile);
            movableItem.ReportString = movableItem.GetReportString();
            // itemNumber advances before validation, so a flagged row still uses up a number.
            itemNumber = (short)(itemNumber + 1);
            // Start has to match the CachedString1047() pattern to be parsed as a short into D;
            // otherwise the line is flagged and D is left untouched.
            if (new Regex(StringTable.CachedString1047()).IsMatch(movable.Start))
            {
                item.D = short.Parse(movable.Start);
            }
            else
            {
                hasErrors = true;
            }
            item.E = 0d;
            double price;
            // Reason is parsed after '.' becomes ','; an empty Reason leaves E at 0 without
            // flagging the line.
            if (double.TryParse(movable.Reason.Replace('.', ','), out price))
            {
                item.E = price;
            }
            else
            {
                hasErrors = hasErrors || !string.IsNullOrEmpty(movable.Reason);
            }
            item.v = item.E;
            // Appends dug() and Account to whatever h holds on the new row.
            item.h = string.Concat(item.h, StringTable.dug(), movable.Account);
            item.e = 0d;
            item.F = 0d;
            item.f = 0d;
            item.K = 0d;
            item.T = JsonConvert.SerializeObject(movableItem);
            item.p = (short)0;
            property.A.A(item);
            if (hasErrors)
            {
                errors.AppendLine(FormatLineError(lineNumber));
            }
        }

        /// <summary>
        /// Maps party details onto an AddressEng; with null details, the newly constructed address
        /// is returned unchanged.
        /// </summary>
        private AddressEng ToAddress(PartyDetails details)
        {
            AddressEng address = new AddressEng();
            if (details != null)
            {
                address.FullAddress = details.Occupation;
                address.FlatNumber = details.Email;
                address.KorpusNumber = details.Phone;
                address.HouseNumber = details.aama;
                if (details.Trustee != null)
                {
                    address.Street.Id = details.Trustee.A;
                    address.Street.Text = details.Trustee.a;
                }
                if (details.Employer != null)
                {
                    address.Area.Id = details.Employer.A;
                    address.Area.Text = details.Employer.a;
                }
                if (details.Lender != null)
                {
                    address.City.Id = details.Lender.A;
                    address.City.Text = details.Lender.a;
                }
                // Region Id is the name looked up through EntryLookup.GetName, falling back to the
                // raw Spouse text, or empty, when the lookup yields nothing; Text always keeps the
                // raw value.
                if (details.Spouse != null)
                {
                    address.Region.Id = EntryLookup.GetName(details.Spouse.a, false);
                    if (string.IsNullOrEmpty(address.Region.Id))
                    {
                        address.Region.Id = details.Spouse.a ?? string.Empty;
                    }
                    address.Region.Text = details.Spouse.a;
                }
                if (details.Primary != null)
                {
                    address.Country.Id = details.Primary.A;
                    address.Country.Text = details.Primary.a;
                }
                // Town is assigned in every case, with empty strings when Attorney is null, while
                // the other parts keep their constructed values when their source is null.
                address.Town.Id = details.Attorney?.A ?? string.Empty;
                address.Town.Text = details.Attorney?.a ?? string.Empty;
            }
            return address;
        }

        private MortgageeItem ToMortgagee(CaseFile caseFile)
        {
            MortgageeItem mortgagee = new MortgageeItem();
            // Without a case file an empty MortgageeItem is returned, with no Address object.
            if (caseFile == null)
            {
                return mortgagee;
            }
            if (!string.IsNullOrEmpty(caseFile.Status))
            {
                mortgagee.Name = caseFile.Status;
            }
            if (!string.IsNullOrEmpty(caseFile.Notes))
            {
                mortgagee.Inn = caseFile.Notes;
            }
            // With a case file, Address is always created and then filled only from the detail
            // parts that are present.
            mortgagee.Address = new MortgageeAddress();
            if (caseFile.Details != null)
            {
                PartyDetails details = caseFile.Details;
                if (details.Spouse != null)
                {
                    mortgagee.Address.Регион = details.Spouse.a;
                }
                if (details.Attorney != null)
                {
                    mortgagee.Address.Район = details.Attorney.a;
                }
                if (details.Lender != null)
                {
                    mortgagee.Address.Город = details.Lender.a;
                }
                if (details.Trustee != null)
                {
                    mortgagee.Address.Улица = details.Trustee.a;
                }
                if (!string.IsNullOrEmpty(details.aama))
                {
                    mortgagee.Address.Дом = details.aama;
                }
                if (!string.IsNullOrEmpty(details.Phone))
                {
                    mortgagee.Address.Корпус = details.Phone;
                }
                if (!string.IsNullOrEmpty(details.Email))
                {
                    mortgagee.Address.Квартира = details.Email;
                }
                if (!string.IsNullOrEmpty(details.Occupation))
                {
                    mortgagee.Address.полныйАдрес = details.Occupation;
                }
            }
            if (!string.IsNullOrEmpty(caseFile.Reference))
            {
                mortgagee.Agreement = caseFile.Reference;
            }
            return mortgagee;
        }

        /// <summary>
        /// Загрузка счетов должника
        /// </summary>
        private void ImportAccounts(IList<Asset> accountList, DebtAccount property, BankContactCollection contacts, AccountSet accounts, ref short itemNumber, StringBuilder errors)
        {
            int lineNumber = -1;
            foreach (Asset account in accountList)
            {
                bool hasErrors = false;
                DebtAccount.ItemListRow item = RecordRepository2.CreateRecord(property);
                // Both aank and Reference are required; if either is empty, the line is flagged.
                if (account.aank == string.Empty || account.Reference == string.Empty)
                {
                    hasErrors = true;
                }
                // The row title combines aank and Reference through the duH() format.
                string name = string.Format(StringTable.duH(), account.aank, account.Reference);
                item.C = name;
                item.a = MatchedRecord.IdentifierValue4;
                Guid groupId = RecordHelper.GetEnumGuid(RecordHelper.AssetKind.Cash);
                item.B = groupId;
                // Post-increment: this row gets the current number and the counter moves on.
                item.b = (long)itemNumber++;
                item.U = true;
                // l is 1 here, while FillCashRow sets 2 on its rows in the same Cash group.
                item.l = 1;
                item.k = account.Description;
                double balance;
                // Notes is parsed into K and copied to v; an empty Notes gives 0 without flagging
                // the line.
                if (double.TryParse(account.Notes.Replace('.', ','), out balance))
                {
                    item.K = balance;
                }
                else
                {
                    hasErrors = hasErrors || account.Notes != string.Empty;
                    item.K = 0d;
                }
                item.v = item.K;
                // Finds or creates the debtor account entry, adding a bank contact if needed; its
                // id links both the row and the serialized item to that account.
                Guid accountId = GetOrCreateDebtorAccount(account, ref hasErrors, contacts, accounts);
                item.L = accountId;
                // Subgroup 0 is the only value for which CreateAccountItem sets DebtorAccountId.
                AccountItem accountItem = CreateAccountItem(0, account, accountId, groupId, name);
                string descriptionFormat = StringTable.duh();
                // Appends the duh() format filled with Status and Owner, each with its label only
                // when non-empty.
                item.h += string.Format(descriptionFormat,
                    account.Status != string.Empty ? string.Concat(StringTable.duI(), account.Status) : string.Empty,
                    account.Owner != string.Empty ? string.Concat(StringTable.duF(), account.Owner) : string.Empty);
                item.E = 0d;
                item.e = 0d;
                item.F = 0d;
                item.f = 0d;
                item.p = (short)0;
                item.T = JsonConvert.SerializeObject(accountItem);
                property.A.A(item);
                lineNumber = lineNumber == -1 ? accountList.IndexOf(account) + 1 : lineNumber + 1;
                if (hasErrors)
                {
                    errors.AppendLine(FormatLineError(lineNumber));
                }
            }
        }

        private AccountItem CreateAccountItem(int subGroup, Asset account, Guid accountId, Guid groupId, string name)
        {
            AccountItem accountItem = new AccountItem();
            if (!string.IsNullOrEmpty(account.aank))
            {
                accountItem.Name = account.aank;
            }
            // Balance keeps the raw Notes text rather than the parsed number.
            accountItem.Balance = account.Notes;
            accountItem.Address = ToAddress(account.Details);
            accountItem.AccountItemSubGroup = subGroup;
            accountItem.AccountNumber = account.Reference;
            accountItem.ReportString = accountItem.GetReportString();
            accountItem.GroupId = groupId;
            accountItem.CurrencyName = account.Description;
            if (!string.IsNullOrEmpty(account.Owner))
            {
                accountItem.Description = account.Owner;
            }
            // Only subgroup 0 records the account id.
            if (subGroup == 0)
            {
                accountItem.DebtorAccountId = accountId;
            }
            if (!string.IsNullOrEmpty(account.Status))
            {
                accountItem.DateOpening = account.Status;
            }
            return accountItem;
        }

        /// <summary>
        /// Загрузка долей участия
        /// </summary>
        private void ImportShares(IList<Vehicle> shares, DebtAccount property, ref short itemNumber, StringBuilder errors)
        {
            int lineNumber = -1;
            foreach (Vehicle share in shares)
            {
                bool hasErrors = false;
                DebtAccount.ItemListRow item = RecordRepository2.CreateRecord(property);
                // Eight legal-form texts, rebuilt for every share; Model selects one of them by
                // index.
                string[] legalForms = new string[] { StringTable.dui(), StringTable.duJ(), StringTable.duj(), StringTable.duK(), StringTable.duk(), StringTable.duL(), StringTable.dul(), StringTable.duM() };
                // Label and Details.Occupation must both be non-empty, or the line is flagged.
                if (share.Label == string.Empty || share.Details.Occupation == string.Empty)
                {
                    hasErrors = true;
                }
                // Year, when set, is declined with Padezh.PrepositionalNoPreposition for the
                // title.
                string ownerForm = string.IsNullOrEmpty(share.Year) ? string.Empty : TextUtils.DeclinePhrase(share.Year, Padezh.PrepositionalNoPreposition);
                // Model is an index into the eight legal forms above; non-empty text that is not a
                // number flags the line.
                string legalForm = string.Empty;
                int formIndex;
                if (int.TryParse(share.Model, out formIndex))
                {
                    // The selected form is declined with Padezh.Genitive.
                    legalForm = TextUtils.DeclinePhrase(legalForms[formIndex], Padezh.Genitive);
                }
                else
                {
                    hasErrors = hasErrors || !string.IsNullOrEmpty(share.Model);
                }
                // The title fills dum() with the declined Year, the declined legal form, Label and
                // the address text.
                item.C = string.Format(StringTable.dum(), new object[] { ownerForm, legalForm, share.Label, share.Details.Occupation });
                item.a = MatchedRecord.IdentifierValue4;
                Guid groupId = RecordHelper.GetEnumGuid(RecordHelper.AssetKind.Shares);
                item.B = groupId;
                item.b = (long)itemNumber;
                item.U = true;
                itemNumber = (short)(itemNumber + 1);
                string descriptionFormat = StringTable.duN();
                // The description holds up to eight labelled parts, each empty when its source is
                // empty; the first pairs Year, declined with Padezh.Genitive, with Value.
                item.h += string.Format(descriptionFormat, new object[]
                {
                    share.Value != string.Empty ? string.Concat(TextUtils.DeclinePhrase(share.Year, Padezh.Genitive), StringTable.bDy(), share.Value) : string.Empty,
                    share.Vin != string.Empty ? string.Concat(StringTable.dun(), share.Vin) : string.Empty,
                    share.Color != string.Empty ? string.Concat(StringTable.duO(), share.Color) : string.Empty,
                    share.Plate != string.Empty ? string.Concat(StringTable.duo(), share.Plate) : string.Empty,
                    share.State != string.Empty ? string.Concat(StringTable.duP(), share.State) : string.Empty,
                    share.Owner != string.Empty ? string.Concat(StringTable.dup(), share.Owner) : string.Empty,
                    share.Lienholder != string.Empty ? string.Concat(StringTable.duQ(), share.Lienholder) : string.Empty,
                    share.Make != string.Empty ? string.Concat(StringTable.duF(), share.Make) : string.Empty
                });
                double value = 0d;
                item.K = 0d;
                // Value, parsed after '.' becomes ',', fills K, E and v; a value that fails to
                // parse leaves all three at 0 and does not flag the line.
                if (double.TryParse(share.Value.Replace('.', ','), out value))
                {
                    item.K = value;
                }
                item.E = value;
                item.v = value;
                item.e = 0d;
                item.F = 0d;
                item.f = 0d;
                item.p = (short)0;
                SharesItem sharesItem = new SharesItem();
                sharesItem.GroupId = groupId;
                if (!string.IsNullOrEmpty(share.Value))
                {
                    // Value is kept as text in both Price and CapitalSum, and Label in both Name
                    // and ShortName.
                    sharesItem.Price = sharesItem.CapitalSum = share.Value;
                }
                if (!string.IsNullOrEmpty(share.Make))
                {
                    sharesItem.Description = share.Make;
                }
                if (!string.IsNullOrEmpty(share.Color))
                {
                    sharesItem.ProportionNominal = share.Color;
                }
                if (!string.IsNullOrEmpty(share.Vin))
                {
                    sharesItem.ProportionPortion = share.Vin;
                }
                if (!string.IsNullOrEmpty(share.Plate))
                {
                    sharesItem.ProportionStock = share.Plate;
                }
                if (!string.IsNullOrEmpty(share.Label))
                {
                    sharesItem.Name = sharesItem.ShortName = share.Label;
                }
                if (!string.IsNullOrEmpty(share.Model))
                {
                    sharesItem.FormIncorporation = share.Model;
                }
                if (!string.IsNullOrEmpty(share.Owner))
                {
                    sharesItem.DocumentDate = share.Owner;
                }
                if (!string.IsNullOrEmpty(share.Lienholder))
                {
                    sharesItem.DocumentNumber = share.Lienholder;
                }
                if (!string.IsNullOrEmpty(share.Make))
                {
                    sharesItem.Description = share.Make;
                }
                sharesItem.Address = ToAddress(share.Details);
                sharesItem.ReportString = sharesItem.GetReportString();
                item.T = JsonConvert.SerializeObject(sharesItem);
                property.A.A(item);
                lineNumber = lineNumber == -1 ? shares.IndexOf(share) + 1 : lineNumber + 1;
                if (hasErrors)
                {
                    errors.AppendLine(FormatLineError(lineNumber));
                }
            }
        }

        /// <summary>
        /// Загрузка ценных бумаг
        /// </summary>
        private void ImportSecurities(IList<Insurance2> securities, DebtAccount property, ItemGroup itemGroup, IList<CaseFile> caseFiles, ref short itemNumber, StringBuilder errors)
        {
            // An empty list adds nothing.
            if (securities.Any())
            {
                int lineNumber = -1;
                foreach (Insurance2 security in securities)
                {
                    DebtAccount.ItemListRow item = RecordRepository2.CreateRecord(property);
                    // An empty Carrier flags the line from the start.
                    bool hasErrors = security.Carrier == string.Empty;
                    // The title is Notes, then d(), then Carrier declined with Padezh.Genitive.
                    item.C = string.Concat(security.Notes, StringTable.d(), TextUtils.DeclinePhrase(security.Carrier, Padezh.Genitive));
                    item.a = MatchedRecord.IdentifierValue4;
                    Guid groupId = RecordHelper.GetEnumGuid(RecordHelper.AssetKind.OtherSecurities);
                    item.B = groupId;
                    item.b = (long)itemNumber;
                    item.U = true;
                    itemNumber = (short)(itemNumber + 1);
                    double price;
                    // Coverage is parsed into E and v and Holder into d; both must parse, so an
                    // empty value in either flags the line.
                    if (double.TryParse(security.Coverage.Replace('.', ','), out price))
                    {
                        item.E = price;
                        item.v = price;
                    }
                    else
                    {
                        hasErrors = true;
                    }
                    double count;
                    if (double.TryParse(security.Holder.Replace('.', ','), out count))
                    {
                        item.d = count;
                    }
                    else
                    {
                        hasErrors = true;
                    }
                    // k receives the same fixed text on every security row.
                    item.k = StringTable.CbZ();
                    item.h = string.Concat(item.h, StringTable.duq(),
                        security.PolicyNumber != string.Empty ? string.Concat(StringTable.duR(), security.PolicyNumber) : string.Empty,
                        security.Label != string.Empty ? string.Concat(StringTable.duF(), security.Label) : string.Empty);
                    item.K = 0d;
                    item.e = 0d;
                    item.F = 0d;
                    item.f = 0d;
                    item.p = (short)0;
                    OtherSecuritiesItem securitiesItem = new OtherSecuritiesItem();
                    securitiesItem.GroupId = groupId;
                    if (!string.IsNullOrEmpty(security.Notes))
                    {
                        securitiesItem.Name = security.Notes;
                    }
                    if (!string.IsNullOrEmpty(security.Label))
                    {
                        securitiesItem.Description = security.Label;
                    }
                    string address = string.Empty;
                    if (security.Details != null)
                    {
                        address = security.Details.Occupation;
                    }
                    // When the details carry address text, the description becomes Label, then
                    // LocalText527() if Label was set, then dur() and the address.
                    if (!string.IsNullOrEmpty(address))
                    {
                        if (!string.IsNullOrEmpty(securitiesItem.Description))
                        {
                            securitiesItem.Description += StringTable.LocalText527();
                        }
                        securitiesItem.Description = string.Concat(securitiesItem.Description, StringTable.dur(), address);
                    }
                    securitiesItem.Address = ToAddress(security.Details);
                    if (!string.IsNullOrEmpty(security.PolicyNumber))
                    {
                        securitiesItem.Nominal = security.PolicyNumber;
                    }
                    if (!string.IsNullOrEmpty(security.Carrier))
                    {
                        securitiesItem.PersonReleasedSecurity = security.Carrier;
                    }
                    if (!string.IsNullOrEmpty(security.Coverage))
                    {
                        securitiesItem.Price = security.Coverage;
                    }
                    if (!string.IsNullOrEmpty(security.Holder))
                    {
                        securitiesItem.Total = security.Holder;
                    }
                    securitiesItem.ReportString = securitiesItem.GetReportString();
                    item.T = JsonConvert.SerializeObject(securitiesItem);
                    property.A.A(item);
                    lineNumber = lineNumber == -1 ? securities.IndexOf(security) + 1 : lineNumber + 1;
                    if (hasErrors)
                    {
                        errors.AppendLine(FormatLineError(lineNumber));
                    }
                }
            }
        }

        /// <summary>
        /// Загрузка наличных средств и ценностей
        /// </summary>
        private void ImportCashAndValuables(ExpenseSet valuables, DebtAccount property, ItemGroup itemGroup, IList<CaseFile> caseFiles, ref short itemNumber, StringBuilder errors)
        {
            // One hasErrors flag is passed by reference through every cash row, and its final
            // value is then handed to each valuables list, where it is the starting flag for that
            // list's rows.
            bool hasErrors = false;
            for (int i = 0; i < valuables.aann.Count; i++)
            {
                HousingExpense cash = valuables.aann[i];
                DebtAccount.ItemListRow item = RecordRepository2.CreateRecord(property);
                StringBuilder cashErrors = new StringBuilder();
                // Each cash row gets a fresh error builder and, when flagged, its own heading
                // block.
                FillCashRow(item, cash, ref itemNumber, ref hasErrors);
                // The cash entry goes through AddValuableRow as a Household, which adds the row to
                // property and uses position i + 1 as its line number.
                AddValuableRow(property, cashErrors, (Household)cash, item, valuables.aann.Cast<Household>().ToList(), i, hasErrors);
                if (cashErrors.Length != 0)
                {
                    errors.AppendLine(StringTable.BPK());
                    errors.AppendLine(SortLines(cashErrors));
                }
            }

            string title = StringTable.ati();

            StringBuilder secondErrors = new StringBuilder();
            // Four valuables lists follow, each with its own type name, error builder and heading,
            // while itemNumber keeps counting across them; LocalText511() here is also the Period
            // value that FillValuableRow compares against.
            ImportValuables(valuables.aano.Cast<Household>().ToList(), property, StringTable.LocalText511(), caseFiles, ref itemNumber, secondErrors, title, hasErrors);
            if (secondErrors.Length != 0)
            {
                errors.AppendLine(StringTable.atm());
                errors.AppendLine(SortLines(secondErrors));
            }

            StringBuilder foodErrors = new StringBuilder();
            ImportValuables(valuables.Food.Cast<Household>().ToList(), property, StringTable.aGo(), caseFiles, ref itemNumber, foodErrors, title, hasErrors);
            if (foodErrors.Length != 0)
            {
                errors.AppendLine(StringTable.atN());
                errors.AppendLine(SortLines(foodErrors));
            }

            StringBuilder transportErrors = new StringBuilder();
            ImportValuables(valuables.Transport.Cast<Household>().ToList(), property, StringTable.Bpa(), caseFiles, ref itemNumber, transportErrors, title, hasErrors);
            if (transportErrors.Length != 0)
            {
                errors.AppendLine(StringTable.atn());
                errors.AppendLine(SortLines(transportErrors));
            }

            StringBuilder medicalErrors = new StringBuilder();
            ImportValuables(valuables.Medical.Cast<Household>().ToList(), property, StringTable.ra(), caseFiles, ref itemNumber, medicalErrors, title, hasErrors);
            if (medicalErrors.Length != 0)
            {
                errors.AppendLine(StringTable.atO());
                errors.AppendLine(SortLines(medicalErrors));
            }
        }

        private void ImportValuables(IList<Household> valuables, DebtAccount property, string typeName, IList<CaseFile> caseFiles, ref short itemNumber, StringBuilder errors, string title, bool hasErrors)
        {
            // All four valuables lists use the ValuableProperty group, and each entry's case file
            // is found by its Notes.
            Guid groupId = RecordHelper.GetEnumGuid(RecordHelper.AssetKind.ValuableProperty);
            for (int i = 0; i < valuables.Count; i++)
            {
                Household valuable = valuables[i];
                CaseFile caseFile = FindCaseFile(caseFiles, valuable.Notes);
                DebtAccount.ItemListRow item = RecordRepository2.CreateRecord(property);
                // hasErrors is passed by reference within this list, so a flag set on one entry
                // carries over to the entries after it.
                FillValuableRow(item, valuable, groupId, typeName, caseFile, ref itemNumber, ref hasErrors);
                AddValuableRow(property, errors, valuable, item, valuables, i, hasErrors);
            }
        }

        private void AddValuableRow(DebtAccount property, StringBuilder errors, Household valuable, DebtAccount.ItemListRow item, IList<Household> valuables, int index, bool hasErrors)
        {
            string storageFormat = StringTable.duS();
            // Period is parsed as an int: 0 selects the address text from Details, and any other
            // number fills duS() with City, State, Zip and Phone. A Period that is not a number
            // makes int.Parse throw.
            string storage = int.Parse(valuable.Period) == 0 ? valuable.Details.Occupation : string.Format(storageFormat, new object[]
            {
                valuable.City != string.Empty ? string.Concat(StringTable.dus(), valuable.City) : string.Empty,
                valuable.State != string.Empty ? string.Concat(StringTable.duT(), valuable.State) : string.Empty,
                valuable.Zip != string.Empty ? string.Concat(StringTable.duQ(), valuable.Zip) : string.Empty,
                valuable.Phone != string.Empty ? string.Concat(StringTable.dup(), valuable.Phone) : string.Empty
            });
            // Appends duq(), the storage text with its label and Email with its label, skipping
            // empty parts.
            item.h = string.Concat(item.h, StringTable.duq(),
                storage != string.Empty ? string.Concat(StringTable.dut(), storage) : string.Empty,
                valuable.Email != string.Empty ? string.Concat(StringTable.duF(), valuable.Email) : string.Empty);
            // Rows are added to property here, not in the fill methods.
            property.A.A(item);
            // Callers pass 0-based positions, so the line number is the position plus one.
            index = index == -1 ? valuables.IndexOf(valuable) + 1 : index + 1;
            if (hasErrors)
            {
                errors.AppendLine(FormatLineError(index));
            }
        }

        private void FillCashRow(DebtAccount.ItemListRow item, HousingExpense cash, ref short itemNumber, ref bool hasErrors)
        {
            item.a = MatchedRecord.IdentifierValue4;
            Guid groupId = RecordHelper.GetEnumGuid(RecordHelper.AssetKind.Cash);
            item.B = groupId;
            // l is 2 here and 1 on the account rows that ImportAccounts puts in the same Cash
            // group.
            item.l = 2;
            item.b = (long)itemNumber++;
            item.U = true;
            item.C = cash.aant;
            double balance;
            // Address goes through F.A into K; an empty value does not flag the line, and K
            // becomes 0 when F.A returns false.
            if (App.ClaimQueries.F.A(cash.Address, out balance))
            {
                item.K = balance;
            }
            else
            {
                hasErrors = hasErrors || cash.Address != string.Empty;
                item.K = 0d;
            }
            // v takes balance as returned through the out parameter, even when F.A returned false.
            item.v = balance;
            item.E = 0d;
            item.e = 0d;
            item.F = 0d;
            item.f = 0d;
            // The item uses subgroup 1 and keeps the raw Address text as Balance.
            AccountItem accountItem = new AccountItem();
            accountItem.GroupId = groupId;
            accountItem.Name = cash.aant;
            accountItem.Description = cash.Email;
            accountItem.AccountItemSubGroup = 1;
            accountItem.Balance = cash.Address;
            accountItem.ReportString = accountItem.GetReportString();
            item.T = JsonConvert.SerializeObject(accountItem);
            item.p = (short)0;
        }

        private void FillValuableRow(DebtAccount.ItemListRow item, Household valuable, Guid groupId, string typeName, CaseFile caseFile, ref short itemNumber, ref bool hasErrors)
        {
            item.a = MatchedRecord.IdentifierValue4;
            item.B = groupId;
            item.b = (long)itemNumber++;
            item.U = true;
            // An empty aant flags the line; the row title is aant as given.
            if (valuable.aant == string.Empty)
            {
                hasErrors = true;
            }
            item.C = valuable.aant;
            double price = 0d;
            // Address is parsed into E and v; an empty value gives 0 without flagging the line.
            if (double.TryParse(valuable.Address.Replace('.', ','), out price))
            {
                item.E = price;
            }
            else
            {
                hasErrors = hasErrors || valuable.Address != string.Empty;
                item.E = 0d;
            }
            item.v = item.E;
            item.K = 0d;
            item.e = 0d;
            item.F = 0d;
            item.f = 0d;
            ValueableItem valuableItem = new ValueableItem();
            // A Period equal to LocalText511() selects address storage, filling both Address and
            // StorageAddress from Details; any other value selects BankDepositBox.
            if (valuable.Period == StringTable.LocalText511())
            {
                valuableItem.StorageType = ValueableStorageType.Address;
                valuableItem.Address = ToAddress(valuable.Details);
                valuableItem.StorageAddress = ToAddress(valuable.Details);
            }
            else
            {
                // The requisites text is State, then Vi() and Phone, then BnU() and Zip, each only
                // when set.
                valuableItem.StorageType = ValueableStorageType.BankDepositBox;
                if (!string.IsNullOrEmpty(valuable.City))
                {
                    valuableItem.StorageCreditInstitution = valuable.City;
                }
                if (!string.IsNullOrEmpty(valuable.State))
                {
                    valuableItem.StorageRequisitet = valuable.State;
                }
                if (!string.IsNullOrEmpty(valuable.Phone))
                {
                    valuableItem.StorageRequisitet = valuableItem.StorageRequisitet + StringTable.Vi() + valuable.Phone;
                }
                if (!string.IsNullOrEmpty(valuable.Zip))
                {
                    valuableItem.StorageRequisitet = valuableItem.StorageRequisitet + StringTable.BnU() + valuable.Zip;
                }
            }
            valuableItem.GroupId = groupId;
            valuableItem.PriceByManager = valuable.Address;
            valuableItem.Name = valuable.aant;
            valuableItem.ItemType = typeName;
            valuableItem.Description = valuable.Email;
            valuableItem.MortgageeItem = ToMortgagee(caseFile);
            valuableItem.ReportString = valuableItem.GetReportString();
            item.T = JsonConvert.SerializeObject(valuableItem);
            item.p = (short)0;
        }

        /// <summary>
        /// Поиск счета должника, при отсутствии - создание счета и банка
        /// </summary>
        private Guid GetOrCreateDebtorAccount(Asset account, ref bool hasErrors, BankContactCollection contacts, AccountSet accounts)
        {
            // Loads the stored accounts for the procedure's B value and matches on Reference and
            // the bank name aank.
            AccountSet existingAccounts = EntryRepository.LoadById(MatchedRecord.B, null);
            AccountSet.AccountEntry existing = existingAccounts.A.Where(x => x.B == account.Reference && x.c == account.aank).FirstOrDefault();
            // A match returns its id and adds nothing; hasErrors is not touched on this path.
            if (existing != null)
            {
                return existing.A;
            }
            // Otherwise a new entry is added to accounts, which DoWork inserts later.
            AccountSet.AccountEntry entry = EntryRepository.NewEntry(accounts);
            accounts.A.A(entry);
            entry.a = MatchedRecord.B;
            entry.B = account.Reference;
            // C is true only when no stored entry and no other new entry of this run has C set
            // while Q() is false. For example, the first new account with no such stored entry
            // gets true, and every later one gets false.
            if (existingAccounts.A.Rows.Cast<AccountSet.AccountEntry>().Any(x => !x.Q() && x.C)
                || accounts.A.Rows.Cast<AccountSet.AccountEntry>().Any(x => x != entry && !x.Q() && x.C))
            {
                entry.C = false;
            }
            else
            {
                entry.C = true;
            }
            entry.g = account.Location;
            entry.I = 0L;
            // The bank contact is searched by name through AddressRepository.LoadByKind; a null
            // result makes a new bank row in contacts.
            BankContactCollection banks = AddressRepository.LoadByKind(account.aank, RecordHelper.CreditorGroup.c);
            if (banks == null)
            {
                BankContactCollection.ContactRow bank = AddressRepository.NewAddressRow(contacts);
                bank.h = account.aank;
                bank.b = account.aank;
                bank.a = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.c);
                // Period must match the bQb() pattern and Reference the CachedString1045() pattern
                // to be stored; a mismatch flags the line, but the bank row is still added.
                if (new Regex(StringTable.bQb()).IsMatch(account.Period))
                {
                    bank.B = account.Period;
                }
                else
                {
                    hasErrors = true;
                }
                if (new Regex(StringTable.CachedString1045()).IsMatch(account.Reference))
                {
                    bank.C = account.Reference;
                }
                else
                {
                    hasErrors = true;
                }
                // The new bank gets a fresh Guid, so the entry can refer to it before it is saved.
                bank.A = Guid.NewGuid();
                // Street, region and city names are each copied into two members; when Trustee,
                // Spouse or Lender is null, the text is empty.
                string street = account.Details.Trustee != null ? account.Details.Trustee.a : string.Empty;
                bank.X = bank.g = street;
                string region = account.Details.Spouse != null ? account.Details.Spouse.a : string.Empty;
                bank.s = bank.f = region;
                string city = account.Details.Lender != null ? account.Details.Lender.a : string.Empty;
                bank.T = bank.G = city;
                contacts.A.A(bank);
                entry.b = bank.A;
            }
            else
            {
                // An existing bank is linked through the id of its first row.
                entry.b = banks.A[0].A;
            }
            entry.c = account.aank;
            entry.F = false;
            return entry.A;
        }

        private string FormatStreetAddress(PartyDetails details)
        {
            // Builds the Trustee name, then duU() and aama, duu() and Phone, duV() and Email, each
            // part only when set; for example, Trustee name T and aama 5 give T, duU(), 5.
            string address = string.Empty;
            if (details.Trustee != null)
            {
                address = details.Trustee.a;
            }
            if (!string.IsNullOrEmpty(details.aama))
            {
                address = address + StringTable.duU() + details.aama;
            }
            if (!string.IsNullOrEmpty(details.Phone))
            {
                address = address + StringTable.duu() + details.Phone;
            }
            if (!string.IsNullOrEmpty(details.Email))
            {
                address = address + StringTable.duV() + details.Email;
            }
            return address;
        }

        private static CaseFile FindCaseFile(IList<CaseFile> caseFiles, string key)
        {
            // An empty or null key yields no case file.
            if (string.IsNullOrEmpty(key))
            {
                return null;
            }
            // A non-empty key with no matching CaseId makes First throw InvalidOperationException,
            // which ends the run through DoWork's catch.
            return caseFiles.Where(x => x.CaseId == key).First();
        }

        private string FormatLineError(int lineNumber)
        {
            // Each error line is the duv() prefix followed by the 1-based line number.
            return StringTable.duv() + lineNumber.ToString();
        }

        private string SortLines(StringBuilder lines)
        {
            // Splits on Environment.NewLine and drops empty entries, so the trailing newline from
            // the last AppendLine disappears.
            List<string> list = new List<string>(lines.ToString().Split(new string[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries));
            // OrderBy is stable, so lines with the same sort key keep their original order.
            return string.Join(Environment.NewLine, list.OrderBy(FirstSortChar).ToArray());
        }

        private static int FirstSortChar(string line)
        {
            // The key is the character code of the first character from the EUo() set; a line with
            // none of them gets 0 and sorts first.
            int index = line.IndexOfAny(StringTable.EUo().ToCharArray());
            if (index >= 0)
            {
                return line[index];
            }
            return 0;
        }

        /// <summary>
        /// Поиск контакта кредитора, при отсутствии - создание
        /// </summary>
        private BankContactCollection.ContactRow GetOrCreateContact(CaseFile caseFile, BankContactCollection contacts, ref bool hasErrors)
        {
            BankContactCollection.ContactRow contact;
            // Without a case file the line is flagged and a blank contact row is added, so the
            // claim can still be linked.
            if (caseFile == null)
            {
                hasErrors = true;
                contact = AddressRepository.NewAddressRow(contacts);
                contacts.A.A(contact);
                return contact;
            }
            // CaseId has to be a Guid string; the Guid constructor throws otherwise.
            Guid contactId = new Guid(caseFile.CaseId);
            BankContactCollection stored = AddressRepository.LoadByKey(contactId, null, null);
            // A stored contact takes precedence; otherwise a contact created earlier in this run
            // with the same id is reused.
            BankContactCollection.ContactRow found = stored.A.ab != 0 ? stored.A[0] : contacts.A.Where(x => x.A == contactId).FirstOrDefault();
            if (found == null)
            {
                BankContactCollection.ContactRow created = AddressRepository.NewAddressRow(contacts);
                created.h = caseFile.Status;
                string[] nameParts = caseFile.Status.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                // When FilingDate equals bjN(), the whole Status becomes the name and group B is
                // used; otherwise Status is split on spaces into name parts.
                if (caseFile.FilingDate == StringTable.bjN())
                {
                    created.b = caseFile.Status;
                    created.a = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.B);
                }
                else
                {
                    created.a = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2);
                    // Fewer than two parts flag the line and leave the name members unset. A third
                    // part is stored only when there are exactly three, so four or more parts keep
                    // only the first two.
                    if (nameParts.Length < 2)
                    {
                        hasErrors = true;
                    }
                    else
                    {
                        created.b = nameParts[0];
                        created.B = nameParts[1];
                        if (nameParts.Length == 3)
                        {
                            created.C = nameParts[2];
                        }
                    }
                }
                // Notes is stored only when its check digits pass; a non-empty value that fails
                // flags the line.
                if (FormValidation.ControlValidator.IsCheckDigitsValid(caseFile.Notes))
                {
                    created.i = caseFile.Notes;
                }
                else
                {
                    hasErrors = hasErrors || caseFile.Notes != string.Empty;
                }
                if (caseFile.Details != null)
                {
                    string street = FormatStreetAddress(caseFile.Details);
                    if (caseFile.Details.Primary != null)
                    {
                        created.Z = created.z = caseFile.Details.Primary.a;
                    }
                    if (caseFile.Details.Spouse != null)
                    {
                        // Same region lookup as in UpdateDebtor: the code goes into Y and y, and
                        // the raw name into s and f.
                        string regionCode = EntryLookup.GetName(caseFile.Details.Spouse.a, false);
                        if (!string.IsNullOrEmpty(regionCode))
                        {
                            short code = Convert.ToInt16(regionCode);
                            created.Y = created.y = (int)code;
                            created.s = created.f = caseFile.Details.Spouse.a;
                        }
                    }
                    // Locality is joined exactly as in UpdateDebtor, with LocalText487() between
                    // non-empty parts.
                    string locality = string.Empty;
                    if (caseFile.Details.Employer != null)
                    {
                        locality = caseFile.Details.Employer.a;
                    }
                    if (caseFile.Details.Lender != null)
                    {
                        if (!string.IsNullOrEmpty(locality))
                        {
                            locality += StringTable.LocalText487();
                        }
                        locality += caseFile.Details.Lender.a;
                    }
                    if (caseFile.Details.Attorney != null)
                    {
                        if (!string.IsNullOrEmpty(locality))
                        {
                            locality += StringTable.LocalText487();
                        }
                        locality += caseFile.Details.Attorney.a;
                    }
                    created.T = created.G = locality;
                    created.X = created.g = street;
                }
                // The new contact keeps the case file's id, and adding it to contacts lets later
                // claims with the same case file find it instead of creating another row.
                created.A = contactId;
                contacts.A.A(created);
                return created;
            }
            return found;
        }
    }
}
