/*
 * Moves debtor and mandate records between ADO.NET readers and commands and their model objects,
 * and adds a small dialog view model, a bank search helper and a service facade over the mandate
 * repository. DebtorRepositoryBase registers a row mapper, an insert action and an update action
 * with its KeyedRepository base, which holds them in lists; every SQL text and parameter name
 * comes from StringTable. AccountRepository's constructor runs after the base one, so those lists
 * end up holding both the debtor handlers and the mandate handlers. AccountService builds blank
 * mandates with every sub-object filled, and derives HouseNumber from Line2 before each write.
 * EditDialogViewModel routes cached RelayCommands to a BankDetailsEditor, and BankLookup formats
 * search text into a dialect-specific query.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using App.DebtDialogs;
using App.DocumentScanning;
using App.Resources;
using App.Sync;
using Reporting;

namespace App.Data5
{
    /// <summary>
    /// Repository for any DebtorRecord type; the constraint lets the handlers below read and write
    /// the DebtorRecord members directly on T0.
    /// </summary>
    public class DebtorRepositoryBase<T0> : KeyedRepository<T0> where T0 : DebtorRecord, new()
    {
        /// <summary>
        /// Handlers are added to the base lists here, before any subclass constructor runs, so a
        /// subclass's handlers always come after these in each list.
        /// </summary>
        public DebtorRepositoryBase(IDbConnection connection)
            : base(connection)
        {
            // Default query parameter: the Guid that KindGuidMap gives for Category.None, stored
            // under the same parameter name that AddDebtorParameters later binds to the item's own
            // Kind.
            QueryParameters.Add(StringTable.wo(), KindGuidMap.ToGuid(Category.None));

            base.rowMappers.Add(new Action<T0, IDataReader>(GetColumnValue));
            base.insertActions.Add(new Action<T0, IDbCommand>(AddKeyParameter));
            base.updateActions.Add(new Action<T0, IDbCommand>(SetUpdateCommand));
        }

        /// <summary>
        /// Row mapper that fills one DebtorRecord from the current reader row through the base
        /// GetColumnValue(name, reader) overload. String columns use "as string", so a null or
        /// non-string value becomes null rather than throwing. The bool casts throw on null, and
        /// the empty catch swallows any exception, which leaves the item holding only the fields
        /// assigned before the failure.
        /// </summary>
        protected void GetColumnValue(T0 item, IDataReader reader)
        {
            try
            {
                item.Label = GetColumnValue(StringTable.LocalText702(), reader) as string;
                item.IsDeleted = (bool)GetColumnValue(StringTable.air(), reader);
                item.Reason = GetColumnValue(StringTable.LocalText705(), reader) as string;
                item.Remarks = GetColumnValue(StringTable.LocalText706(), reader) as string;
                item.Summary = GetColumnValue(StringTable.LocalText704(), reader) as string;

                // A null provider column falls back to a fixed Guid from StringTable; text that is
                // not a valid Guid makes Guid.Parse throw, which ends the mapping in the catch
                // below.
                object providerId = GetColumnValue(StringTable.BiS(), reader);
                ProviderRecord provider = new ProviderRecord();
                if (providerId != null)
                {
                    provider.ProviderId = Guid.Parse(providerId.ToString());
                }
                else
                {
                    provider.ProviderId = Guid.Parse(StringTable.cAl());
                }
                provider.Code = GetColumnValue(StringTable.acG(), reader) as string;
                provider.Url = GetColumnValue(StringTable.acg(), reader) as string;
                provider.Phone = GetColumnValue(StringTable.acH(), reader) as string;
                item.Provider = provider;

                // Both addresses and the party are always new objects built from their own
                // columns; HouseNumber is not read back here.
                item.BillingAddress = new PostalAddress() { Line1 = GetColumnValue(StringTable.ach(), reader) as string, Line2 = GetColumnValue(StringTable.acI(), reader) as string, City = GetColumnValue(StringTable.aci(), reader) as string, PostCode = GetColumnValue(StringTable.acJ(), reader) as string };
                item.ContactAddress = new PostalAddress() { Line1 = GetColumnValue(StringTable.acj(), reader) as string, Line2 = GetColumnValue(StringTable.acK(), reader) as string, City = GetColumnValue(StringTable.ack(), reader) as string, PostCode = GetColumnValue(StringTable.acL(), reader) as string };
                item.Party = new PartyDetails() { Title = GetColumnValue(StringTable.cBS(), reader) as string, FirstName = GetColumnValue(StringTable.aiR(), reader) as string, MiddleName = GetColumnValue(StringTable.aiq(), reader) as string, Suffix = GetColumnValue(StringTable.aiQ(), reader) as string, LastName = GetColumnValue(StringTable.aiS(), reader) as string };

                ModelBase details;
                // A flag column picks the shape of Details: structured bank fields, or a
                // DocumentDetails filled from a single text column through HandleRequest. A null
                // flag fails the cast, so Details stays unset.
                if ((bool)GetColumnValue(StringTable.cBs(), reader))
                {
                    details = new GARTARO.Data.CS.DebtorWorkers.Models.StructedBankDetails() { AccountHolder = GetColumnValue(StringTable.bMw(), reader) as string, BranchName = GetColumnValue(StringTable.bMv(), reader) as string, SortCode = GetColumnValue(StringTable.bMW(), reader) as string, AccountNumber = GetColumnValue(StringTable.bMX(), reader) as string, BankName = GetColumnValue(StringTable.cBT(), reader) as string, ConfirmAccountNumber = GetColumnValue(StringTable.bMx(), reader) as string };
                }
                else
                {
                    DocumentDetails document = new DocumentDetails();
                    document.HandleRequest(GetColumnValue(StringTable.cBt(), reader) as string);
                    details = document;
                }
                item.Details = details;
            }
            catch
            {
            }
        }

        /// <summary>
        /// Insert action. An item with Guid.Empty as its Identifier gets insert text assembled from
        /// twenty fragments; any other item is routed to SetUpdateCommand, so "inserting" a record
        /// that already has an id produces update text.
        /// </summary>
        protected void AddKeyParameter(T0 item, IDbCommand command)
        {
            if (((EntityBase)item).Identifier == Guid.Empty)
            {
                StringBuilder sql = new StringBuilder();
                sql.Append(StringTable.cBU());
                sql.Append(StringTable.cBu());
                sql.Append(StringTable.cBV());
                sql.Append(StringTable.cBv());
                sql.Append(StringTable.cBW());
                sql.Append(StringTable.cBw());
                sql.Append(StringTable.cBX());
                sql.Append(StringTable.cBx());
                sql.Append(StringTable.cBY());
                sql.Append(StringTable.cBy());
                sql.Append(StringTable.cBZ());
                sql.Append(StringTable.cBz());
                sql.Append(StringTable.cbA());
                sql.Append(StringTable.cba());
                sql.Append(StringTable.cbB());
                sql.Append(StringTable.cbb());
                sql.Append(StringTable.cbC());
                sql.Append(StringTable.cbc());
                sql.Append(StringTable.cbD());
                sql.Append(StringTable.cbd());
                command.CommandText = sql.ToString();

                // The Identifier is still empty at this point, so AddDebtorParameters assigns a
                // new Guid and binds it.
                AddDebtorParameters(item, command);
                return;
            }

            SetUpdateCommand(item, command);
        }

        /// <summary>
        /// Binds every debtor column to the command. The six bank strings and the document text
        /// start as empty strings, and only the group that matches the runtime type of Details is
        /// filled; any other Details type leaves all seven empty.
        /// </summary>
        private void AddDebtorParameters(T0 item, IDbCommand command)
        {
            string empty = string.Empty;
            string documentText = empty;
            string confirmAccountNumber = empty;
            string bankName = empty;
            string accountNumber = empty;
            string sortCode = empty;
            string branchName = empty;
            string accountHolder = empty;
            // Checked with "is" and then converted with "as", so bankDetails is non-null inside
            // this branch.
            if (item.Details is GARTARO.Data.CS.DebtorWorkers.Models.StructedBankDetails)
            {
                GARTARO.Data.CS.DebtorWorkers.Models.StructedBankDetails bankDetails = item.Details as GARTARO.Data.CS.DebtorWorkers.Models.StructedBankDetails;

                accountHolder = bankDetails.IsLoaded;
                branchName = bankDetails.BranchName;
                sortCode = bankDetails.SortCode;
                accountNumber = bankDetails.AccountNumber;
                bankName = bankDetails.BankName;
                confirmAccountNumber = bankDetails.ConfirmAccountNumber;
            }
            else if (item.Details is DocumentDetails)
                documentText = (item.Details as DocumentDetails).Cancel();

            // Captured before a new id can be assigned. For a new item the last parameter
            // therefore carries Guid.Empty while the wK parameter carries the fresh Guid; for an
            // existing item both hold the same id, and wK is not added at all.
            Guid previousId = ((EntityBase)item).Identifier;
            if (((EntityBase)item).Identifier == Guid.Empty)
            {
                ((EntityBase)item).Identifier = Guid.NewGuid();
                // Writes the new Guid back onto the item, so the caller can read the id it was
                // given after the insert.
                command.Parameters.Add(CreateParameter(command, StringTable.wK(), DbType.Guid, ((EntityBase)item).Identifier));
            }

            // Thirty-five parameters, added in array order. BillingAddress, ContactAddress, Party,
            // Provider and Details are dereferenced without checks, so a record with any of them
            // null throws NullReferenceException here; this method has no catch.
            new[]
                {
                    CreateParameter(command, StringTable.wo(), DbType.Guid, KindGuidMap.ToGuid(((EntityBase)item).Kind)),
                    CreateParameter(command, StringTable.aDL(), DbType.String, NullToEmpty(item.IsDeleted)),
                    CreateParameter(command, StringTable.acx(), DbType.String, NullToEmpty(item.Summary)),
                    CreateParameter(command, StringTable.aDl(), DbType.String, NullToEmpty(item.Label)),
                    CreateParameter(command, StringTable.CFo(), DbType.Boolean, item.Kind),
                    CreateParameter(command, StringTable.CFp(), DbType.String, NullToEmpty(item.BillingAddress.Line1)),
                    CreateParameter(command, StringTable.cbE(), DbType.String, NullToEmpty(item.BillingAddress.Line2)),
                    CreateParameter(command, StringTable.CFR(), DbType.String, NullToEmpty(item.BillingAddress.City)),
                    CreateParameter(command, StringTable.CFr(), DbType.String, NullToEmpty(item.BillingAddress.PostCode)),
                    CreateParameter(command, StringTable.cbe(), DbType.String, NullToEmpty(item.Party.Title)),
                    CreateParameter(command, StringTable.cbF(), DbType.String, NullToEmpty(item.Party.FirstName)),
                    CreateParameter(command, StringTable.cbf(), DbType.String, NullToEmpty(item.Party.MiddleName)),
                    CreateParameter(command, StringTable.cbG(), DbType.String, NullToEmpty(item.Party.LastName)),
                    CreateParameter(command, StringTable.cbg(), DbType.String, NullToEmpty(item.Party.Suffix)),
                    CreateParameter(command, StringTable.acy(), DbType.String, NullToEmpty(item.Identifier)),
                    CreateParameter(command, StringTable.cbH(), DbType.String, NullToEmpty(accountHolder)),
                    CreateParameter(command, StringTable.cbh(), DbType.String, NullToEmpty(branchName)),
                    CreateParameter(command, StringTable.cbI(), DbType.String, NullToEmpty(sortCode)),
                    CreateParameter(command, StringTable.cbi(), DbType.String, NullToEmpty(accountNumber)),
                    CreateParameter(command, StringTable.cbJ(), DbType.String, NullToEmpty(bankName)),
                    CreateParameter(command, StringTable.cbj(), DbType.String, NullToEmpty(confirmAccountNumber)),
                    CreateParameter(command, StringTable.cbK(), DbType.Boolean, item.Details.IsLoaded),
                    CreateParameter(command, StringTable.cbk(), DbType.String, NullToEmpty(documentText)),
                    CreateParameter(command, StringTable.cbL(), DbType.String, NullToEmpty(item.ContactAddress.Line1)),
                    CreateParameter(command, StringTable.cbl(), DbType.String, NullToEmpty(item.ContactAddress.Line2)),
                    CreateParameter(command, StringTable.cbM(), DbType.String, NullToEmpty(item.ContactAddress.City)),
                    CreateParameter(command, StringTable.cbm(), DbType.String, NullToEmpty(item.ContactAddress.PostCode)),
                    CreateParameter(command, StringTable.cbN(), DbType.Guid, item.Provider.ProviderId),
                    CreateParameter(command, StringTable.adO(), DbType.String, NullToEmpty(item.Provider.Code)),
                    CreateParameter(command, StringTable.ado(), DbType.String, NullToEmpty(item.Provider.Url)),
                    CreateParameter(command, StringTable.cbn(), DbType.String, NullToEmpty(item.Provider.Phone)),
                    CreateParameter(command, StringTable.aCA(), DbType.String, NullToEmpty(((EntityBase)item).Label)),
                    CreateParameter(command, StringTable.cbO(), DbType.Int32, ToDbValue(item.BillingAddress.HouseNumber)),
                    CreateParameter(command, StringTable.cbo(), DbType.Int32, ToDbValue(item.ContactAddress.HouseNumber)),
                    CreateParameter(command, StringTable.aJa(), DbType.Guid, previousId)
                }.ToList().ForEach(delegate(IDbDataParameter parameter)
                {
                    command.Parameters.Add(parameter);
                });
        }

        /// <summary>
        /// Update action. It builds text from cbP, then cbp only for an item with an empty
        /// Identifier, then ten further fragments, and binds the same parameter set as the insert
        /// path.
        /// </summary>
        protected void SetUpdateCommand(T0 item, IDbCommand command)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.cbP());

            // Checked before AddDebtorParameters runs, because that call replaces an empty
            // Identifier. Binding the parameters first would make this test always false.
            if (((EntityBase)item).Identifier == Guid.Empty)
            {
                sql.Append(StringTable.cbp());
            }

            sql.Append(StringTable.cbQ());
            sql.Append(StringTable.cbq());
            sql.Append(StringTable.cbR());
            sql.Append(StringTable.cbr());
            sql.Append(StringTable.cbS());
            sql.Append(StringTable.cbs());
            sql.Append(StringTable.cbT());
            sql.Append(StringTable.cbt());
            sql.Append(StringTable.cbU());
            sql.Append(StringTable.cbu());

            command.CommandText = sql.ToString();

            AddDebtorParameters(item, command);
        }
    }

    /// <summary>
    /// Repository for mandate records. Its constructor sets the table name and the three SQL texts
    /// and adds mandate-specific insert, update, delete and row-mapping handlers after those the
    /// debtor base constructor has already registered.
    /// </summary>
    public class AccountRepository<T0> : DebtorRepositoryBase<T0> where T0 : MandateRecord, new()
    {
        public AccountRepository(IDbConnection connection)
            : base(connection)
        {
            TableName = StringTable.cbV();

            // The Action<T0, IDbCommand> delegate binds to the hiding AddKeyParameter(T0,
            // IDbCommand) below; the Guid overload is chosen for the delete action two lines down.
            base.insertActions.Add(new Action<T0, IDbCommand>(AddKeyParameter));
            base.updateActions.Add(new Action<T0, IDbCommand>(SetUpdateCommand2));
            base.deleteActions.Add(new Action<Guid, IDbCommand>(AddKeyParameter));
            // Refers to the hiding mapper below; the debtor mapper registered by the base
            // constructor stays in the list too.
            base.rowMappers.Add(new Action<T0, IDataReader>(GetColumnValue));

            InsertSql = StringTable.apV();
            UpdateSql = StringTable.cbv();
            DeleteSql = StringTable.aQC();
        }

        #region KeyedRepository<T0> Members

        /// <summary>
        /// Loads one record by id. The query is bound through a one-entry parameter dictionary
        /// under apy and run with a count argument of 1; FirstOrDefault returns null when no row
        /// matches.
        /// </summary>
        public override T0 GetWriteTarget(Guid id)
        {
            Dictionary<string, object> parameters = new Dictionary<string, object>();
            parameters.Add(StringTable.apy(), id);

            return this.WriteRecords(StringTable.cbW(), parameters, 1).FirstOrDefault();
        }

        #endregion

        /// <summary>
        /// Mandate insert action. It gives an item with an empty Identifier a fresh Guid, adjusts
        /// the text for Postgres connections, and binds the nine mandate parameters.
        /// </summary>
        protected new void AddKeyParameter(T0 item, IDbCommand command)
        {
            string sql = StringTable.cbw();

            if (item.Identifier == Guid.Empty)
            {
                item.Identifier = Guid.NewGuid();
            }

            // Only Postgres connections get the fragment replaced; every other connection runs the
            // StringTable text unchanged.
            if (DatabaseHelpers.IsPostgres(base.connection))
            {
                sql = sql.Replace(StringTable.cbX(), StringTable.aQd());
            }

            command.CommandText = sql;

            AddMandateParameters(item, command);
        }

        /// <summary>
        /// Mandate update action. It matches the insert path except for its base text, so updating
        /// a mandate that has no id yet also gives it a new Guid.
        /// </summary>
        protected void SetUpdateCommand2(T0 item, IDbCommand command)
        {
            string sql = StringTable.cbx();

            if (item.Identifier == Guid.Empty)
            {
                item.Identifier = Guid.NewGuid();
            }

            if (DatabaseHelpers.IsPostgres(base.connection))
            {
                sql = sql.Replace(StringTable.cbX(), StringTable.aQd());
            }

            command.CommandText = sql;

            AddMandateParameters(item, command);
        }

        /// <summary>
        /// Binds the nine mandate parameters. Label and Summary are written as DBNull when they are
        /// null or DateTime.MinValue, which mirrors the reader mapping: a NULL date column loads as
        /// MinValue and is saved back as NULL. wK takes the Identifier seen through EntityBase, and
        /// apy takes the one seen through T0.
        /// </summary>
        private void AddMandateParameters(T0 item, IDbCommand command)
        {
            new[] { CreateParameter(command, StringTable.cbY(), DbType.String, NullToEmpty(item.IsDeleted)),
                            CreateParameter(command, StringTable.cby(), DbType.DateTime, (item.Label != null && item.Label != DateTime.MinValue) ? item.Label : (object)DBNull.Value),
                            CreateParameter(command, StringTable.cbZ(), DbType.DateTime, (item.Summary != null && item.Summary != DateTime.MinValue) ? item.Summary : (object)DBNull.Value),
                            CreateParameter(command, StringTable.cbz(), DbType.String, NullToEmpty(item.Provider)),
                            CreateParameter(command, StringTable.vf(), DbType.Guid, item.ContactAddress),
                            CreateParameter(command, StringTable.aQB(), DbType.Boolean, item.BillingAddress),
                            CreateParameter(command, StringTable.CFP(), DbType.String, NullToEmpty(item.Kind)),
                            CreateParameter(command, StringTable.wK(), DbType.Guid, ((EntityBase)item).Identifier),
                            CreateParameter(command, StringTable.apy(), DbType.Guid, item.Identifier)
                    }.ToList().ForEach(delegate(IDbDataParameter parameter) { command.Parameters.Add(parameter); });
        }

        /// <summary>
        /// Delete action: sets the delete text and binds only the id, under the same apy name that
        /// GetWriteTarget uses.
        /// </summary>
        protected void AddKeyParameter(Guid id, IDbCommand command)
        {
            string sql = StringTable.cCA();
            command.CommandText = sql;
            command.Parameters.Add(CreateParameter(command, StringTable.apy(), DbType.Guid, id));
        }

        /// <summary>
        /// Mandate row mapper, registered after the debtor mapper. The Guid and bool casts throw on
        /// a null column, and the empty catch leaves the item partly filled when that happens.
        /// </summary>
        protected new void GetColumnValue(T0 item, IDataReader reader)
        {
            try
            {
                item.Identifier = (Guid)GetColumnValue(StringTable.aQb(), reader);
                item.Reason = GetColumnValue(StringTable.aQd(), reader) as string;
                object startDate = GetColumnValue(StringTable.aQE(), reader);
                // A NULL start date becomes DateTime.MinValue rather than null, so after a
                // complete mapping StartDate always has a value; the same holds for EndDate below.
                if (startDate == null)
                {
                    startDate = DateTime.MinValue;
                }
                item.StartDate = (DateTime?)startDate;

                object endDate = GetColumnValue(StringTable.aQe(), reader);
                if (endDate == null)
                {
                    endDate = DateTime.MinValue;
                }
                item.EndDate = (DateTime?)endDate;
                item.Remarks = GetColumnValue(StringTable.aQF(), reader) as string;
                item.DebtorId = (Guid)GetColumnValue(StringTable.bdP(), reader);
                item.IsDeleted = (bool)GetColumnValue(StringTable.cCa(), reader);
                item.Label = GetColumnValue(StringTable.aiJ(), reader) as string;
            }
            catch { }
        }
    }

    /// <summary>
    /// Exposes save, apply, cancel and refresh commands for a BankDetailsEditor. Each command is
    /// created on first access and then cached, so every binding gets the same instance.
    /// </summary>
    public class EditDialogViewModel
    {
        private BankDetailsEditor editor;
        private System.Windows.Input.ICommand saveCommand;
        private System.Windows.Input.ICommand cancelCommand;
        private System.Windows.Input.ICommand refreshCommand;
        private System.Windows.Input.ICommand applyCommand;

        public EditDialogViewModel(BankDetailsEditor editor)
        {
            this.editor = editor;
        }

        public System.Windows.Input.ICommand SaveCommand
        {
            get { return this.saveCommand ?? (this.saveCommand = new RelayCommand(new Action<object>(OnSave))); }
        }

        public System.Windows.Input.ICommand ApplyCommand
        {
            get { return this.applyCommand ?? (this.applyCommand = new RelayCommand(new Action<object>(OnApply))); }
        }

        public System.Windows.Input.ICommand CancelCommand
        {
            get { return this.cancelCommand ?? (this.cancelCommand = new RelayCommand(new Action<object>(OnCancel))); }
        }

        public System.Windows.Input.ICommand RefreshCommand
        {
            get { return this.refreshCommand ?? (this.refreshCommand = new RelayCommand(new Action<object>(OnRefresh))); }
        }

        /// <summary>
        /// The dialog is given an OK result and closed only when TrySave succeeds; a failed save
        /// leaves it open. The result is set before Close runs.
        /// </summary>
        private void OnSave(object parameter)
        {
            if (this.editor.TrySave())
            {
                this.editor.OwnerForm.DialogResult = System.Windows.Forms.DialogResult.OK;
                this.editor.Close();
            }
        }

        /// <summary>
        /// Saves without closing, then resets the editor only after a successful save.
        /// </summary>
        private void OnApply(object parameter)
        {
            if (this.editor.TrySave())
            {
                this.editor.Reset();
            }
        }

        private void OnCancel(object parameter)
        {
            this.editor.Close();
        }

        /// <summary>
        /// The parameter must be a boxed bool; a null or non-bool value throws on the cast.
        /// </summary>
        private void OnRefresh(object parameter)
        {
            if (!(bool)parameter)
            {
                // With false, the state is first cleared and then replaced by a new address that
                // copies only the four text fields, leaving HouseNumber at its default.
                this.editor.RecordState = null;
                BankDetailsEditor target = this.editor;
                var address = new PostalAddress();
                address.Line1 = ((DebtorRecord)this.editor.Record).BillingAddress.Line1;
                address.Line2 = ((DebtorRecord)this.editor.Record).BillingAddress.Line2;
                address.City = ((DebtorRecord)this.editor.Record).BillingAddress.City;
                address.PostCode = ((DebtorRecord)this.editor.Record).BillingAddress.PostCode;
                target.RecordState = address;
            }
            else
            {
                // With true, the record's own BillingAddress value is handed to the editor instead
                // of a copy.
                this.editor.RecordState = ((DebtorRecord)this.editor.Record).BillingAddress;
            }
        }
    }

    /// <summary>
    /// Searches banks by free text through a BankRepository2 that shares the given connection.
    /// </summary>
    public class BankLookup
    {
        private BankRepository2<GARTARO.Data.CS.DebtorWorkers.Models.Bank> bankRepository;
        private IDbConnection connection;

        public BankLookup(IDbConnection connection)
        {
            this.connection = connection;
            bankRepository = new BankRepository2<GARTARO.Data.CS.DebtorWorkers.Models.Bank>(this.connection);
        }

        public IEnumerable<GARTARO.Data.CS.DebtorWorkers.Models.Bank> SearchBanks(string text)
        {
            // Single quotes are doubled before the text is formatted into the query, so "O'Neil"
            // becomes "O''Neil". Null stays null, and string.Format renders a null argument as an
            // empty string.
            string escapedText = text == null ? null : text.Replace("'", "''");
            if (DatabaseHelpers.IsPostgres(connection))
            {
                // Each dialect has its own query template; both pass 25 as the same count argument
                // that GetWriteTarget passes as 1.
                return bankRepository.WriteRecords(string.Format(StringTable.cCB(), escapedText), null, 25);
            }
            else
            {
                return bankRepository.WriteRecords(string.Format(StringTable.cCb(), escapedText), null, 25);
            }
        }
    }

    /// <summary>
    /// Facade over AccountRepository&lt;MandateRecord&gt; for loading, creating and saving
    /// mandates.
    /// </summary>
    public class AccountService
    {
        private AccountRepository<MandateRecord> repository;

        public AccountService(IDbConnection connection)
        {
            repository = new AccountRepository<MandateRecord>(connection);
        }

        public MandateRecord GetAccount(Guid id)
        {
            return repository.GetWriteTarget(id);
        }

        /// <summary>
        /// Builds an unsaved mandate with a fixed default provider, both dates null, IsDeleted true
        /// and a DocumentDetails for Details. All five sub-objects are non-null, so
        /// AddDebtorParameters can dereference them when the record is saved.
        /// </summary>
        public MandateRecord CreateAccount(Guid debtorId)
        {
            ProviderRecord provider = new ProviderRecord();
            provider.ProviderId = System.Guid.Parse(StringTable.cAl());
            provider.Name = StringTable.cAQ();

            MandateRecord account = new MandateRecord();
            account.DebtorId = debtorId;
            account.EndDate = null;
            ((DebtorRecord)account).IsDeleted = true;
            // The null start and end dates are written as DBNull by AddMandateParameters.
            account.StartDate = null;
            ((DebtorRecord)account).Details = new DocumentDetails();
            ((DebtorRecord)account).BillingAddress = new PostalAddress();
            ((DebtorRecord)account).ContactAddress = new PostalAddress();
            ((DebtorRecord)account).Provider = provider;
            ((DebtorRecord)account).Party = new PartyDetails();
            return account;
        }

        /// <summary>
        /// HouseNumber on both addresses is recomputed from Line2 before the update. The method
        /// returns true whenever UpdateItem returns without throwing, so a failure shows up only as
        /// an exception.
        /// </summary>
        public bool SaveAccount(MandateRecord account)
        {
            ((DebtorRecord)account).BillingAddress.HouseNumber = ParseNumber(((DebtorRecord)account).BillingAddress.Line2);
            ((DebtorRecord)account).ContactAddress.HouseNumber = ParseNumber(((DebtorRecord)account).ContactAddress.Line2);
            repository.UpdateItem(account, null);

            return true;
        }

        /// <summary>
        /// Same HouseNumber step as SaveAccount; the caller gets back whatever WriteItem returns in
        /// place of the object it passed in.
        /// </summary>
        public MandateRecord UpdateAccount(MandateRecord account)
        {
            ((DebtorRecord)account).BillingAddress.HouseNumber = ParseNumber(((DebtorRecord)account).BillingAddress.Line2);
            ((DebtorRecord)account).ContactAddress.HouseNumber = ParseNumber(((DebtorRecord)account).ContactAddress.Line2);
            account = repository.WriteItem(account, null);
            return account;
        }

        /// <summary>
        /// Passes text through EntryLookup.GetName and parses the result as an int. For example, a
        /// result of "12" gives 12, while "12a", an empty result or a value too large for an int
        /// gives null.
        /// </summary>
        private int? ParseNumber(string text)
        {
            string code = EntryLookup.GetName(text, false);
            if (!string.IsNullOrEmpty(code))
            {
                int number = 0;
                if (int.TryParse(code, out number))
                {
                    return number;
                }
            }
            return null;
        }
    }
}
