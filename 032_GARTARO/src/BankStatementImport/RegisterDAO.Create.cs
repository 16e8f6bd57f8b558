/*
 * Writes debtors, manager procedures and manager-debtor links taken from court data into the
 * Deptor, ManagerProcedure and ManagerDeptor tables, with one INSERT per method on the connection
 * inherited from RegisterDAO. Each method builds its SQL text with a StringBuilder, binds every
 * value as a named parameter through the Common helpers, and runs the command inside the
 * transaction the caller passes, so the caller decides whether the inserts commit or roll back
 * together. No row keys are generated here: debtor, procedure and link ids all come from the
 * caller's objects. Any failure, including date and region-code parsing, is rethrown as an
 * Exception with a Russian message and the original error as its inner exception.
 */
using OBVEVO.Data;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.ManagerProcedure;
using OBVEVO.Domain.Procedures;
using log4net;
using Newtonsoft.Json;
using System;
using System.Data;
using System.Text;
using Common = GARTARO.Data.CS.Common;

namespace BankStatementImport
{
    /// <summary>
    /// Derives from RegisterDAO only to reuse its protected _connection; the base parameter
    /// builders are never called here, and all binding goes through Common instead.
    /// </summary>
    internal class CourtRecordWriter : GARTARO.Data.CS.ProcedureRegister.DAO.RegisterDAO
    {
        private static ILog logger = LogManager.GetLogger(typeof(CourtRecordWriter));
        /// <summary>
        /// Both ages are compared with the debtor's computed age in InsertDebtor, and reaching the
        /// value exactly already counts as retired.
        /// </summary>
        private int MaleRetireAge = 65; // Пенсионный возраст для мужчин
        private int FemaleRetireAge = 63; // Пенсионный возраст для женщин

        /// <summary>
        /// The base class stores the connection without opening it, and the transaction passed to
        /// each insert must belong to this same connection.
        /// </summary>
        public CourtRecordWriter(IDbConnection conn) : base(conn) {        
        }

