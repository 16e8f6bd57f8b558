/*
 * Reads and writes a debtor's relatives in the debtors_family table over one IDbConnection,
 * mapping rows to DebtorFamilyModel and back. Insert and Update first truncate the model's strings
 * in place. They then bind every column as a typed parameter, using Byte on Access and Int16
 * elsewhere for the small enum columns. Certificates, marriage contracts and previous data are
 * stored as JSON text. Reads run a command through ReadItems and ReadItem, which turn null or
 * unknown column values into defaults and the JSON back into collections. Each database method
 * takes an optional outer transaction whose connection then runs the command, and rethrows
 * failures wrapped with a StringTable message.
 */
using GARTARO.DBHelpers;
using App.Mail.Tracking;
using App.Resources;
using OBVEVO.Domain;
using OBVEVO.Domain.DebtorFamily;
using OBVEVO.Domain.ManagerProcedure;
using OBVEVO.Domain.PassportDocument;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text.RegularExpressions;

namespace Reporting2
{
    /// <summary>
    /// Раб. класс для хранения родственников должника в БД
    /// </summary>
    public class DebtorFamilyRepository
    {
        #region private constants
        /// <summary>
        /// Select list used only by GetActiveByDebtor, whose SQL is built here rather than taken
        /// from StringTable. The embedded line breaks are plain whitespace inside the SQL. ReadItem
        /// looks columns up by name, so any column it reads must stay in this list.
        /// </summary>
        private const string Columns =
            "id, debtor_id, contact_id, lastname, \r\nfirstname, middlename, sex, inn, \r\nsnils, post_index, region, region_id, \r\ncity, a_address, birth_date, birth_place, \r\npassport_serial, passport_number, passport_given_by, passport_given_code, \r\npassport_given_date, certificates_json, marriage_contracts_json, previous_data_json, \r\nrelationship, is_dependent, is_heir, living_wage_type, \r\nno_pay_reason, reach_age_notify, request_foundation_type, request_foundation_date";
        #endregion

        #region private fields
        /// <summary>
        /// Default connection for every command, replaced per command by a passed transaction's own
        /// connection in CreateCommand.
        /// </summary>
        private IDbConnection connection;
        #endregion

        #region .ctor
        public DebtorFamilyRepository(System.Data.IDbConnection idbConnection)
        {
            // A null connection fails here, at construction, instead of at the first query.
            if(idbConnection == null)
            {
                throw new ArgumentNullException(StringTable.ConnectionArgName());
            }
            this.connection = idbConnection;
        }

        #endregion

