/*
 * Reads debtor, manager and manager-procedure records for packet requests, builds internal models
 * through the DBO helper classes and fills name declensions with one shared decliner. Each Get
 * method checks its per-instance dictionary, runs a parameterized query, caches the model built
 * from the first row, then adds declension data to that same cached object. GetMailOutMask and
 * GetManagerByManProcId reach the procedure through GetManagerProcedureById. The two update
 * methods load the target into the cache, overwrite some of its fields there and write them back
 * with an UPDATE. Failures inside the query blocks are rethrown as PacketRequestDAOException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using GARTARO.DBHelpers;
using GARTARO.NameDeclension.Core;
using GARTARO.NameDeclension.Core.Interfaces;
using GARTARO.NameDeclension.Data;
using GARTARO.PacketRequest.Data.DBModel;
using GARTARO.PacketRequest.Data.Interfaces;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.PacketRequest;
using DebtorInfo = OBVEVO.Domain.PacketRequest.DebtorInfo;

namespace GARTARO.PacketRequest.Data
{
    /// <summary>
    /// Implements all four DAO interfaces over the one connection held by BaseDAO. The Get methods
    /// return the cached model objects themselves, so a change a caller makes to a returned object
    /// is seen by later lookups on the same instance.
    /// </summary>
    public class PacketRequestDAO: BaseDAO,
        IPacketRequestDAO<DebtorInfo, ManagerInfo, ManagerProcedureInfo>,
        IDebtorDAO<DebtorInfo>,
        IManagerDAO<ManagerInfo>,
        IManagerProcedureDAO<ManagerProcedureInfo>
    {

        /// <summary>
        /// Built once in the constructor from a person-name declension DAO and passed to every
        /// Fill...Declension helper call.
        /// </summary>
        protected readonly IDecliner<Declension<string>> _decliner;

        /// <summary>
        /// These dictionaries live as long as the DAO and are never cleared here. A missing row is
        /// never cached, so each lookup of an unknown id queries the database again. _managerCache
        /// also gets entries keyed by a procedure id from GetManagerByManProcId.
        /// </summary>
        internal readonly IDictionary<Guid, DebtorInfoDBModel> _debtorCache = new Dictionary<Guid, DebtorInfoDBModel>();
        internal readonly IDictionary<Guid, ManagerInfoDBModel> _managerCache = new Dictionary<Guid, ManagerInfoDBModel>();
        internal readonly IDictionary<Guid, ManagerProcedureDBModel> _managerProcedureCache = new Dictionary<Guid, ManagerProcedureDBModel>();

        /// <summary>
        /// The same connection backs both this DAO and the declension DAO created here, so the
        /// declension reads made during Fill...Declension also run on it.
        /// </summary>
        public PacketRequestDAO(IDbConnection conn) : base(conn)
        {
            var daoNameDecliner = DeclensionDAOFactory.CreateForPerson(conn);
            _decliner = DeclinerFactory.CreateForString(daoNameDecliner);

        }

        /// <summary>
        /// Returns the cached model when there is one. Otherwise it reads one Deptor row with its
        /// bank contact, caches it, adds previous name forms for individuals and fills in the
        /// declension. Returns null when no row matches; rows after the first are ignored.
        /// </summary>
        public DebtorInfo GetDebtorById(Guid id)
        {
            if (_debtorCache.ContainsKey(id))
                return _debtorCache[id];

            // The LEFT JOIN keeps debtors that have no account contact, whose bank_ columns then
            // come back null. The contact's firstname and middlename are read as bank_bik and
            // bank_correspondentAccount. bank_name takes shortname unless it is null or empty:
            // shortname '' with lastname 'X' gives 'X'.
            string sql = @"SELECT D.*, C.firstname as bank_bik, C.middlename as bank_correspondentAccount, IIf(C.shortname IS NULL OR C.shortname = '', C.lastname, C.shortname) as bank_name FROM Deptor as D LEFT JOIN Contact as C ON D.account_contact_id = C.contact_id WHERE deptor_id = @debtor_id";

            using (IDbCommand cmd = _conn.CreateCommand())
            {

                try
                {
                    cmd.CommandText = sql;
                    cmd.AddParameterWithValue("@debtor_id", DbType.Guid, id, _dbParamExtension);

                    DebtorInfoDBModel debtor = null;
                    using (IDataReader rdr = cmd.ExecuteReader())
                    {
                        if (rdr.Read())
                        {
                            debtor = DebtorDBOHelper.GetDebtorCommonInfo(rdr);
                            // The cached instance is the same object the next steps fill in. After
                            // a successful call, later cache hits return it with previous names
                            // and declension already set, without repeating those steps.
                            _debtorCache.Add(id, debtor);
                        }
                    }

                    if (debtor == null)
                        return null;

                    // Определение ФИО должника (для физлица)
                    if (debtor.IsPerson)
                        DebtorDBOHelper.AddPrevFIOFormulations(debtor);

                    // Получение данных по склонению ФИО и наименования
                    DebtorDBOHelper.FillDebtorDeclension(debtor, _decliner);

                    return debtor;

                }
                catch (Exception e)
                {
                    // Any failure in the query or in the helper calls, the declension step
                    // included, is wrapped with a debtor-specific message, and the original
                    // exception is kept as InnerException.
                    throw new PacketRequestDAOException("Ошибка при получении данных должника. ", e);
                }
            }
        }

        /// <summary>
        /// Follows the same cache-then-query flow as GetDebtorById, for a Manager row, and returns
        /// null when no manager has this id.
        /// </summary>
        public ManagerInfo GetManagerById(Guid id)
        {
            if (_managerCache.ContainsKey(id))
                return _managerCache[id];

            // The explicit column list feeds ManagerDBOHelper.GetManagerCommonInfo.
            // GetManagerByManProcId sends SELECT * rows from the same table to the same helper, so
            // any column the helper needs must also appear in this list.
            string sql = @"SELECT 
                                            manager_id,
                                            firstname,
                                            lastname,
                                            middlename,
                                            sex,
                                            a_index,
                                            a_region,
                                            a_city,
                                            a_address,
                                            h_index,
                                            h_region,
                                            h_city,
                                            h_address,
                                            c_address,
                                            corresp_address_json,
                                            phone,
                                            celphone,
                                            fax,
                                            email,
                                            passport_series,
                                            passport_number,
                                            passport_given,
                                            passport_date,
                                            passport_code,
                                            date_birth,
                                            place_birth,
                                            memberof,
                                            shortsro,
                                            member_no,
                                            sro_address,
                                            sro_inn,
                                            sro_ogrn,
                                            sro_address_json,
                                            default_post_address,
                                            inn,
                                            snils,
                                            declension_id,
                                            sign_image,
                                            rpss_api_id,
                                            rpss_api_token
                                        FROM Manager 
                                        WHERE manager_id = @manager_id";

            using (IDbCommand cmd = _conn.CreateCommand())
            {

                try
                {
                    cmd.CommandText = sql;
                    cmd.AddParameterWithValue("@manager_id", DbType.Guid, id, _dbParamExtension);

                    ManagerInfoDBModel managerInfo = null;
                    using (IDataReader rdr = cmd.ExecuteReader())
                    {
                        if (rdr.Read())
                        {
                            managerInfo = ManagerDBOHelper.GetManagerCommonInfo(rdr);
                            _managerCache.Add(id, managerInfo);
                        }
                    }

                    if (managerInfo == null)
                        return null;

                    // Получение данных по склонению ФИО и наименования
                    ManagerDBOHelper.FillManagerDeclension(managerInfo, _decliner);

                    return managerInfo;

                }
                catch (Exception e)
                {
                    throw new PacketRequestDAOException("Ошибка при получении данных АУ. ", e);
                }
            }
        }
        /// <summary>
        /// Loads a ManagerProcedure row joined to its court contact and its procedure type. Because
        /// both joins are INNER JOINs, a procedure whose contact_id or procedure_id has no match
        /// returns null, just like an unknown id.
        /// </summary>
        public ManagerProcedureInfo GetManagerProcedureById(Guid id)
        {
            if (_managerProcedureCache.ContainsKey(id))
                return _managerProcedureCache[id];

            // The court fields come from Contact under court_ aliases, with lastname read as
            // court_name. ProcedureList supplies procedure_type_name and managertitle.
            string sql = @"SELECT MP.*, C.lastname as court_name, C.post_index as court_index, C.region1 as court_region, C.city as court_city, C.a_address as court_address, P.name as procedure_type_name, P.managertitle as managertitle FROM ((ManagerProcedure as MP INNER JOIN Contact as C ON C.contact_id = MP.contact_id) INNER JOIN ProcedureList as P ON MP.procedure_id = P.procedure_id) WHERE MP.manproc_id = @manproc_id";

            using (IDbCommand cmd = _conn.CreateCommand())
            {
                try
                {
                    cmd.CommandText = sql;
                    cmd.AddParameterWithValue("@manproc_id", DbType.Guid, id, _dbParamExtension);

                    ManagerProcedureDBModel mpInfo = null;
                    using (IDataReader rdr = cmd.ExecuteReader())
                    {

                        if (rdr.Read())
                        {
                            mpInfo = ManagerProcedureDBOHelper.GetManagerProcedureCommonInfo(rdr);
                            _managerProcedureCache.Add(id, mpInfo);
                        }
                    }

                    if (mpInfo == null)
                        return null;
                    
                    // Получение данных по склонению наименования судебного органа
                    ManagerProcedureDBOHelper.FillManagerProcedureDeclension(mpInfo, _decliner);

                    return mpInfo;

                }
                catch (Exception e)
                {
                    throw new PacketRequestDAOException("Ошибка при получении данных по процедуре. ", e);
                }
            }
        }
        /// <summary>
        /// On a cache miss it loads the procedure through GetManagerProcedureById, then reads the
        /// cache again rather than using the return value. An unknown id gives string.Empty instead
        /// of null, and errors from the load arrive as PacketRequestDAOException.
        /// </summary>
        public string GetMailOutMask(Guid id)
        {
            if (!_managerProcedureCache.ContainsKey(id))
                GetManagerProcedureById(id);

            if (!_managerProcedureCache.ContainsKey(id))
                return string.Empty;

            var mProc = _managerProcedureCache[id];
            return mProc.MailOutMask;
        }

        /// <summary>
        /// Loads the debtor into the cache if needed, copies passport, juridical address, INN, OGRN
        /// and SNILS onto the cached object, then writes the same values to the Deptor row. The id
        /// must name an existing debtor, because the cache is indexed directly after the load.
        /// </summary>
        public void UpdateDebtor(Guid id, DebtorInfo debtor)
        {
            DebtorInfoDBModel debtorToUpdate = null;
            if (!_debtorCache.ContainsKey(id))
                GetDebtorById(id);
            debtorToUpdate = _debtorCache[id];

            // The cached model is changed before the UPDATE runs, so readers of this DAO see the
            // new values even if the statement later fails.
            debtorToUpdate.Passport = debtor.Passport;
            debtorToUpdate.JuridicalAddress = debtor.JuridicalAddress;
            debtorToUpdate.INN = debtor.INN;
            debtorToUpdate.OGRN = debtor.OGRN;
            debtorToUpdate.SNILS = debtor.SNILS;

            // Of the address, only the postal index, the region id and text, the city and the
            // street are stored. The passport fields and the INN, OGRN and SNILS are stored with
            // them, and other columns are left untouched.
            string sql = "UPDATE Deptor SET post_index = @post_index, id_region = @id_region, region1 = @region1, city = @city, a_address = @a_address, passport_series = @passport_series, passport_number = @passport_number, passport_given = @passport_given, passport_date = @passport_date, passport_code = @passport_code, date_birth = @date_birth, place_birth = @place_birth, inn = @inn, ogrn = @ogrn, snils = @snils WHERE deptor_id = @debtor_id";

            using (IDbCommand cmd = _conn.CreateCommand())
            {
                try
                {
                    cmd.CommandText = sql;
                    // Parameters are added in the order their placeholders appear in the
                    // statement, which matters for providers that bind by position. A null
                    // JuridicalAddress or Passport, or one of their nested parts, fails here and
                    // reaches the caller as a PacketRequestDAOException from the catch below.
                    cmd.AddParameterWithValue("@post_index", DbType.String, debtor.JuridicalAddress.индекс.DbValue(), _dbParamExtension);
                    cmd.AddParameterWithValue("@id_region", DbType.Int16, debtor.JuridicalAddress.субъект.id.DbValue(), _dbParamExtension);
                    cmd.AddParameterWithValue("@region1", DbType.String, debtor.JuridicalAddress.субъект.text.DbValue(), _dbParamExtension);
                    cmd.AddParameterWithValue("@city", DbType.String, debtor.JuridicalAddress.город.text.DbValue(), _dbParamExtension);
                    cmd.AddParameterWithValue("@a_address", DbType.String, debtor.JuridicalAddress.улица.text.DbValue(), _dbParamExtension);
                    cmd.AddParameterWithValue("@passport_series", DbType.String, debtor.Passport.Serial.DbValue(), _dbParamExtension);
                    cmd.AddParameterWithValue("@passport_number", DbType.String, debtor.Passport.Number.DbValue(), _dbParamExtension);
                    cmd.AddParameterWithValue("@passport_given", DbType.String, debtor.Passport.GivenBy.DbValue(), _dbParamExtension);
                    // An empty nullable date is sent as DBNull.Value, so the column is set to NULL
                    // rather than to a default date.
                    if (debtor.Passport.GivenDate.HasValue)
                        cmd.AddParameterWithValue("@passport_date", DbType.DateTime, debtor.Passport.GivenDate.Value, _dbParamExtension);
                    else
                        cmd.AddParameterWithValue("@passport_date", DbType.DateTime, DBNull.Value, _dbParamExtension);
                    cmd.AddParameterWithValue("@passport_code", DbType.String, debtor.Passport.GivenCode.DbValue(), _dbParamExtension);
                    if (debtor.Passport.BirthDate.HasValue)
                        cmd.AddParameterWithValue("@date_birth", DbType.DateTime, debtor.Passport.BirthDate.Value, _dbParamExtension);
                    else
                        cmd.AddParameterWithValue("@date_birth", DbType.DateTime, DBNull.Value, _dbParamExtension);
                    cmd.AddParameterWithValue("@place_birth", DbType.String, debtor.Passport.BirthPlace.DbValue(), _dbParamExtension);
                    cmd.AddParameterWithValue("@inn", DbType.String, debtor.INN.DbValue(), _dbParamExtension);
                    cmd.AddParameterWithValue("@ogrn", DbType.String, debtor.OGRN.DbValue(), _dbParamExtension);
                    cmd.AddParameterWithValue("@snils", DbType.String, debtor.SNILS.DbValue(), _dbParamExtension);
                    cmd.AddParameterWithValue("@debtor_id", DbType.Guid, id, _dbParamExtension);

                    cmd.ExecuteNonQuery();

                }
                catch (Exception e)
                {
                    throw new PacketRequestDAOException("Ошибка при обновлении данных должника. ", e);
                }
            }
        }

        /// <summary>
        /// Resolves the procedure first, then queries the Manager row for its ManagerId. Unlike
        /// GetManagerById, it never reads _managerCache and always runs the query.
        /// </summary>
        public ManagerInfo GetManagerByManProcId(Guid id)
        {
            if (!_managerProcedureCache.ContainsKey(id))
                GetManagerProcedureById(id);

            // Indexed directly after the load, so the procedure id must exist. This line is
            // outside the try block below, so an error here is not wrapped in
            // PacketRequestDAOException.
            var managerProc = _managerProcedureCache[id];

            string sql = "SELECT * FROM Manager WHERE manager_id = @manager_id";

            using (IDbCommand cmd = _conn.CreateCommand())
            {
                try
                {
                    cmd.CommandText = sql;
                    cmd.AddParameterWithValue("@manager_id", DbType.Guid, managerProc.ManagerId, _dbParamExtension);

                    ManagerInfoDBModel managerInfo = null;
                    using (IDataReader rdr = cmd.ExecuteReader())
                    {
                        // A missing manager row throws here, and the catch turns that into a
                        // PacketRequestDAOException. So this method reports the case with an
                        // exception, where GetManagerById returns null.
                        if (rdr.Read())
                        {
                            managerInfo = ManagerDBOHelper.GetManagerCommonInfo(rdr);
                            // The entry is stored under the procedure id passed in, not the
                            // manager id. Indexer assignment is used, so a repeat call replaces
                            // the entry instead of failing on a duplicate key.
                            _managerCache[id] = managerInfo;
                        }
                        else
                            throw new Exception("Отсутствует АУ с заданым идентификатором!");
                    }

                    if (managerInfo == null)
                        return null;

                    // Получение данных по склонению ФИО и наименования
                    ManagerDBOHelper.FillManagerDeclension(managerInfo, _decliner);

                    return managerInfo;

                }
                catch (Exception e)
                {
                    throw new PacketRequestDAOException("Ошибка при получении данных АУ. ", e);
                }
            }
        }
        /// <summary>
        /// Writes only the RPSS API id and token of a manager, and ignores a null argument. The
        /// cached manager is loaded if needed and updated in memory before the UPDATE is sent.
        /// </summary>
        public void UpdateApiInfo(ManagerInfo manager)
        {
            if (manager == null)
                return;

            ManagerInfoDBModel managerToUpdate = null;
            if (!_debtorCache.ContainsKey(manager.ManagerId))
                GetManagerById(manager.ManagerId);
            // GetManagerById returns the cached entry or loads and caches the row, so this indexer
            // finds it whenever the manager exists. An unknown ManagerId fails here, outside the
            // try block.
            managerToUpdate = _managerCache[manager.ManagerId];

            managerToUpdate.RpssApiId = manager.RpssApiId;
            managerToUpdate.RpssApiToken = manager.RpssApiToken;

            string sql = "UPDATE Manager SET rpss_api_id = @rpss_api_id, rpss_api_token = @rpss_api_token WHERE manager_id = @manager_id";

            using (IDbCommand cmd = _conn.CreateCommand())
            {
                try
                {
                    cmd.CommandText = sql;
                    cmd.AddParameterWithValue("@rpss_api_id", DbType.String, manager.RpssApiId.DbValue(), _dbParamExtension);
                    cmd.AddParameterWithValue("@rpss_api_token", DbType.String, manager.RpssApiToken.DbValue(), _dbParamExtension);
                    cmd.AddParameterWithValue("@manager_id", DbType.Guid, manager.ManagerId, _dbParamExtension);

                    cmd.ExecuteNonQuery();

                }
                catch (Exception e)
                {
                    throw new PacketRequestDAOException("Ошибка при обновлении данных АУ. ", e);
                }
            }
        }

    }

    /// <summary>
    /// Thrown for every wrapped data failure in PacketRequestDAO. Both constructors put one fixed
    /// Russian prefix in front of the given message, so callers see it before the method-specific
    /// part.
    /// </summary>
    internal class PacketRequestDAOException : Exception
    {
        internal PacketRequestDAOException(string message) : base("Ошибка при получении данных для генерации общего запроса ПГЗ: " + message)
        {
        }

        internal PacketRequestDAOException(string message, Exception innerException) : base("Ошибка при получении данных для генерации общего запроса ПГЗ: " + message, innerException)
        {
        }
    }
}