        /// <summary>
        /// Inserts one Deptor row for courtDebtor, keyed by courtDebtor.Id. Address and Passport
        /// are read without null checks, so a null one throws inside the try and is wrapped like
        /// any other error.
        /// </summary>
        internal void InsertDebtor(CourtDebtorInfo courtDebtor, IDbTransaction tr)
        {
            StringBuilder sqlInsertBuilder = new StringBuilder();
            sqlInsertBuilder.Append("INSERT INTO Deptor (");
            sqlInsertBuilder.Append("fullname, inn, ogrn, snils, ");
            sqlInsertBuilder.Append("category, post_index, region1, city, ");
            sqlInsertBuilder.Append("a_address, post_index2, region2, city2, ");
            sqlInsertBuilder.Append("a_address2, sex, last_name, first_name, ");
            sqlInsertBuilder.Append("middle_name, date_birth, is_pensioner, is_employable, ");
            sqlInsertBuilder.Append("place_birth, passport_series, passport_number, passport_given, passport_code, passport_date, id_region, id_region_fact, ");
            // PostgreSQL connections get the name column unquoted, while other connections get the
            // bracket-quoted [name] form, which PostgreSQL does not accept; the VALUES part and
            // parameter names are the same for both.
            if (Common.IsNpgsqlConnection(_connection))
            {
                sqlInsertBuilder.Append("json, name, manager_lastname, manager_firstname,");
            }
            else 
            {
                sqlInsertBuilder.Append("json, [name], manager_lastname, manager_firstname,");                
            }
            sqlInsertBuilder.Append("manager_middlename, manager_type, deregistred, deptor_id");
            sqlInsertBuilder.Append(") VALUES (");
            sqlInsertBuilder.Append("@fullname, @inn, @ogrn, @snils, ");
            sqlInsertBuilder.Append("@category, @post_index, @region1, @city, ");
            sqlInsertBuilder.Append("@a_address, @post_index2, @region2, @city2, ");
            sqlInsertBuilder.Append("@a_address2, @sex, @last_name, @first_name, ");
            sqlInsertBuilder.Append("@middle_name, @date_birth, @is_pensioner, @is_employable, ");
            sqlInsertBuilder.Append("@place_birth, @passport_series, @passport_number, @passport_given, ");
            sqlInsertBuilder.Append("@passport_code, @passport_date, ");
            sqlInsertBuilder.Append("@id_region, @id_region_fact, ");
            sqlInsertBuilder.Append("@json, @name, @manager_lastname, @manager_firstname,");
            sqlInsertBuilder.Append("@manager_middlename, @manager_type, @deregistred, @deptor_id");
            sqlInsertBuilder.Append(")");
            // The try covers command creation, every parameter conversion and the execution, so
            // parse failures below surface through the same wrapper as database errors.
            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    // Enlists in the caller's transaction; using disposes only the command,
                    // leaving the transaction and connection open for the caller.
                    command.Transaction = tr;
                    command.CommandText = sqlInsertBuilder.ToString();
                    Common.AddTypedParameter(command, "@fullname", DbType.String, Common.DbValue(courtDebtor.FullName));
                    Common.AddTypedParameter(command, "@inn", DbType.String, Common.DbValue(courtDebtor.Inn));
                    Common.AddTypedParameter(command, "@ogrn", DbType.String, Common.DbValue(courtDebtor.Ogrn));
                    Common.AddTypedParameter(command, "@snils", DbType.String, Common.DbValue(courtDebtor.Snils));
                    // Only physical persons get a category text; any other debtor gets an empty
                    // string rather than null.
                    Common.AddTypedParameter(command, "@category", DbType.String, courtDebtor.IsPhysical ? "Физическое лицо" : "");
                    // The same address values fill both column groups: post_index, region1, city,
                    // a_address, and the ones ending in 2.
                    Common.AddTypedParameter(command, "@post_index", DbType.String, Common.DbValue(courtDebtor.Address.PostIndex));
                    Common.AddTypedParameter(command, "@region1", DbType.String, Common.DbValue(courtDebtor.Address.Subject));
                    Common.AddTypedParameter(command, "@city", DbType.String, Common.DbValue(courtDebtor.Address.City));
                    Common.AddTypedParameter(command, "@a_address", DbType.String, GetAddress(courtDebtor.Address));
                    Common.AddTypedParameter(command, "@post_index2", DbType.String, Common.DbValue(courtDebtor.Address.PostIndex));
                    Common.AddTypedParameter(command, "@region2", DbType.String, Common.DbValue(courtDebtor.Address.Subject));
                    Common.AddTypedParameter(command, "@city2", DbType.String, Common.DbValue(courtDebtor.Address.City)); 
                    Common.AddTypedParameter(command, "@a_address2", DbType.String, GetAddress(courtDebtor.Address));
                    // Sex is stored as a boolean, and the retirement test below compares true with
                    // the male age and false with the female age.
                    Common.AddTypedParameter(command, "@sex", DbType.Boolean, courtDebtor.Sex);
                    // Missing name parts are stored as empty strings, not as null.
                    Common.AddTypedParameter(command, "@last_name", DbType.String, string.IsNullOrEmpty(courtDebtor.LastName) ? "" : courtDebtor.LastName);
                    Common.AddTypedParameter(command, "@first_name", DbType.String, string.IsNullOrEmpty(courtDebtor.FirstName) ? "" : courtDebtor.FirstName);
                    Common.AddTypedParameter(command, "@middle_name", DbType.String, string.IsNullOrEmpty(courtDebtor.MiddleName) ? "" : courtDebtor.MiddleName);
                    // The pensioner and employable flags are set in one of three cases: with a
                    // birth date they follow the age; without one, a physical person is stored as
                    // employable and not a pensioner; any other debtor gets false for both.
                    if (!string.IsNullOrEmpty(courtDebtor.DateBirth))
                    {
                        // The birth date goes in as the raw string without a DbType, unlike the
                        // typed parameters around it, while the age below is computed from a
                        // separately parsed value.
                        Common.AddParameter(command, "@date_birth", courtDebtor.DateBirth);
                        DateTime nowYear = DateTime.Now;
                        // Convert.ToDateTime parses with the current culture, and a string it
                        // cannot read throws, which the catch below wraps.
                        DateTime birthYear = Convert.ToDateTime(courtDebtor.DateBirth);
                        // Whole years of age: the year difference, minus one when this year's
                        // birthday has not come yet. Example: a debtor born 65 years ago whose
                        // birthday is tomorrow gives 65 - 1 = 64.
                        int age = nowYear.Year - birthYear.Year - (nowYear.Month < birthYear.Month || (nowYear.Month == birthYear.Month && nowYear.Day < birthYear.Day) ? 1 : 0);
                        // Both thresholds are inclusive, so a man aged exactly 65 or a woman aged
                        // exactly 63 is marked as a pensioner and not employable.
                        if ((courtDebtor.Sex && age >= MaleRetireAge) || (!courtDebtor.Sex && age >= FemaleRetireAge))
                        {
                            Common.AddTypedParameter(command, "@is_pensioner", DbType.Boolean, true);
                            Common.AddTypedParameter(command, "@is_employable", DbType.Boolean, false);
                        }
                        else
                        {
                            Common.AddTypedParameter(command, "@is_pensioner", DbType.Boolean, false);
                            Common.AddTypedParameter(command, "@is_employable", DbType.Boolean, true);
                        }
                    }
                    else if(courtDebtor.IsPhysical)
                    {
                        Common.AddTypedParameter(command, "@date_birth", DbType.DateTime, DBNull.Value);
                        Common.AddTypedParameter(command, "@is_pensioner", DbType.Boolean, false);
                        Common.AddTypedParameter(command, "@is_employable", DbType.Boolean, true);
                    }
                    else
                    {
                        Common.AddTypedParameter(command, "@date_birth", DbType.DateTime, DBNull.Value);
                        Common.AddTypedParameter(command, "@is_pensioner", DbType.Boolean, false);
                        Common.AddTypedParameter(command, "@is_employable", DbType.Boolean, false);
                    }
                    // PlaceBirth is passed as it is, without the DbValue call used for the other
                    // text fields.
                    Common.AddTypedParameter(command, "@place_birth", DbType.String, courtDebtor.PlaceBirth);
                    Common.AddTypedParameter(command, "@passport_series", DbType.String, Common.DbValue(courtDebtor.Passport.Series));
                    Common.AddTypedParameter(command, "@passport_number", DbType.String, Common.DbValue(courtDebtor.Passport.Id));
                    Common.AddTypedParameter(command, "@passport_given", DbType.String, Common.DbValue(courtDebtor.Passport.Issued));
                    Common.AddTypedParameter(command, "@passport_code", DbType.String, Common.DbValue(courtDebtor.Passport.Code));
                    // An empty or missing passport date is stored as a typed database null;
                    // otherwise the string goes in without a DbType, like the birth date.
                    if (string.IsNullOrEmpty(courtDebtor.Passport.Date))
                    {
                        Common.AddTypedParameter(command, "@passport_date", DbType.DateTime, DBNull.Value);
                    }
                    else 
                    {
                        Common.AddParameter(command, "@passport_date", courtDebtor.Passport.Date);
                    }
                    // Int32.Parse throws on a null, empty or non-numeric region code, which aborts
                    // the insert through the catch; both region columns get the same number.
                    Common.AddTypedParameter(command, "@id_region", DbType.Int32, Int32.Parse(courtDebtor.Address.RegionCode));
                    Common.AddTypedParameter(command, "@id_region_fact", DbType.Int32, Int32.Parse(courtDebtor.Address.RegionCode));
                    // The json column holds the serialized DebtorPhysicalModel built from the
                    // Deceased value.
                    Common.AddTypedParameter(command, "@json", DbType.String, JsonConvert.SerializeObject(new DebtorPhysicalModel(courtDebtor.Deceased)));
                    Common.AddTypedParameter(command, "@name", DbType.String, courtDebtor.ShortName);
                    Common.AddTypedParameter(command, "@manager_lastname", DbType.String, Common.DbValue(courtDebtor.LeaderLastName));
                    Common.AddTypedParameter(command, "@manager_firstname", DbType.String, Common.DbValue(courtDebtor.LeaderFirstName));
                    Common.AddTypedParameter(command, "@manager_middlename", DbType.String, Common.DbValue(courtDebtor.LeaderMiddleName));
                    // LeaderType is written as its underlying number narrowed to short.
                    Common.AddTypedParameter(command, "@manager_type", DbType.Int16, (short)courtDebtor.LeaderType);
                    Common.AddTypedParameter(command, "@deregistred", DbType.Boolean, courtDebtor.Deregistred);
                    Common.AddTypedParameter(command, "@deptor_id", DbType.Guid, courtDebtor.Id);
                    // The log line is written before ExecuteNonQuery, so it appears even when the
                    // insert then fails.
                    logger.InfoFormat("Обновление данных о должнике. Наименование: {0}, ИНН: {1}, ОГРН: {2}, СНИЛС: {3}", courtDebtor.FullName, courtDebtor.Inn, courtDebtor.Ogrn, courtDebtor.Snils);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                // Every error is replaced by a general Exception with a Russian message, and the
                // original is kept as InnerException.
                throw new Exception("Произошла ошибка при добавлении данных должника", e);
            }
        }