        #region публичные методы
        /// <summary>
        /// Добавление родственника в БД.
        /// </summary>
        /// <param name="item"></param>
        /// <param name="parentTransaction"></param>
        public void Insert(DebtorFamilyModel item, IDbTransaction parentTransaction = null)
        {
            // Argument checks sit outside the try, so they surface as ArgumentNullException rather
            // than the wrapped insert error. An empty DebtorId is rejected the same way as a null
            // item.
            if(item == null)
            {
                throw new ArgumentNullException(StringTable.ItemArgName());
            }
            if(item.DebtorId == Guid.Empty)
            {
                throw new ArgumentNullException(StringTable.DebtorIdArgName());
            }
            // Truncation changes the caller's model in place, so after Insert the item holds the
            // shortened values that were written.
            this.TrimStrings(item);
            string sql =
                StringTable.FamilyInsertSql();
            // Passport and RequestFoundation are dereferenced without checks below. A null one
            // throws inside this try and is reported as FamilyInsertError with the original
            // exception as inner.
            try
            {
                // The command runs on the transaction's connection when one is given, so it joins
                // the caller's unit of work.
                using(var command = this.CreateCommand(sql, parentTransaction))
                {
                    // Decides, once per command, whether the small enum columns are bound as Byte
                    // (Access) or Int16.
                    var isAccess = DBCommandsHelper.IsMSAccess(command.Connection);
                    // Parameters are added in the same order as the insert's column list.
                    // Positional providers match them by order, not by name, so a new column needs
                    // its parameter at the matching position.
                    this.AddParameter(command, StringTable.LocalText644(), DbType.Guid, item.Id);
                    this.AddParameter(command, StringTable.LocalText680(), DbType.Guid, item.DebtorId);
                    // ToDbValue is used for every value that may be null, such as ContactId or an
                    // empty optional string. Plain value types like Sex and IsHeir are bound
                    // directly.
                    this.AddParameter(command, StringTable.ContactIdParam(), DbType.Guid, this.ToDbValue(item.ContactId));
                    this.AddParameter(command, StringTable.LastnameParam(), DbType.String, this.ToDbValue(item.Lastname));
                    this.AddParameter(command, StringTable.FirstnameParam(), DbType.String, this.ToDbValue(item.Firstname));
                    this.AddParameter(command, StringTable.MiddlenameParam(), DbType.String, this.ToDbValue(item.Middlename));
                    this.AddParameter(command, StringTable.SexParam(), DbType.Boolean, item.Sex);
                    this.AddParameter(command, StringTable.InnParam(), DbType.String, this.ToDbValue(item.INN));
                    // SNILS was already normalised and cut to 11 characters by TrimStrings; the
                    // same normalisation runs again on that result before binding.
                    this.AddParameter(command, StringTable.SnilsParam(), DbType.String, this.ToDbValue(this.NormalizeSnils(item.SNILS)));
                    this.AddParameter(command, StringTable.PostIndexParam(), DbType.String, this.ToDbValue(item.PostIndex));
                    this.AddParameter(command, StringTable.RegionParam(), DbType.String, this.ToDbValue(item.Region));
                    this.AddParameter(command, StringTable.RegionIdParam(), DbType.Int16, this.ToDbValue(item.RegionId));
                    this.AddParameter(command, StringTable.CityParam(), DbType.String, this.ToDbValue(item.City));
                    this.AddParameter(command, StringTable.AddressParam(), DbType.String, this.ToDbValue(item.AAddress));
                    this.AddParameter(command, StringTable.BirthDateParam(), DbType.DateTime, this.ToDbValue(item.Passport.BirthDate));
                    this.AddParameter(command, StringTable.BirthPlaceParam(), DbType.String, this.ToDbValue(item.Passport.BirthPlace));
                    this.AddParameter(command, StringTable.PassportSerialParam(), DbType.String, this.ToDbValue(item.Passport.Serial));
                    this.AddParameter(command, StringTable.PassportNumberParam(), DbType.String, this.ToDbValue(item.Passport.Number));
                    this.AddParameter(command, StringTable.PassportGivenByParam(), DbType.String, this.ToDbValue(item.Passport.GivenBy));
                    this.AddParameter(command, StringTable.PassportGivenCodeParam(), DbType.String, this.ToDbValue(item.Passport.GivenCode));
                    this.AddParameter(command, StringTable.PassportGivenDateParam(), DbType.DateTime, this.ToDbValue(item.Passport.GivenDate));
                    // Certificate keys are written as numeric bytes so DeserializeCertificates can
                    // read them back. A null dictionary gives a null string here.
                    var certificates = SerializeCertificates(item.Certificates);
                    this.AddParameter(command, StringTable.CertificatesParam(), DbType.String, this.ToDbValue(certificates));
                    var previousData = this.ToJson(item.PreviousData);
                    this.AddParameter(command, StringTable.PreviousDataParam(), DbType.String, this.ToDbValue(previousData));
                    // Relationship is bound as its numeric value, the same form ToModel and
                    // ReadEnum cast back from.
                    this.AddParameter(command, StringTable.RelationshipParam(), DbType.Int16, (short)item.Relationship);
                    this.AddParameter(command, StringTable.IsDependentParam(), DbType.Boolean, item.IsDependent);
                    this.AddParameter(command, StringTable.IsHeirParam(), DbType.Boolean, item.IsHeir);

                    // For a spouse the living wage type is always stored as NULL, whatever the
                    // model holds. The DbType still follows the provider so the parameter type
                    // stays the same in both branches.
                    if(item.Relationship == RelationshipType.Spouse)
                    {
                        this.AddParameter(command, StringTable.LivingWageTypeParam(), (isAccess ? DbType.Byte : DbType.Int16), DBNull.Value);
                    }
                    else
                    {
                        // On Access the enum value is narrowed to Byte. Elsewhere it is bound as
                        // Int16, so negative values such as -1 keep their sign.
                        this.AddParameter(command, StringTable.LivingWageTypeParam(), (isAccess ? DbType.Byte : DbType.Int16), (isAccess ? (object)(Byte)item.LivingWageType : (short)item.LivingWageType));
                    }
                    this.AddParameter(command, StringTable.NoPayReasonParam(), DbType.String, this.ToDbValue(item.NoPayReason));

                    // As with the living wage type, a spouse never gets a stored ReachAgeNotify
                    // value.
                    if(item.Relationship == RelationshipType.Spouse)
                    {
                        this.AddParameter(command, StringTable.ReachAgeNotifyParam(), (isAccess ? DbType.Byte : DbType.Int16), DBNull.Value);
                    }
                    else
                    {
                        // The value is cast to Byte in both providers. Only the declared DbType
                        // changes between Access and the rest.
                        this.AddParameter(command, StringTable.ReachAgeNotifyParam(), (isAccess ? DbType.Byte : DbType.Int16), (Byte)item.ReachAgeNotify);
                    }

                    // FoundationType is nullable, and null becomes DBNull. The Byte cast in the
                    // else branch runs only when a value is present.
                    if(item.RequestFoundation.FoundationType == null)
                    {
                        this.AddParameter(command, StringTable.FoundationTypeParam(), (isAccess ? DbType.Byte : DbType.Int16), DBNull.Value);
                    }
                    else
                    {
                        this.AddParameter(command, StringTable.FoundationTypeParam(), (isAccess ? DbType.Byte : DbType.Int16), (Byte)item.RequestFoundation.FoundationType);
                    }
                    // A null FoundationDate reaches the database through ToDbValue rather than a
                    // separate branch.
                    this.AddParameter(command, StringTable.FoundationDateParam(), DbType.DateTime, this.ToDbValue(item.RequestFoundation.FoundationDate));
                    {
                        // Marriage contracts are bound last in Insert and Update alike, so the
                        // insert's column list must end with this column.
                        var marriageContracts = this.ToJson(item.MarriageContracts);
                        this.AddParameter(command, StringTable.MarriageContractsParam(), DbType.String, this.ToDbValue(marriageContracts));
                        // Runs inside the given transaction, if any. Insert itself never commits
                        // or rolls back.
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch(Exception ex)
            {
                // Every database or serialisation error is rethrown with the same message and the
                // cause kept as inner exception.
                throw new Exception(StringTable.FamilyInsertError(), ex);
            }
        }

        /// <summary>
        /// Перевести родственников в БД
        /// </summary>
        /// <param name="dataTable"></param>
        /// <param name="parentTransaction"></param>
        public void InsertAdded(DebtorFamilyDataSet dataTable, IDbTransaction parentTransaction = null)
        {
            // Takes only rows in Added state. GetChanges returns null when there are none, which
            // the next check treats like an empty table.
            var added = (DebtorFamilyDataSet)dataTable.GetChanges(DataRowState.Added);
            // Nothing to insert means no transaction is opened at all.
            if(added == null || added.DebtorsFamily.Count == 0)
            {
                return;
            }
            // Holds either an owned transaction or the caller's one. The two cases are told apart
            // later by checking parentTransaction, not this variable.
            IDbTransaction transaction = null;

            try
            {
                // With no outer transaction this method owns one, so all added rows are written
                // together or not at all.
                if(parentTransaction == null)
                {
                    // BeginTransaction needs the repository connection to be open already.
                    transaction = this.connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    transaction = parentTransaction;
                }
                // Rows are inserted one by one through Insert, so each row gets the same trimming,
                // JSON handling and Spouse rules.
                foreach(DebtorFamilyRow row in added.DebtorsFamily)
                {
                    // ToModel copies the row into a fresh model, so TrimStrings in Insert changes
                    // that copy and not the DataRow.
                    var model = this.ToModel(row);
                    this.Insert(model, transaction);
                }
                // An outer transaction is left open for its owner to commit.
                if(parentTransaction == null)
                {
                    transaction.Commit();
                }
            }
            catch(Exception ex)
            {
                // Rolls back only a transaction this method started. A caller's transaction is
                // left for the caller to handle after the rethrow. The rows in dataTable are not
                // accepted here, so they stay in Added state either way.
                if(parentTransaction == null && transaction != null)
                {
                    transaction.Rollback();
                }
                // The inner exception is often Insert's own wrapped FamilyInsertError, giving two
                // wrapping layers.
                throw new Exception(StringTable.FamilyInsertAddedError(), ex);
            }
        }

        /// <summary>
        /// Copies one typed DataSet row into a model for InsertAdded. Columns with an IsXNull check
        /// keep the model's default when null; the other columns are read directly.
        /// </summary>
        private DebtorFamilyModel ToModel(DebtorFamilyRow row)
        {
            var model = new DebtorFamilyModel();
            model.Id = row.Id;
            model.DebtorId = row.DebtorId;
            // A null ContactId leaves the model's ContactId unset, so Insert then binds it through
            // ToDbValue.
            if(!row.IsContactIdNull())
            {
                model.ContactId = row.ContactId;
            }
            // String columns are copied unchecked; TrimStrings in Insert later shortens them to
            // the column limits.
            model.Lastname = row.Lastname; 
            model.Firstname = row.Firstname;
            model.Middlename = row.Middlename;
            model.Sex = row.Sex;
            model.INN = row.INN;
            model.SNILS = row.SNILS;
            model.PostIndex = row.PostIndex;
            model.Region = row.Region;
            if(!row.IsRegionIdNull())
            {
                model.RegionId = row.RegionId;
            }
            model.City = row.City;
            model.AAddress = row.AAddress;
            // A null BirthDate keeps whatever the model's Passport already holds.
            if(!row.IsBirthDateNull())
            {
                model.Passport.BirthDate = row.BirthDate;
            }
            model.Passport.BirthPlace = row.BirthPlace;
            model.Passport.Serial = row.PassportSerial;
            model.Passport.Number = row.PassportNumber;
            model.Passport.GivenBy = row.PassportGivenBy;
            model.Passport.GivenCode = row.PassportGivenCode;
            if(!row.IsPassportGivenDateNull())
            {
                model.Passport.GivenDate = row.PassportGivenDate;
            }
            // The shared static deserialiser gives an empty dictionary for blank text and drops
            // keys that are not CertificateType values.
            model.Certificates = DeserializeCertificates(row.CertificatesJson);
            // As in ReadItem, a null or empty JSON value gives an empty list.
            model.MarriageContracts = string.IsNullOrEmpty(row.MarriageContractsJson) ? new List<MarriageContract>() : JsonConvert.DeserializeObject<IList<MarriageContract>>(row.MarriageContractsJson);
            // Same null-or-empty rule as the line above, for previous personal data.
            model.PreviousData = string.IsNullOrEmpty(row.PreviousDataJson) ? new List<PrevPersonData>() : JsonConvert.DeserializeObject<IList<PrevPersonData>>(row.PreviousDataJson);
            // The stored number is cast straight to RelationshipType without the IsDefined check
            // that ReadEnum applies.
            if(!row.IsRelationshipNull())
            {
                model.Relationship = (RelationshipType)row.Relationship;
            }
            model.IsDependent = row.IsDependent;
            model.IsHeir = row.IsHeir;
            // Like Relationship, a stored number is cast without checking that the enum defines
            // it.
            if(!row.IsLivingWageTypeNull())
            {
                model.LivingWageType = (LivingWageTypes)row.LivingWageType;
            }
            model.NoPayReason = row.NoPayReason;
            if(!row.IsReachAgeNotifyNull())
            {
                model.ReachAgeNotify = (NotificationReachAge)row.ReachAgeNotify;
            }
            if(!row.IsRequestFoundationDateNull())
            {
                model.RequestFoundation.FoundationDate = row.RequestFoundationDate;
            }
            // FoundationType stays null when the column is null, matching the null branch Insert
            // uses when writing it back.
            if(!row.IsRequestFoundationTypeNull())
            {
                model.RequestFoundation.FoundationType = (DocumentOnInproductionProcedure)row.RequestFoundationType;
            }
            // The model keeps the row's Id, so Insert writes the same key that the DataSet row
            // carries.
            return model;
        }

        /// <summary>
        /// Удаление родственника из БД
        /// </summary>
        /// <param name="ID"></param>
        /// <param name="parentTransaction"></param>
        public void Delete(Guid ID, IDbTransaction parentTransaction = null)
        {
            // Only the row matching the ID is targeted. An ID that matches nothing runs without
            // error and changes nothing.
            string sql =
                StringTable.FamilyDeleteSql();
            try
            {
                using(var command = this.CreateCommand(sql, parentTransaction))
                {
                    // Guid.Empty is not rejected here, unlike in Update.
                    this.AddParameter(command, StringTable.LocalText644(), DbType.Guid, ID);
                    command.ExecuteNonQuery();
                }
            }
            catch(Exception ex)
            {
                // Delete errors are wrapped the same way as the other writes.
                throw new Exception(StringTable.FamilyDeleteError(), ex);
            }
        }

         /// <summary>
        /// Получить родственника по ID
        /// </summary>
        /// <param name="ID"></param>
        /// <returns></returns>
        public DebtorFamilyModel GetById(Guid ID, IDbTransaction parentTransaction = null)
        {
            // Looks up one relative by its id.
            string sql =
                StringTable.FamilySelectByIdSql();
            try
            {
                using(var command = this.CreateCommand(sql, parentTransaction))
                {
                    // Binds the id under the same LocalText644 name that Insert and Delete use.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText644(), DbType.Guid, ID);
                    DebtorFamilyModel result = null;
                    using(var reader = command.ExecuteReader())
                    {
                        // Only the first row is read. No match leaves result null, so callers must
                        // handle a null return.
                        if(reader.Read())
                        {
                            result = this.ReadItem(reader);
                        }
                    }
                    // The reader is disposed before returning, so the command can be disposed
                    // right after.
                    return result;
                }
            }
            catch(Exception ex)
            {
                throw new Exception(StringTable.FamilySelectByIdError(), ex);
            }
        }

         /// <summary>
        /// Получить все родственники заемщика.
        /// </summary>
        /// <param name="debtorID"></param>
        /// <param name="parentTransaction"></param>
        /// <returns></returns>
        public IList<DebtorFamilyModel> GetByDebtor(Guid debtorID, IDbTransaction parentTransaction = null)
        {
            // Returns every relative of the debtor, or an empty list when there are none.
            string sql =
                StringTable.FamilySelectByDebtorSql();
            try
            {
                using(var command = this.CreateCommand(sql, parentTransaction))
                {
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText680(), DbType.Guid, debtorID);
                    // ReadItems builds a new list, so the caller may change it freely.
                    var items = this.ReadItems(command);
                    return items;
                }
            }
            catch(Exception ex)
            {
                throw new Exception(StringTable.FamilySelectByDebtorError(), ex);
            }
        }

        /// <summary>
        /// Получить ado.net оболочку для всех родственников заемщика.
        /// </summary>
        /// <param name="debtorID"></param>
        /// <param name="parentTransaction"></param>
        public DebtorFamilyDataSet GetTableByDebtor(Guid debtorID, IDbTransaction parentTransaction = null)
        {
            // Runs the same query as GetByDebtor but fills a typed DataSet, whose new rows
            // InsertAdded can later write.
            string sql =
                StringTable.FamilySelectByDebtorSql();
            try
            {
                using(var command = this.CreateCommand(sql, parentTransaction))
                {
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText680(), DbType.Guid, debtorID);
                    var dataSet = new DebtorFamilyDataSet();
                    // The adapter comes from the helper for this repository's connection, while
                    // its SelectCommand may be bound to the transaction's connection.
                    var adapter = DBCommandsHelper.GetAdapter(this.connection);
                    adapter.SelectCommand = command;
                    // Maps the adapter's default source table name to the typed family table, so
                    // Fill puts rows into DebtorsFamily instead of creating a new table.
                    adapter.TableMappings.Add(StringTable.SourceTableName(), StringTable.FamilyTableName());
                    // Rows loaded by Fill are accepted by default, so only rows added afterwards
                    // are picked up by GetChanges in InsertAdded.
                    adapter.Fill(dataSet);
                    return dataSet;
                }
            }
            catch(Exception ex)
            {
                throw new Exception(StringTable.FamilySelectTableError(), ex);
            }
        }

         /// <summary>
        /// Получить всех нетрудоспособных родственников заемщика.
        /// </summary>
        /// <param name="debtorID"></param>
        /// <param name="parentTransaction"></param>
        public IList<DebtorFamilyModel> GetActiveByDebtor(Guid debtorID, IDbTransaction parentTransaction = null)
        {
            // The two living wage values are written into the SQL text as literals; only debtor_id
            // is a parameter.
            const short disabledType = 1;
            const short incapableType = -1;

            // For example, the WHERE clause ends with "(living_wage_type = 1 OR living_wage_type =
            // -1)". The -1 only matches values bound with their sign kept, as the non-Access
            // branch of Insert does.
            var sql = $@"
SELECT
{DebtorFamilyRepository.Columns}
FROM debtors_family
WHERE
debtor_id = @debtor_id
    AND
(living_wage_type = {disabledType} OR living_wage_type = {incapableType})
";
            try
            {
                using(var command = this.CreateCommand(sql, parentTransaction))
                {
                    // The parameter name must match @debtor_id in the text above for providers
                    // that bind by name.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText680(), DbType.Guid, debtorID);
                    return this.ReadItems(command);
                }
            }
            catch(Exception ex)
            {
                throw new Exception(StringTable.FamilySelectActiveError(), ex);
            }
        }

        /// <summary>
        /// Отобрать иждивенцев
        /// </summary>
        /// <param name="debtors"></param>
        /// <returns></returns>
        public IList<DebtorFamilyModel> FilterDependents(IEnumerable<DebtorFamilyModel> debtors)
        {
            // Null input gives a new empty list instead of an exception, as in the other Filter
            // methods.
            if(debtors == null)
            {
                return (new List<DebtorFamilyModel>());
            }
            // Filters in memory with the model's IsDependentType method, not the stored
            // IsDependent flag alone. Returns a new list in the input's order.
            return (debtors.Where(member => member.IsDependentType()).ToList());
        }

        /// <summary>
        /// Отобрать наследников
        /// </summary>
        /// <param name="debtors"></param>
        /// <returns></returns>
        public IList<DebtorFamilyModel> FilterHeirs(IEnumerable<DebtorFamilyModel> debtors)
        {
            // Null input gives an empty list.
            if(debtors == null)
            {
                return (new List<DebtorFamilyModel>());
            }
            // Uses only the IsHeir flag. GetHeirsByDebtor does the same selection in the database
            // instead.
            return (debtors.Where(member => member.IsHeir).ToList());
        }

        /// <summary>
        /// ПОлучить всех наследников заемщика.
        /// </summary>
        /// <param name="debtorID"></param>
        /// <param name="parentTransaction"></param>
        public IList<DebtorFamilyModel> GetHeirsByDebtor(Guid debtorID, IDbTransaction parentTransaction = null)
        {
            // Heirs are selected by the database rather than by FilterHeirs.
            string sql =
                StringTable.FamilySelectHeirsSql();
            try
            {
                using(var command = this.CreateCommand(sql, parentTransaction))
                {
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText680(), DbType.Guid, debtorID);
                    // The IsHeir flag is bound as true, so the SQL can compare against a parameter
                    // instead of a provider-specific boolean literal.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.IsHeirParam(), DbType.Boolean, true);
                    var items = this.ReadItems(command);
                    return items;
                }
            }
            catch(Exception ex)
            {
                throw new Exception(StringTable.FamilySelectHeirsError(), ex);
            }
        }

        /// <summary>
        /// ПОлучить всех совершеннолетних, но не трудоспособных детей
        /// </summary>
        /// <param name="debtorID"></param>
        /// <param name="parentTransaction"></param>
        public IList<DebtorFamilyModel> GetChildrenByDebtor(Guid debtorID, IDbTransaction parentTransaction = null)
        {
            // Relationship filter value bound below. CountChildren uses the same value, so the two
            // stay consistent.
            const short relationship = 2;
            string sql =
                StringTable.FamilySelectChildrenSql();

            try
            {
                using(var command = this.CreateCommand(sql, parentTransaction))
                {
                    this.AddParameter(command, StringTable.LocalText680(), DbType.Guid, debtorID);
                    // Bound as Int16 to match how Insert and Update store Relationship.
                    this.AddParameter(command, StringTable.RelationshipParam(), DbType.Int16, relationship);

                    var items = this.ReadItems(command);
                    return items;
                }
            }
            catch(Exception ex)
            {
                throw new Exception(StringTable.FamilySelectChildrenError(), ex);
            }
        }

        /// <summary>
        /// Отобрать супругов
        /// </summary>
        /// <param name="debtors"></param>
        /// <returns></returns>
        public IList<DebtorFamilyModel> FilterSpouses(IEnumerable<DebtorFamilyModel> debtors)
        {
            // Null input gives an empty list.
            if(debtors == null)
            {
                return (new List<DebtorFamilyModel>());
            }
            // Compares Relationship in memory. Relatives whose stored relationship was unknown
            // were read as the enum default, so they count as spouses only if that default is
            // Spouse.
            return (debtors.Where(member => member.Relationship == RelationshipType.Spouse).ToList());
        }
        #endregion