        /// <summary>
        /// Joins the non-empty parts street, house, building, housing and office with ", "
        /// separators. Trim strips only commas at either end, not spaces, so with no street and
        /// House "5" the result is " 5", and with every part empty it is an empty string.
        /// </summary>
        private string GetAddress(OBVEVO.Domain.Address.Address address)
        {
            StringBuilder addr = new StringBuilder();
            addr.Append(string.IsNullOrEmpty(address.Street) ? "" : address.Street);
            addr.Append(string.IsNullOrEmpty(address.House) ? "" : ", " + address.House);
            addr.Append(string.IsNullOrEmpty(address.Building) ? "" : ", " + address.Building);
            addr.Append(string.IsNullOrEmpty(address.Housing) ? "" : ", " + address.Housing);
            addr.Append(string.IsNullOrEmpty(address.Office) ? "" : ", " + address.Office);
            return addr.ToString().Trim(new char[] { ',' });
        }


        /// <summary>
        /// Inserts one ManagerProcedure row linking courtProcedure.ManagerId to
        /// courtProcedure.Debtor.Id, keyed by ManProcId. Debtor is read without a null check. The
        /// row is always written as not closed, and the deceased-debtor procedure type decides
        /// which foundation and court columns are filled.
        /// </summary>
        public void InsertProcedure(CourtProcedureInfo courtProcedure, IDbTransaction tr)
        {
            StringBuilder sqlInsertBuilder = new StringBuilder();
            sqlInsertBuilder.Append("INSERT INTO ManagerProcedure (");
            sqlInsertBuilder.Append("manager_id, procedure_id, deptor_id, procedure_start, ");
            sqlInsertBuilder.Append("procedure_finish, contact_id, assigned_manager_date, verdict_def_id, ");
            sqlInsertBuilder.Append("verdict_id, judge_name, next_session_date, proc_start_resolute, ");
            sqlInsertBuilder.Append("assigned_manager_resolute, managerfee, managerfee_date, beginFoundation, ");
            sqlInsertBuilder.Append("appointFoundation, closed, project_group_id, ");
            sqlInsertBuilder.Append("manproc_id, deceased_foundation, deceased_resolution_date, deceased_foundation_date, ");
            sqlInsertBuilder.Append("begin_foundation_court, appoint_foundation_court, deceased_foundation_court, ");
            sqlInsertBuilder.Append("info_about_deposit");
            sqlInsertBuilder.Append(") VALUES (");
            sqlInsertBuilder.Append("@manager_id, @procedure_id, @deptor_id, @procedure_start, ");
            sqlInsertBuilder.Append("@procedure_finish, @contact_id, @assigned_manager_date, @verdict_def_id, ");
            sqlInsertBuilder.Append("@verdict_id, @judge_name, @next_session_date, @proc_start_resolute, ");
            sqlInsertBuilder.Append("@assigned_manager_resolute, @managerfee, @managerfee_date, @beginFoundation, ");
            sqlInsertBuilder.Append("@appointFoundation, @closed, @project_group_id, ");
            sqlInsertBuilder.Append("@manproc_id, @deceased_foundation, @deceased_resolution_date, @deceased_foundation_date, ");
            sqlInsertBuilder.Append("@begin_foundation_court, @appoint_foundation_court, @deceased_foundation_court, ");
            sqlInsertBuilder.Append("@info_about_deposit");
            sqlInsertBuilder.Append(")");
            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    command.Transaction = tr;
                    command.CommandText = sqlInsertBuilder.ToString();
                    Common.AddTypedParameter(command, "@manager_id", DbType.Guid, courtProcedure.ManagerId);
                    // ProcedureType is a Guid, and it is compared below with the DeceasedDebtor id
                    // from DBCommon.
                    Common.AddTypedParameter(command, "@procedure_id", DbType.Guid, courtProcedure.ProcedureType);
                    Common.AddTypedParameter(command, "@deptor_id", DbType.Guid, courtProcedure.Debtor.Id);
                    // OrderDate feeds three columns: procedure_start, assigned_manager_date and
                    // managerfee_date.
                    Common.AddParameter(command, "@procedure_start", courtProcedure.OrderDate);
                    Common.AddTypedParameter(command, "@procedure_finish", DbType.DateTime, Common.DbValue(courtProcedure.FinishDate));
                    // CourtID goes into contact_id.
                    Common.AddTypedParameter(command, "@contact_id", DbType.Guid, courtProcedure.CourtID);
                    Common.AddParameter(command, "@assigned_manager_date", courtProcedure.OrderDate);
                    // OrderNumber fills both verdict columns.
                    Common.AddTypedParameter(command, "@verdict_def_id", DbType.String, courtProcedure.OrderNumber);
                    Common.AddTypedParameter(command, "@verdict_id", DbType.String, courtProcedure.OrderNumber);
                    Common.AddTypedParameter(command, "@judge_name", DbType.String, Common.DbValue(courtProcedure.JudgeName));
                    // The check reads the NextSessionDate string, while the value written is the
                    // NextSessionDateTime property.
                    if (!string.IsNullOrEmpty(courtProcedure.NextSessionDate))
                    {
                        Common.AddTypedParameter(command, "@next_session_date", DbType.DateTime, courtProcedure.NextSessionDateTime);
                    }
                    else
                    {
                        Common.AddTypedParameter(command, "@next_session_date", DbType.DateTime, DBNull.Value);
                    }
                    // One resolution date fills both resolution columns, and an empty or missing
                    // one makes both database null.
                    if (!string.IsNullOrEmpty(courtProcedure.DateResolution))
                    {
                        Common.AddParameter(command, "@proc_start_resolute", courtProcedure.DateResolution);
                        Common.AddParameter(command, "@assigned_manager_resolute", courtProcedure.DateResolution);
                    }
                    else
                    {
                        Common.AddParameter(command, "@proc_start_resolute", DBNull.Value);
                        Common.AddParameter(command, "@assigned_manager_resolute", DBNull.Value);
                    }
                    // Cost is bound without a DbType, so the provider infers the type from the
                    // value.
                    Common.AddParameter(command, "@managerfee", courtProcedure.Cost);
                    Common.AddParameter(command, "@managerfee_date", courtProcedure.OrderDate);
                    Common.AddTypedParameter(command, "@beginFoundation", DbType.Int16, (short)courtProcedure.BeginFoundationType);
                    // For deceased-debtor procedures appointFoundation copies BeginFoundationType;
                    // for every other type -1 is written.
                    if (courtProcedure.ProcedureType == DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor))
                    {
                        Common.AddTypedParameter(command, "@appointFoundation", DbType.Int16, (short)courtProcedure.BeginFoundationType);
                    }
                    else 
                    {
                        Common.AddTypedParameter(command, "@appointFoundation", DbType.Int16, (short)-1);
                    }
                    // New rows are always inserted as open.
                    Common.AddTypedParameter(command, "@closed", DbType.Boolean, false);
                    Common.AddTypedParameter(command, "@project_group_id", DbType.Int32, courtProcedure.ProjectGroupId);
                    Common.AddTypedParameter(command, "@manproc_id", DbType.Guid, courtProcedure.ManProcId);
                    // The deceased-debtor branch fills the deceased columns from the procedure;
                    // the other branch writes -1 and database nulls there.
                    if (courtProcedure.ProcedureType == DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor))
                    {
                        Common.AddTypedParameter(command, "@deceased_foundation", DbType.Int16, (short)courtProcedure.BeginFoundationType);
                        if (string.IsNullOrEmpty(courtProcedure.DateResolution))
                        {
                            Common.AddParameter(command, "@deceased_resolution_date", DBNull.Value);
                        }
                        else 
                        {
                            Common.AddParameter(command, "@deceased_resolution_date", courtProcedure.DateResolution);
                        }
                        Common.AddParameter(command, "@deceased_foundation_date", courtProcedure.OrderDate);
                        // With a Resolution foundation, the appeal court name, or an empty string
                        // when it is missing, goes into all three court columns; any other
                        // foundation leaves all three empty.
                        if (courtProcedure.BeginFoundationType == OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Resolution) {
                            Common.AddTypedParameter(command, "@begin_foundation_court", DbType.String, string.IsNullOrEmpty(courtProcedure.AppealCourt) ? string.Empty : courtProcedure.AppealCourt);
                            Common.AddTypedParameter(command, "@appoint_foundation_court", DbType.String, string.IsNullOrEmpty(courtProcedure.AppealCourt) ? string.Empty : courtProcedure.AppealCourt);
                            Common.AddTypedParameter(command, "@deceased_foundation_court", DbType.String, string.IsNullOrEmpty(courtProcedure.AppealCourt) ? string.Empty : courtProcedure.AppealCourt);
                        } else {
                            Common.AddTypedParameter(command, "@begin_foundation_court", DbType.String, string.Empty);                            
                            Common.AddTypedParameter(command, "@appoint_foundation_court", DbType.String, string.Empty);
                            Common.AddTypedParameter(command, "@deceased_foundation_court", DbType.String, string.Empty);
                        }
                    }
                    else
                    {
                        Common.AddTypedParameter(command, "@deceased_foundation", DbType.Int16, (short)-1);
                        Common.AddParameter(command, "@deceased_resolution_date", DBNull.Value);
                        Common.AddParameter(command, "@deceased_foundation_date", DBNull.Value);
                        // Outside the deceased branch only begin_foundation_court can carry the
                        // appeal court, and the appoint and deceased court columns are always
                        // empty.
                        if (courtProcedure.BeginFoundationType == OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Resolution)
                        {
                            Common.AddTypedParameter(command, "@begin_foundation_court", DbType.String, string.IsNullOrEmpty(courtProcedure.AppealCourt) ? string.Empty : courtProcedure.AppealCourt);
                        }
                        else
                        {
                            Common.AddTypedParameter(command, "@begin_foundation_court", DbType.String, string.Empty);
                        }
                        Common.AddTypedParameter(command, "@appoint_foundation_court", DbType.String, string.Empty);
                        Common.AddTypedParameter(command, "@deceased_foundation_court", DbType.String, string.Empty);
                    }
                    // info_about_deposit always starts as an empty string.
                    Common.AddTypedParameter(command, "@info_about_deposit", DbType.String, string.Empty);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                throw new Exception("Произошла ошибка при добавлении данных процедуры", e);
            }
        }


        /// <summary>
        /// Inserts one ManagerDeptor row pairing managerId with debtorId in the caller's
        /// transaction. Nothing here checks for an existing pair, so a repeated call inserts it
        /// again unless the database rejects it.
        /// </summary>
        public void InsertManagerDebtorLink(Guid managerId, Guid debtorId, IDbTransaction tr)
        {
            StringBuilder sqlInsertBuilder = new StringBuilder();
            sqlInsertBuilder.Append("INSERT INTO ManagerDeptor (");
            sqlInsertBuilder.Append("manager_id, deptor_id");
            sqlInsertBuilder.Append(") VALUES (");
            sqlInsertBuilder.Append("@manager_id, @deptor_id");
            sqlInsertBuilder.Append(")");
            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    command.Transaction = tr;
                    command.CommandText = sqlInsertBuilder.ToString();
                    Common.AddTypedParameter(command, "@manager_id", DbType.Guid, managerId);
                    Common.AddTypedParameter(command, "@deptor_id", DbType.Guid, debtorId);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                throw new Exception("Произошла ошибка при добавлении связки арбитражный управляющий-должник", e);
            }
        }

    }
}