        #region private methods
        /// <summary>
        /// Забрать из БД и преобразовать в информацию о родственнике должника
        /// </summary>
        /// <param name="idbCommand"></param>
        /// <returns></returns>
        private IList<DebtorFamilyModel> ReadItems(IDbCommand idbCommand)
        {
            // Shared by every list query. No rows gives an empty list, never null.
            var items = new List<DebtorFamilyModel>();

            // The reader is disposed even if ReadItem throws on a row, so the connection is free
            // for the next command.
            using(var reader = idbCommand.ExecuteReader())
            {
                while(reader.Read())
                {
                    var item = this.ReadItem(reader);
                    items.Add(item);
                }
            }
            return items;
        }

        /// <summary>
        /// Изменить данные в БД
        /// </summary>
        /// <param name="id"></param>
        /// <param name="item"></param>
        /// <param name="parentTransaction"></param>
        public void Update(Guid id, DebtorFamilyModel item, IDbTransaction parentTransaction = null)
        {
            // An empty id is rejected with ArgumentNullException, the same type used for the null
            // checks below.
            if(id == Guid.Empty)
            {
                throw new ArgumentNullException(StringTable.IdArgName());
            }

            if(item == null)
            {
                throw new ArgumentNullException(StringTable.ItemArgName());
            }
            if(item.DebtorId == Guid.Empty)
            {
                throw new ArgumentNullException(StringTable.DebtorIdArgName());
            }
            // As in Insert, truncation changes the passed model before any binding.
            this.TrimStrings(item);
            string sql =
                StringTable.FamilyUpdateSql();
            try
            {
                using(var command = this.CreateCommand(sql, parentTransaction))
                {
                    var isAccess = DBCommandsHelper.IsMSAccess(command.Connection);
                    // Unlike Insert, Update starts with DebtorId; the id parameter comes last, as
                    // the comment further down explains.
                    this.AddParameter(command, StringTable.LocalText680(), DbType.Guid, item.DebtorId);
                    this.AddParameter(command, StringTable.ContactIdParam(), DbType.Guid, this.ToDbValue(item.ContactId));
                    this.AddParameter(command, StringTable.LastnameParam(), DbType.String, this.ToDbValue(item.Lastname));
                    this.AddParameter(command, StringTable.FirstnameParam(), DbType.String, this.ToDbValue(item.Firstname));
                    this.AddParameter(command, StringTable.MiddlenameParam(), DbType.String, this.ToDbValue(item.Middlename));
                    this.AddParameter(command, StringTable.SexParam(), DbType.Boolean, item.Sex);
                    this.AddParameter(command, StringTable.InnParam(), DbType.String, this.ToDbValue(item.INN));
                    this.AddParameter(command, StringTable.SnilsParam(), DbType.String, this.ToDbValue(this.NormalizeSnils(item.SNILS)));
                    this.AddParameter(command, StringTable.PostIndexParam(), DbType.String, this.ToDbValue(item.PostIndex));
                    this.AddParameter(command, StringTable.RegionParam(), DbType.String, this.ToDbValue(item.Region));
                    this.AddParameter(command, StringTable.RegionIdParam(), DbType.Int16, this.ToDbValue(item.RegionId));
                    this.AddParameter(command, StringTable.CityParam(), DbType.String, this.ToDbValue(item.City));
                    this.AddParameter(command, StringTable.AddressParam(), DbType.String, this.ToDbValue(item.AAddress));
                    this.AddParameter(command, StringTable.BirthDateParam(), DbType.DateTime, this.ToDbValue(item.Passport.BirthDate));
                    this.AddParameter(command, StringTable.BirthPlaceParam(), DbType.String, this.ToDbValue(item.Passport.BirthPlace));
                    this.AddParameter(command, StringTable.PassportSerialParam(), DbType.String, this.ToDbValue(item.Passport.Serial));
                    this.AddParameter(command, StringTable.PassportNumberParam(), DbType.String, this.ToDbValue(item.Passport.Number));
                    this.AddParameter(command, StringTable.PassportGivenByParam(), DbType.String, this.ToDbValue(item.Passport.GivenBy));
                    this.AddParameter(command, StringTable.PassportGivenCodeParam(), DbType.String, this.ToDbValue(item.Passport.GivenCode));
                    this.AddParameter(command, StringTable.PassportGivenDateParam(), DbType.DateTime, this.ToDbValue(item.Passport.GivenDate));
                    var certificates = SerializeCertificates(item.Certificates);
                    this.AddParameter(command, StringTable.CertificatesParam(), DbType.String, this.ToDbValue(certificates));
                    var previousData = this.ToJson(item.PreviousData);
                    this.AddParameter(command, StringTable.PreviousDataParam(), DbType.String, this.ToDbValue(previousData));
                    // The parameter block from here on matches Insert, including the Spouse and
                    // Access rules, so a change to one should also be made in the other.
                    this.AddParameter(command, StringTable.RelationshipParam(), DbType.Int16, (short)item.Relationship);
                    this.AddParameter(command, StringTable.IsDependentParam(), DbType.Boolean, item.IsDependent);
                    this.AddParameter(command, StringTable.IsHeirParam(), DbType.Boolean, item.IsHeir);

                    // Updating a relative to Spouse clears their stored living wage type.
                    if(item.Relationship == RelationshipType.Spouse)
                    {
                        this.AddParameter(command, StringTable.LivingWageTypeParam(), (isAccess ? DbType.Byte : DbType.Int16), DBNull.Value);
                    }
                    else
                    {
                        this.AddParameter(command, StringTable.LivingWageTypeParam(), (isAccess ? DbType.Byte : DbType.Int16), (isAccess ? (object)(Byte)item.LivingWageType : (short)item.LivingWageType));
                    }
                    this.AddParameter(command, StringTable.NoPayReasonParam(), DbType.String, this.ToDbValue(item.NoPayReason));

                    if(item.Relationship == RelationshipType.Spouse)
                    {
                        this.AddParameter(command, StringTable.ReachAgeNotifyParam(), (isAccess ? DbType.Byte : DbType.Int16), DBNull.Value);
                    }
                    else
                    {
                        // Cast to Byte in both providers, as in Insert.
                        this.AddParameter(command, StringTable.ReachAgeNotifyParam(), (isAccess ? DbType.Byte : DbType.Int16), (Byte)item.ReachAgeNotify);
                    }

                    // A FoundationType of null clears the stored value.
                    if(item.RequestFoundation.FoundationType == null)
                    {
                        this.AddParameter(command, StringTable.FoundationTypeParam(), (isAccess ? DbType.Byte : DbType.Int16), DBNull.Value);
                    }
                    else
                    {
                        this.AddParameter(command, StringTable.FoundationTypeParam(), (isAccess ? DbType.Byte : DbType.Int16), (Byte)item.RequestFoundation.FoundationType);
                    }
                    this.AddParameter(command, StringTable.FoundationDateParam(), DbType.DateTime, this.ToDbValue(item.RequestFoundation.FoundationDate));
                    {
                        var marriageContracts = this.ToJson(item.MarriageContracts);
                        this.AddParameter(command, StringTable.MarriageContractsParam(), DbType.String, this.ToDbValue(marriageContracts));
                        // The id parameter is added last, after every SET value. Positional
                        // providers such as OleDb bind parameters by order, so moving this line
                        // would shift every value into the wrong column. The id argument itself is
                        // checked for Empty and is the value that is bound.
                        this.AddParameter(command, StringTable.LocalText644(), DbType.Guid, id);
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch(Exception ex)
            {
                throw new Exception(StringTable.FamilyUpdateError(), ex);
            }
        }

        /// <summary>
        /// Проверить кол-во совершеннолетних, но не трудоспособных детей
        /// </summary>
        /// <param name="debtorID"></param>
        /// <param name="parentTransaction"></param>
        /// <returns></returns>
        public Int32 CountChildren(Guid debtorID, IDbTransaction parentTransaction = null)
        {
            // Same relationship value as GetChildrenByDebtor, so the count matches that list's
            // length if both SQL texts use the same filter.
            const short relationship = 2;

            string sql =
                StringTable.FamilyCountChildrenSql();
            try
            {
                using(var command = this.CreateCommand(sql, parentTransaction))
                {
                    this.AddParameter(command, StringTable.LocalText680(), DbType.Guid, debtorID);
                    this.AddParameter(command, StringTable.RelationshipParam(), DbType.Int16, relationship);

                    // ExecuteScalar returns the first column of the first row, or null when the
                    // query returns no rows.
                    var result = command.ExecuteScalar();
                    // A null or DBNull result counts as zero.
                    if(!DBCommandsHelper.IsDbNull(result))
                    {
                        // Convert.ToInt32 accepts whatever numeric type the provider returns for
                        // the count, for example an Int64 of 3 becomes 3.
                        return Convert.ToInt32(result);
                    }
                    return 0;
                }
            }
            catch(Exception ex)
            {
                throw new Exception(StringTable.FamilyCountChildrenError(), ex);
            }
        }

        /// <summary>
        /// Конвертировать в информацию о родственнике должника
        /// </summary>
        /// <param name="dataRecord"></param>
        /// <returns></returns>
        private DebtorFamilyModel ReadItem(IDataReader dataRecord)
        {
            // Maps the current reader row to a model. Every column is looked up by name, and the
            // enum readers call GetOrdinal, so their columns must be in the select list.
            var item = new DebtorFamilyModel();
            // A null id becomes Guid.Empty rather than an error.
            item.Id = DBCommandsHelper.ReadOrDefault<Guid>(dataRecord, StringTable.IdColumn(), Guid.Empty);
            item.DebtorId = DBCommandsHelper.ReadOrDefault<Guid>(dataRecord, StringTable.DebtorIdColumn(), Guid.Empty);
            item.ContactId = DBCommandsHelper.ReadOrDefault<Guid?>(dataRecord, StringTable.LocalText698(), null);
            item.Lastname = DBCommandsHelper.ReadOrDefault<String>(dataRecord, StringTable.LocalText704(), string.Empty);
            item.Firstname = DBCommandsHelper.ReadOrDefault<String>(dataRecord, StringTable.LocalText705(), string.Empty);
            item.Middlename = DBCommandsHelper.ReadOrDefault<String>(dataRecord, StringTable.LocalText706(), string.Empty);
            item.Sex = DBCommandsHelper.ReadOrDefault<Boolean>(dataRecord, StringTable.SexColumn(), false);
            item.INN = DBCommandsHelper.ReadOrDefault<String>(dataRecord, StringTable.LocalText702(), string.Empty);
            item.SNILS = DBCommandsHelper.ReadOrDefault<String>(dataRecord, StringTable.SnilsColumn(), string.Empty);
            item.PostIndex = DBCommandsHelper.ReadOrDefault<String>(dataRecord, StringTable.PostIndexColumn(), string.Empty);
            item.Region = DBCommandsHelper.ReadOrDefault<String>(dataRecord, StringTable.RegionColumn(), string.Empty);
            item.RegionId = DBCommandsHelper.ReadOrDefault<Int16?>(dataRecord, StringTable.RegionIdColumn(), null);
            item.City = DBCommandsHelper.ReadOrDefault<String>(dataRecord, StringTable.CityColumn(), string.Empty);
            item.AAddress = DBCommandsHelper.ReadOrDefault<String>(dataRecord, StringTable.AddressColumn(), string.Empty);
            item.Passport.BirthDate = DBCommandsHelper.ReadOrDefault<DateTime?>(dataRecord, StringTable.BirthDateColumn(), null);
            item.Passport.BirthPlace = DBCommandsHelper.ReadOrDefault<String>(dataRecord, StringTable.BirthPlaceColumn(), string.Empty);
            item.Passport.Serial = DBCommandsHelper.ReadOrDefault<String>(dataRecord, StringTable.PassportSerialColumn(), string.Empty);
            item.Passport.Number = DBCommandsHelper.ReadOrDefault<String>(dataRecord, StringTable.PassportNumberColumn(), string.Empty);
            item.Passport.GivenBy = DBCommandsHelper.ReadOrDefault<String>(dataRecord, StringTable.PassportGivenByColumn(), string.Empty);
            item.Passport.GivenCode = DBCommandsHelper.ReadOrDefault<String>(dataRecord, StringTable.PassportGivenCodeColumn(), string.Empty);
            item.Passport.GivenDate = DBCommandsHelper.ReadOrDefault<DateTime?>(dataRecord, StringTable.PassportGivenDateColumn(), null);
            // Reads with a null default, so both a null column and an empty string give an empty
            // dictionary below.
            var certificates = DBCommandsHelper.ReadOrDefault<String>(dataRecord, StringTable.CertificatesColumn(), null);
            if(!string.IsNullOrEmpty(certificates))
            {
                item.Certificates = DeserializeCertificates(certificates);
            }
            else
            {
                item.Certificates = new Dictionary<CertificateType, CertificateInfo>();
            }
            // Blank or null marriage contract text gives an empty list, so callers never see a
            // null collection.
            var marriageContracts = DBCommandsHelper.ReadOrDefault<String>(dataRecord, StringTable.MarriageContractsColumn(), null);
            if(!string.IsNullOrEmpty(marriageContracts))
            {
                item.MarriageContracts = JsonConvert.DeserializeObject<List<MarriageContract>>(marriageContracts);
            }
            else
            {
                item.MarriageContracts = new List<MarriageContract>();
            }
            // Same rule for previous personal data.
            var previousData = DBCommandsHelper.ReadOrDefault<String>(dataRecord, StringTable.PreviousDataColumn(), null);
            if(!string.IsNullOrEmpty(previousData))
            {
                item.PreviousData = JsonConvert.DeserializeObject<List<PrevPersonData>>(previousData);
            }
            else
            {
                item.PreviousData = new List<PrevPersonData>();
            }
            // ReadEnum gives the enum default for null or for numbers the enum does not define.
            item.Relationship = this.ReadEnum<RelationshipType>(dataRecord, StringTable.RelationshipColumn());
            item.IsDependent = DBCommandsHelper.ReadOrDefault<Boolean>(dataRecord, StringTable.IsDependentColumn(), false);
            item.IsHeir = DBCommandsHelper.ReadOrDefault<Boolean>(dataRecord, StringTable.IsHeirColumn(), false);
            // A null column gives null from ReadNullableEnum, which is then replaced by the
            // default. An undefined number already came back as the default.
            item.LivingWageType = this.ReadNullableEnum<LivingWageTypes>(dataRecord, StringTable.LivingWageTypeColumn()) ?? default(LivingWageTypes);
            item.NoPayReason = DBCommandsHelper.ReadOrDefault<String>(dataRecord, StringTable.NoPayReasonColumn(), string.Empty);
            item.ReachAgeNotify = this.ReadNullableEnum<NotificationReachAge>(dataRecord, StringTable.ReachAgeNotifyColumn()) ?? default(NotificationReachAge);
            item.RequestFoundation.FoundationDate = DBCommandsHelper.ReadOrDefault<DateTime?>(dataRecord, StringTable.FoundationDateColumn(), null);
            // FoundationType is the one enum left nullable, matching the null branch in Insert and
            // Update.
            item.RequestFoundation.FoundationType = this.ReadNullableEnum<DocumentOnInproductionProcedure>(dataRecord, StringTable.FoundationTypeColumn());
            
            return item;
        }

        /// <summary>
        /// Заборать из БД и преобразовать в типизированное перечисление struct-типа
        /// </summary>
        /// <typeparam name="TEnum">Тип-перечисление</typeparam>
        /// <param name="dataReader">Источник</param>
        /// <param name="columnName">Название колонки</param>
        /// <returns></returns>
        private TEnum? ReadNullableEnum<TEnum>(IDataReader dataReader, String columnName) where TEnum : struct
        {
            // A null column gives null, which lets callers tell a missing value from a stored
            // default.
            if(dataReader.IsDBNull(dataReader.GetOrdinal(columnName)))
            {
                return null;
            }
            // A non-null but undefined value still comes back as default(TEnum), not as null.
            return this.ReadEnum<TEnum>(dataReader, columnName);
        }

        /// <summary>
        /// Заборать из БД и преобразовать в типизированное перечисление struct-типа
        /// </summary>
        /// <typeparam name="TEnum">Тип-перечисление</typeparam>
        /// <param name="dataReader">Источник</param>
        /// <param name="columnName">Название колонки</param>
        /// <returns></returns>
        private TEnum ReadEnum<TEnum>(IDataReader dataReader, String columnName) where TEnum : struct
        {
            // The struct constraint also allows non-enum types, so this runtime check rejects them
            // before any reading.
            if(!typeof(TEnum).IsEnum)
            {
                throw new InvalidOperationException(StringTable.NotEnumError());
            }
            // A null column gives the enum default instead of an exception.
            if(dataReader.IsDBNull(dataReader.GetOrdinal(columnName)))
            {
                return default(TEnum);
            }
            // Enum.IsDefined needs the value in the enum's own underlying type. ReadValue converts
            // to that type first, so a column returned as Int16 still works for a Byte-based enum.
            var underlyingType = typeof(TEnum).GetEnumUnderlyingType();
            var value = this.ReadValue(dataReader, columnName, underlyingType);
            // For example, a stored 3 is returned as the matching member if the enum defines 3. A
            // combination of flag values that is not itself a member fails this check.
            if(Enum.IsDefined(typeof(TEnum), value))
            {
                return (TEnum)Enum.ToObject(typeof(TEnum), value);
            }
            // Unknown numbers fall back to the default member rather than throwing.
            return default(TEnum);
        }

        /// <summary>
        /// Получить в заданном типе из БД
        /// </summary>
        /// <param name="dataReader"></param>
        /// <param name="columnName"></param>
        /// <param name="type"></param>
        /// <returns></returns>
        private Object ReadValue(IDataReader dataReader, String columnName, Type type)
        {
            // Called only from ReadEnum with an enum's underlying type.
            if(type == null)
            {
                throw new ArgumentNullException(StringTable.TypeArgName());
            }
            // Only types deriving directly from ValueType pass, which includes Byte, Int16 and
            // Int32 but not enums themselves, whose base type is Enum.
            if(!type.BaseType.Equals(typeof(ValueType)))
            {
                throw new ArgumentException(StringTable.NotValueTypeError());
            }

            // Convert throws OverflowException when the stored number does not fit, for example
            // 300 read for a Byte-based enum.
            if(type.Equals(typeof(Byte)))
            {
                return Convert.ToByte(dataReader[columnName]);
            }
            if(type.Equals(typeof(Int16)))
            {
                return Convert.ToInt16(dataReader[columnName]);
            }
            if(type.Equals(typeof(Int32)))
            {
                return Convert.ToInt32(dataReader[columnName]);
            }
            // Enums based on any other type, such as Int64, are rejected with the type name in the
            // message.
            throw new NotSupportedException(StringTable.UnsupportedTypePrefix() + type.Name + StringTable.UnsupportedTypeSuffix());
        }

        /// <summary>
        /// Прочитать справки из строки
        /// </summary>
        /// <param name="value">Строковое представление</param>
        /// <returns>Справки</returns>
        public static Dictionary<CertificateType, CertificateInfo> DeserializeCertificates(string value)
        {
            // Public and static, so InsertAdded, ReadItem and other code all share the same
            // parsing. The result is always a new dictionary, never null, for blank input.
            var result = new Dictionary<CertificateType, CertificateInfo>();
            // Whitespace-only text counts as empty, like null.
            if(string.IsNullOrWhiteSpace(value))
            {
                return result;
            }
            // Keys are parsed as numbers that fit in a byte, matching what SerializeCertificates
            // writes.
            var raw = JsonConvert.DeserializeObject<Dictionary<Byte, CertificateInfo>>(value);
            foreach(var key in raw.Keys)
            {
                // Numbers that CertificateType does not define are dropped silently. For example,
                // with keys 1 and 200, an undefined 200 is left out.
                if(Enum.IsDefined(typeof(CertificateType), key))
                {
                    var certificateType = (CertificateType)key;
                    // Keeps the first entry for a certificate type; later entries with the same
                    // type are not added.
                    if(!result.ContainsKey(certificateType))
                    {
                        result.Add(certificateType, raw[key]);
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Сформировать строку из справок
        /// </summary>
        /// <param name="certHash">Справки</param>
        /// <returns>Строка</returns>
        public static String SerializeCertificates(Dictionary<CertificateType, CertificateInfo> certHash)
        {
            // A null dictionary gives a null string, which Insert and Update pass through
            // ToDbValue.
            if(certHash == null)
            {
                return null;
            }

            // Keys are converted to their byte values so the JSON uses numeric property names; an
            // empty dictionary gives "{}".
            var raw = new Dictionary<byte, CertificateInfo>();
            foreach(var key in certHash.Keys)
            {
                // The cast keeps only the low byte of the enum value, which is the form
                // DeserializeCertificates reads back.
                raw.Add((Byte)key, certHash[key]);
            }

            // Uses Json.NET default settings, the same as the deserialiser.
            return JsonConvert.SerializeObject(raw);
        }

        /// <summary>
        /// Cleans a SNILS string with a regex replacement whose pattern and replacement come from
        /// StringTable.
        /// </summary>
        private string NormalizeSnils(string snils)
        {
            // Null passes through, so callers can bind it as a database null.
            if(snils == null)
            {
                return snils;
            }
            // Used both in TrimStrings before truncation and again when binding, so the stored
            // value is always the cleaned form.
            return Regex.Replace(snils, StringTable.SnilsCleanPattern(), StringTable.SnilsCleanReplacement());
        }

        #region алгоритм работы с БД
        /// <summary>
        /// Создать команду
        /// </summary>
        /// <param name="sql"></param>
        /// <param name="transaction"></param>
        /// <returns></returns>
        private IDbCommand CreateCommand(string sql, IDbTransaction transaction = null)
        {
            // A transaction is tied to its connection, so the command is created on that
            // connection. Without a transaction, or with one lacking a connection, the
            // repository's own connection is used.
            var activeConnection = (transaction != null && transaction.Connection != null)
                ? transaction.Connection
                : this.connection;
            var command = activeConnection.CreateCommand();
            command.CommandText = sql;
            // Setting a null transaction is allowed and means the command runs outside any
            // explicit transaction.
            command.Transaction = transaction;
            return command;
        }

        /// <summary>
        /// Добавить параметр в команду
        /// </summary>
        /// <param name="cmd"></param>
        /// <param name="key"></param>
        /// <param name="type"></param>
        /// <param name="value"></param>
        private void AddParameter(IDbCommand cmd, String key, DbType type, Object value)
        {
            // Single point where parameters are added, so a provider-specific change can be made
            // here for all callers.
            DBCommandsHelper.AddParameterWithValue(cmd, key, type, value);
        }

        /// <summary>
        /// Привести к правильному типу для параметра команды sql.
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public Object ToDbValue(Object value)
        {
            // Public helper that converts a value to its parameter form through
            // DBCommandsHelper.DbValue. Insert and Update use it for every value that may be null.
            return DBCommandsHelper.DbValue(value);
        }

        /// <summary>
        /// Обрезать строки для помещения в БД
        /// </summary>
        /// <param name="debtor"></param>
        /// <returns></returns>
        private void TrimStrings(DebtorFamilyModel debtor)
        {
            // Each field is cut to a fixed length: 50 for names, 12 for INN, 11 for SNILS, 6 for
            // postal index, 100 for city and 255 for free text. The model itself is changed, not a
            // copy.
            debtor.Lastname = this.Truncate(debtor.Lastname, 50);
            debtor.Firstname = this.Truncate(debtor.Firstname, 50);
            debtor.Middlename = this.Truncate(debtor.Middlename, 50);
            debtor.INN = this.Truncate(debtor.INN, 12);
            // SNILS is cleaned before the length check, so removed characters do not count toward
            // the 11.
            debtor.SNILS = this.Truncate(this.NormalizeSnils(debtor.SNILS), 11);
            debtor.PostIndex = this.Truncate(debtor.PostIndex, 6);
            debtor.Region = this.Truncate(debtor.Region, 255);
            debtor.City = this.Truncate(debtor.City, 100);
            debtor.AAddress = this.Truncate(debtor.AAddress, 255);
            // Passport fields are skipped when there is no passport object, unlike the binding
            // code in Insert and Update, which reads them without a check.
            if(debtor.Passport != null)
            {
                debtor.Passport.BirthPlace = this.Truncate(debtor.Passport.BirthPlace, 255);
                debtor.Passport.Serial = this.Truncate(debtor.Passport.Serial, 4);
                debtor.Passport.Number = this.Truncate(debtor.Passport.Number, 6);
                debtor.Passport.GivenBy = this.Truncate(debtor.Passport.GivenBy, 255);
                debtor.Passport.GivenCode = this.Truncate(debtor.Passport.GivenCode, 7);
            }
            // NoPayReason is truncated even for spouses, although it is stored for every
            // relationship.
            debtor.NoPayReason = this.Truncate(debtor.NoPayReason, 255);
        }

        /// <summary>
        /// Обрезать строку для размещения в БД по длине
        /// </summary>
        /// <param name="val"></param>
        /// <param name="maxLength"></param>
        /// <returns></returns>
        private String Truncate(string val, Int32 maxLength)
        {
            // A non-positive limit gives an empty string even for null input.
            if(maxLength <= 0)
            {
                return string.Empty;
            }
            // Null and empty strings are returned as they are, so a null field stays null and is
            // bound as a database null.
            if(string.IsNullOrEmpty(val))
            {
                return val;
            }
            // Values within the limit are returned untouched, including any surrounding spaces.
            if(val.Length <= maxLength)
            {
                return val;
            }
            // Whitespace is trimmed only when the value is too long. For example, a 53-character
            // name with three trailing spaces trims to 50 and is kept whole, while a 60-character
            // name without spaces is cut to its first 50.
            var trimmed = val.Trim();
            // Substring keeps the leading characters, so the end of an over-long value is lost.
            return trimmed.Length <= maxLength ? trimmed : trimmed.Substring(0, maxLength);
        }

        /// <summary>
        /// Сформировать JSON текст.
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        private String ToJson(object value)
        {
            // Null gives null, so an unset collection is stored as a database null rather than
            // "null" text.
            if(value == null)
            {
                return null;
            }
            // An empty list serialises to "[]", which is not null or empty, so readers parse it
            // back into an empty list.
            return JsonConvert.SerializeObject(value);
        }
        #endregion

        #endregion
    }
}
