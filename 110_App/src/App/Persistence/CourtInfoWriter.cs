/*
 * Writes court-case data into the database within a transaction supplied by the caller: a debtor
 * row, a court consideration record and a manager–debtor link. Each method builds a fixed
 * parameterized INSERT, binds values through DatabaseHelpers, runs it on the inherited connection
 * and rethrows any failure as a new Exception with a Russian message and the original as
 * InnerException. The debtor and link inserts carry ON CONFLICT DO NOTHING, so repeating them for
 * an existing key changes nothing, while the procedure insert has no such clause. No order between
 * the three calls is enforced here.
 */
using log4net;
using System;
using System.Data;
using System.Text;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.Procedures;
using Newtonsoft.Json;
using OBVEVO.Engine.Query.Queries;
using OBVEVO.Domain.ManagerProcedure;
using OBVEVO.Engine.Diagnostics;
using OBVEVO.Domain.Address;
using App.Data4;
using App.Dialogs2;
using App.DocumentScanning;
using App.Resources;

namespace App.Persistence
{
    class CourtInfoWriter : DbAccessBase
    {
        /// <summary>
        /// Static logger; only SaveDebtor writes to it.
        /// </summary>
        private static ILog _log = LogManager.GetLogger(typeof(CourtInfoWriter));
        /// <summary>
        /// Age thresholds in completed years for the possible-pensioner flag; debtor.Sex true is
        /// compared with the 65 value and false with the 63 value.
        /// </summary>
        private int BoundaryYearForWomen = 65;
        private int BoundaryYearForMen = 63;
        public CourtInfoWriter(IDbConnection connection)
            : base(connection)
        {
        }

        /// <summary>
        /// Inserts one efrsbdebtor row keyed by debtor.Id; an existing row with that key is left
        /// untouched rather than updated. debtor.Address and debtor.Passport are read directly and
        /// must be non-null, and Address.RegionCode must parse as an integer or the whole save
        /// fails with the wrapped exception.
        /// </summary>
        internal void SaveDebtor(CourtDebtorInfo debtor, IDbTransaction transaction)
        {
            // The column list and the VALUES list are matched by position, so a new column needs a
            // placeholder at the same position and a matching parameter added below.
            StringBuilder sql = new StringBuilder();
            sql.Append("INSERT INTO efrsbdebtor (fullname, inn, ogrn, snils, type, zipcode, region, city, address, zipcode_fact,  ");
            sql.Append("region_fact, city_fact, address_fact, sex, lastname, firstname, middlename, datebirth, maybe_is_pensioner,   ");
            sql.Append("is_pensioner, placebirth, seria, passport_id, issued, issued_division_id, passportdate, region_code, region_fact_code,  ");
            sql.Append("deceased, shortname, leader_lastname, leader_firstname, leader_middlename, leader_type, deregistred, id) ");
            sql.Append("VALUES (@fullname, @inn, @ogrn, @snils, @type, @zipcode, @region, @city, @address, @zipcode_fact, ");
            // The placeholder is @maybe_ispensioner while the column is maybe_is_pensioner; the
            // parameters added below use the placeholder spelling, so both must change together if
            // renamed.
            sql.Append("@region_fact, @city_fact, @address_fact, @sex, @lastname, @firstname, @middlename, @datebirth, @maybe_ispensioner, ");
            sql.Append("@is_pensioner, @placebirth, @seria, @passport_id, @issued, @issued_division_id, @passportdate, @region_code, @region_fact_code, ");
            sql.Append("@deceased, @shortname, @leader_lastname, @leader_firstname, @leader_middlename, @leader_type, @deregistred, @id) ");
            // PostgreSQL clause: a duplicate on the primary key constraint yields zero affected
            // rows instead of an error.
            sql.Append("ON CONFLICT ON CONSTRAINT efrsbdebtor_pkey DO NOTHING");

            try
            {
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    // Binding the caller's transaction means this insert commits or rolls back
                    // with the caller's other writes.
                    cmd.Transaction = transaction;
                    cmd.CommandText = sql.ToString();
                    DatabaseHelpers.AddTypedParameter(cmd, "fullname", DbType.String, DatabaseHelpers.ToDbValue(debtor.FullName));
                    DatabaseHelpers.AddTypedParameter(cmd, "inn", DbType.String, DatabaseHelpers.ToDbValue(debtor.Inn));
                    DatabaseHelpers.AddTypedParameter(cmd, "ogrn", DbType.String, DatabaseHelpers.ToDbValue(debtor.Ogrn));
                    DatabaseHelpers.AddTypedParameter(cmd, "snils", DbType.String, DatabaseHelpers.ToDbValue(debtor.Snils));
                    // The debtor type is stored as the text of the enum's integer value, chosen by
                    // IsPhysical.
                    DatabaseHelpers.AddTypedParameter(cmd, "type", DbType.String, debtor.IsPhysical ? ((int)EfrsbDebtorType.Phisical).ToString() : ((int)EfrsbDebtorType.Юридическое_лицо).ToString());
                    DatabaseHelpers.AddTypedParameter(cmd, "zipcode", DbType.String, DatabaseHelpers.ToDbValue(debtor.Address.PostIndex));
                    DatabaseHelpers.AddTypedParameter(cmd, "region", DbType.String, DatabaseHelpers.ToDbValue(debtor.Address.Subject));
                    DatabaseHelpers.AddTypedParameter(cmd, "city", DbType.String, DatabaseHelpers.ToDbValue(debtor.Address.City));
                    DatabaseHelpers.AddTypedParameter(cmd, "address", DbType.String, AddressToString(debtor.Address));
                    // The fact address columns receive the same Address values as the registration
                    // columns; no separate actual address is read.
                    DatabaseHelpers.AddTypedParameter(cmd, "zipcode_fact", DbType.String, DatabaseHelpers.ToDbValue(debtor.Address.PostIndex));
                    DatabaseHelpers.AddTypedParameter(cmd, "region_fact", DbType.String, DatabaseHelpers.ToDbValue(debtor.Address.Subject));
                    DatabaseHelpers.AddTypedParameter(cmd, "city_fact", DbType.String, DatabaseHelpers.ToDbValue(debtor.Address.City));
                    DatabaseHelpers.AddTypedParameter(cmd, "address_fact", DbType.String, AddressToString(debtor.Address));

                    // The same Sex flag also selects the pensioner age threshold below.
                    DatabaseHelpers.AddTypedParameter(cmd, "sex", DbType.Boolean, debtor.Sex);
                    // Null or empty names are stored as empty strings, not NULL, unlike the fields
                    // passed through ToDbValue.
                    DatabaseHelpers.AddTypedParameter(cmd, "lastname", DbType.String, string.IsNullOrEmpty(debtor.LastName) ? string.Empty : debtor.LastName);
                    DatabaseHelpers.AddTypedParameter(cmd, "firstname", DbType.String, string.IsNullOrEmpty(debtor.FirstName) ? string.Empty : debtor.FirstName);
                    DatabaseHelpers.AddTypedParameter(cmd, "middlename", DbType.String, string.IsNullOrEmpty(debtor.MiddleName) ? string.Empty : debtor.MiddleName);

                    // A non-empty birth date string is sent untyped and also parsed with
                    // Convert.ToDateTime under the current culture; text it cannot parse throws
                    // and ends in the wrapped exception.
                    if (!string.IsNullOrEmpty(debtor.DateBirth))
                    {                        
                        DatabaseHelpers.AddParameter(cmd, "datebirth", debtor.DateBirth);
                        DateTime nowDate = DateTime.Now;
                        DateTime birthDate = Convert.ToDateTime(debtor.DateBirth);
                        // Completed years: the year difference minus one, plus one back once this
                        // year's birthday is reached. Born month 8 day 15, checked 64 years later
                        // on month 8 day 14: 64 - 1 + 0 = 63; a day later the day test passes and
                        // age becomes 64.
                        int age = nowDate.Year - birthDate.Year - 1 + ((nowDate.Month > birthDate.Month || (nowDate.Month == birthDate.Month && nowDate.Day >= birthDate.Day)) ? 1 : 0);
                        //Если возраст подходит под минимальный возраст пенсионера и пол подходит, значит должник является пенсионером
                        if ((debtor.Sex && age >= BoundaryYearForWomen) || (!debtor.Sex && age >= BoundaryYearForMen))
                        {
                            DatabaseHelpers.AddTypedParameter(cmd, "maybe_ispensioner", DbType.Boolean, true);
                            DatabaseHelpers.AddTypedParameter(cmd, "is_pensioner", DbType.Boolean, false);
                        }
                        else
                        {
                            DatabaseHelpers.AddTypedParameter(cmd, "maybe_ispensioner", DbType.Boolean, false);
                            DatabaseHelpers.AddTypedParameter(cmd, "is_pensioner", DbType.Boolean, true);
                        }
                    }
                    else
                    {
                        // Without a birth date, datebirth is a typed NULL; physical debtors get
                        // maybe_ispensioner false and is_pensioner true, legal entities get both
                        // false.
                        if (debtor.IsPhysical)
                        {
                            DatabaseHelpers.AddTypedParameter(cmd, "datebirth", DbType.DateTime, DBNull.Value);
                            DatabaseHelpers.AddTypedParameter(cmd, "maybe_ispensioner", DbType.Boolean, false);
                            DatabaseHelpers.AddTypedParameter(cmd, "is_pensioner", DbType.Boolean, true);
                        }
                        else
                        {
                            DatabaseHelpers.AddTypedParameter(cmd, "datebirth", DbType.DateTime, DBNull.Value);
                            DatabaseHelpers.AddTypedParameter(cmd, "maybe_ispensioner", DbType.Boolean, false);
                            DatabaseHelpers.AddTypedParameter(cmd, "is_pensioner", DbType.Boolean, false);
                        }
                    }

                    DatabaseHelpers.AddTypedParameter(cmd, "placebirth", DbType.String, debtor.PlaceBirth);
                    DatabaseHelpers.AddTypedParameter(cmd, "seria", DbType.String, DatabaseHelpers.ToDbValue(debtor.Passport.Series));
                    DatabaseHelpers.AddTypedParameter(cmd, "passport_id", DbType.String, DatabaseHelpers.ToDbValue(debtor.Passport.Id));
                    DatabaseHelpers.AddTypedParameter(cmd, "issued", DbType.String, DatabaseHelpers.ToDbValue(debtor.Passport.Issued));
                    DatabaseHelpers.AddTypedParameter(cmd, "issued_division_id", DbType.String, DatabaseHelpers.ToDbValue(debtor.Passport.Code));
                    // An empty passport date becomes a typed NULL; otherwise the raw string is
                    // sent untyped, as with datebirth.
                    if(string.IsNullOrEmpty(debtor.Passport.Date))
                        DatabaseHelpers.AddTypedParameter(cmd, "passportdate", DbType.DateTime, DBNull.Value);
                    else
                        DatabaseHelpers.AddParameter(cmd, "passportdate", debtor.Passport.Date);
                    // Both region code columns come from the same RegionCode; int.Parse throws on
                    // null, empty or non-numeric text.
                    DatabaseHelpers.AddTypedParameter(cmd, "region_code", DbType.Int32, int.Parse(debtor.Address.RegionCode));
                    DatabaseHelpers.AddTypedParameter(cmd, "region_fact_code", DbType.Int32, int.Parse(debtor.Address.RegionCode));
                    // The deceased column receives JSON produced from a DebtorPhysicalModel built
                    // around debtor.Deceased, not a bare value.
                    DatabaseHelpers.AddTypedParameter(cmd, "deceased", DbType.String, JsonConvert.SerializeObject(new DebtorPhysicalModel(debtor.Deceased)));
                    DatabaseHelpers.AddTypedParameter(cmd, "shortname", DbType.String, debtor.ShortName);
                    DatabaseHelpers.AddTypedParameter(cmd, "leader_lastname", DbType.String, DatabaseHelpers.ToDbValue(debtor.LeaderLastName));
                    DatabaseHelpers.AddTypedParameter(cmd, "leader_firstname", DbType.String, DatabaseHelpers.ToDbValue(debtor.LeaderFirstName));
                    DatabaseHelpers.AddTypedParameter(cmd, "leader_middlename", DbType.String, DatabaseHelpers.ToDbValue(debtor.LeaderMiddleName));
                    // LeaderType is cast to short to match the Int16 parameter.
                    DatabaseHelpers.AddTypedParameter(cmd, "leader_type", DbType.Int16, (short)debtor.LeaderType);
                    DatabaseHelpers.AddTypedParameter(cmd, "deregistred", DbType.Boolean, debtor.Deregistred);
                    DatabaseHelpers.AddTypedParameter(cmd, "id", DbType.Guid, debtor.Id);
                    // Logged before execution, so the line appears even when the insert is skipped
                    // by the conflict clause or fails.
                    _log.InfoFormat("Создание должника : Name = {0}, INN= {1}, OGRN = {2}, Snils = {3}", debtor.FullName, debtor.Inn, debtor.Ogrn, debtor.Snils);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                // Every exception in the block, including parse errors and connection failures, is
                // replaced by a generic Exception; the cause is only in InnerException.
                throw new Exception(@"Ошибка при добавлении должника", ex);
            }
        }

        /// <summary>
        /// Вывод для совместимости старого модуля работы с должниками
        /// </summary>
        private string AddressToString(Address address)
        {
            // Street comes first, then house, building, housing and office, each non-empty part
            // prefixed with the LocalText487 separator and empty parts dropped; Trim strips only
            // ',' characters at both ends.
            StringBuilder sb = new System.Text.StringBuilder();
            sb.Append((string.IsNullOrEmpty(address.Street)) ? string.Empty : address.Street);
            sb.Append((string.IsNullOrEmpty(address.House)) ? string.Empty : StringTable.LocalText487() + address.House);
            sb.Append((string.IsNullOrEmpty(address.Building)) ? string.Empty : StringTable.LocalText487() + address.Building);
            sb.Append((string.IsNullOrEmpty(address.Housing)) ? string.Empty : StringTable.LocalText487() + address.Housing);
            sb.Append((string.IsNullOrEmpty(address.Office)) ? string.Empty : StringTable.LocalText487() + address.Office);
            return sb.ToString().Trim( new char [] { ','});        
        }

        /// <summary>
        /// Each call attempts a new row in trademanagers.courtconsiderationcontrollist; with no
        /// conflict clause, calling twice for the same procedure tries to insert twice.
        /// procedureInfo.Debtor must be non-null.
        /// </summary>
        public void SaveProcedure(CourtProcedureInfo procedureInfo, IDbTransaction transaction)
        {

            StringBuilder sql = new StringBuilder();
            sql.Append("INSERT INTO trademanagers.courtconsiderationcontrollist(managerid, proceduretypeid, debtorid, procedureinfoid, ");
            sql.Append("procedureperformeddate, procedurefinisheddate, courtid,  registrationdate, casenumber, lawsuitnumber, nameofjudge, ");
            sql.Append("nextsessiondate, nextsessiondatetime, nominaldate, nominaldatetime, cost, finishdate, begin_found_proc_id, judicialact, ");
            sql.Append("is_mother_company, project_group_id,  man_process_id, begin_found_proc_man_id, ");
            sql.Append("begin_found_proc_appeal_id, regulateday, regulatedate, appealcourt, appealcasenumber, inspectioncasenumber) ");
            sql.Append("VALUES (@managerid, @proceduretypeid, @debtorid, @procedureinfoid, @procedureperformeddate, @procedurefinisheddate, ");
            sql.Append("@courtid, @registrationdate, @casenumber, @lawsuitnumber, @nameofjudge, @nextsessiondate, @nextsessiondatetime, ");
            sql.Append("@nominaldate, @nominaldatetime, @cost, @finishdate, @begin_found_proc_id, @judicialact, @is_mother_company, @project_group_id, ");
            sql.Append("@man_process_id, @begin_found_proc_man_id, @begin_found_proc_appeal_id, @regulateday, @regulatedate,  ");
            sql.Append("@appealcourt, @appealcasenumber, @inspectioncasenumber)");
            try
            {
                
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.Transaction = transaction;
                    cmd.CommandText = sql.ToString();
                    DatabaseHelpers.AddTypedParameter(cmd, "managerid", DbType.Guid, procedureInfo.ManagerId);
                    DatabaseHelpers.AddTypedParameter(cmd, "proceduretypeid", DbType.Guid, procedureInfo.ProcedureType);
                    DatabaseHelpers.AddTypedParameter(cmd, "debtorid", DbType.Guid, procedureInfo.Debtor.Id);
                    // procedureinfoid, procedureperformeddate, registrationdate and finishdate
                    // are all taken from OrderDate.
                    DatabaseHelpers.AddParameter(cmd, "procedureinfoid", procedureInfo.OrderDate);
                    DatabaseHelpers.AddParameter(cmd, "procedureperformeddate", procedureInfo.OrderDate);
                    DatabaseHelpers.AddTypedParameter(cmd, "procedurefinisheddate", DbType.DateTime, DatabaseHelpers.ToDbValue(procedureInfo.FinishDate));
                    DatabaseHelpers.AddTypedParameter(cmd, "courtid", DbType.Guid, procedureInfo.CourtID);
                    DatabaseHelpers.AddParameter(cmd, "registrationdate", procedureInfo.OrderDate);
                    // Both casenumber and lawsuitnumber receive OrderNumber.
                    DatabaseHelpers.AddTypedParameter(cmd, "casenumber", DbType.String, procedureInfo.OrderNumber);
                    DatabaseHelpers.AddTypedParameter(cmd, "lawsuitnumber", DbType.String, procedureInfo.OrderNumber);
                    DatabaseHelpers.AddTypedParameter(cmd, "nameofjudge", DbType.String, DatabaseHelpers.ToDbValue(procedureInfo.JudgeName));

                    // Only the NextSessionDate string is tested, but when it is set both columns
                    // take the NextSessionDateTime property, so the two members must describe the
                    // same moment.
                    if (!string.IsNullOrEmpty(procedureInfo.NextSessionDate))
                    {
                        DatabaseHelpers.AddTypedParameter(cmd, "nextsessiondate", DbType.DateTime, procedureInfo.NextSessionDateTime);
                        DatabaseHelpers.AddTypedParameter(cmd, "nextsessiondatetime", DbType.DateTime, procedureInfo.NextSessionDateTime);
                    }
                    else
                    {
                        DatabaseHelpers.AddTypedParameter(cmd, "nextsessiondate", DbType.DateTime, DBNull.Value);
                        DatabaseHelpers.AddTypedParameter(cmd, "nextsessiondatetime", DbType.DateTime, DBNull.Value);
                    }
                    // DateResolution goes untyped as a raw string into both nominal columns,
                    // leaving conversion to the provider and the database.
                    if (!string.IsNullOrEmpty(procedureInfo.DateResolution))
                    {
                        DatabaseHelpers.AddParameter(cmd, "nominaldate", procedureInfo.DateResolution);
                        DatabaseHelpers.AddParameter(cmd, "nominaldatetime", procedureInfo.DateResolution);
                    }
                    else
                    {
                        DatabaseHelpers.AddParameter(cmd, "nominaldate", DBNull.Value);
                        DatabaseHelpers.AddParameter(cmd, "nominaldatetime", DBNull.Value);
                    }
                    DatabaseHelpers.AddParameter(cmd, "cost", procedureInfo.Cost);
                    DatabaseHelpers.AddParameter(cmd, "finishdate", procedureInfo.OrderDate);
                    // BeginFoundationType is cast to short; for the ResolutionCourt procedure type
                    // the same value is also written to judicialact and begin_found_proc_man_id,
                    // otherwise those two receive -1.
                    DatabaseHelpers.AddTypedParameter(cmd, "begin_found_proc_id", DbType.Int16, (short)procedureInfo.BeginFoundationType);
                    // ProcedureType is a Guid compared with the Guid mapped from the
                    // ResolutionCourt enum member; the same test repeats further down.
                    if (procedureInfo.ProcedureType == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.ResolutionCourt))
                    {
                        DatabaseHelpers.AddTypedParameter(cmd, "judicialact", DbType.Int16, (short)procedureInfo.BeginFoundationType);
                    }
                    else
                    {
                        DatabaseHelpers.AddTypedParameter(cmd, "judicialact", DbType.Int16, (short)-1);
                    }
                    // Every row inserted here gets is_mother_company false.
                    DatabaseHelpers.AddTypedParameter(cmd, "is_mother_company", DbType.Boolean, false);
                    DatabaseHelpers.AddTypedParameter(cmd, "project_group_id", DbType.Int32, procedureInfo.ProjectGroupId);
                    DatabaseHelpers.AddTypedParameter(cmd, "man_process_id", DbType.Guid, procedureInfo.ManProcId);
                    // For ResolutionCourt, regulateday comes from DateResolution or NULL and
                    // regulatedate from OrderDate; when the foundation is Resolution all three
                    // appeal columns get AppealCourt or an empty string, otherwise all three are
                    // empty.
                    if (procedureInfo.ProcedureType == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.ResolutionCourt))
                    {
                        DatabaseHelpers.AddTypedParameter(cmd, "begin_found_proc_man_id", DbType.Int16, (short)procedureInfo.BeginFoundationType);
                        if (string.IsNullOrEmpty(procedureInfo.DateResolution))
                        {
                            DatabaseHelpers.AddParameter(cmd, "regulateday", DBNull.Value);
                        }
                        else
                        {
                            DatabaseHelpers.AddParameter(cmd, "regulateday", procedureInfo.DateResolution);
                        }
                        DatabaseHelpers.AddParameter(cmd, "regulatedate", procedureInfo.OrderDate);
                        if (procedureInfo.BeginFoundationType == DocumentOnInproductionProcedure.Resolution)
                        {
                            DatabaseHelpers.AddTypedParameter(cmd, "appealcourt", DbType.String, string.IsNullOrEmpty(procedureInfo.AppealCourt) ? string.Empty : procedureInfo.AppealCourt);
                            DatabaseHelpers.AddTypedParameter(cmd, "appealcasenumber", DbType.String, string.IsNullOrEmpty(procedureInfo.AppealCourt) ? string.Empty : procedureInfo.AppealCourt);
                            DatabaseHelpers.AddTypedParameter(cmd, "inspectioncasenumber", DbType.String, string.IsNullOrEmpty(procedureInfo.AppealCourt) ? string.Empty : procedureInfo.AppealCourt);
                        }
                        else
                        {
                            DatabaseHelpers.AddTypedParameter(cmd, "appealcourt", DbType.String, string.Empty);
                            DatabaseHelpers.AddTypedParameter(cmd, "appealcasenumber", DbType.String, string.Empty);
                            DatabaseHelpers.AddTypedParameter(cmd, "inspectioncasenumber", DbType.String, string.Empty);
                        }
                    }
                    else
                    {
                        // For other procedure types both regulate columns are NULL and only
                        // appealcourt can carry AppealCourt, and only when the foundation is
                        // Resolution; both case number columns are empty.
                        DatabaseHelpers.AddTypedParameter(cmd, "begin_found_proc_man_id", DbType.Int16, (short)-1);
                        DatabaseHelpers.AddParameter(cmd, "regulateday", DBNull.Value);
                        DatabaseHelpers.AddParameter(cmd, "regulatedate", DBNull.Value);
                        if (procedureInfo.BeginFoundationType == DocumentOnInproductionProcedure.Resolution)
                        {
                            DatabaseHelpers.AddTypedParameter(cmd, "appealcourt", DbType.String, string.IsNullOrEmpty(procedureInfo.AppealCourt) ? string.Empty : procedureInfo.AppealCourt);
                        }
                        else
                        {
                            DatabaseHelpers.AddTypedParameter(cmd, "appealcourt", DbType.String, string.Empty);
                        }
                        DatabaseHelpers.AddTypedParameter(cmd, "appealcasenumber", DbType.String, string.Empty);
                        DatabaseHelpers.AddTypedParameter(cmd, "inspectioncasenumber", DbType.String, string.Empty);
                    }
                    // begin_found_proc_appeal_id is always an empty string, bound as String.
                    DatabaseHelpers.AddTypedParameter(cmd, "begin_found_proc_appeal_id", DbType.String, string.Empty);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                // Any failure while building or executing the insert surfaces as this generic
                // Exception with the cause in InnerException.
                throw (new Exception(@"Ошибка при добавлении НОВОЙ записи о Судебном производстве", ex));
            }
        }

        /// <summary>
        /// Метод добавления связи управляющего с должником/контрагентом
        /// </summary>
        /// <param name="manager_id">UILD Арбитражного управляющего</param>
        /// <param name="debtor_id">UILD Должника / Контрагента</param>
        public void SaveProcedureLink(Guid manager_id, Guid debtor_id, IDbTransaction transaction)
        {
            StringBuilder _sql = new StringBuilder();
            _sql.Append("INSERT INTO managers_debtors_efrsb_rel (manager_id, debtor_id) ");
            _sql.Append("VALUES (@manager_id, @debtor_id) ");
            _sql.Append("ON CONFLICT ON CONSTRAINT managers_debtors_efrsb_rel_pkey DO NOTHING");

            try
            {
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.Transaction = transaction;
                    cmd.CommandText = _sql.ToString();

                    DatabaseHelpers.AddTypedParameter(cmd, "manager_id", DbType.Guid, manager_id);
                    DatabaseHelpers.AddTypedParameter(cmd, "debtor_id", DbType.Guid, debtor_id);
                    
                    // The conflict clause makes a duplicate pair affect zero rows rather than
                    // raise an error.
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                // Errors are rethrown wrapped, with the original exception kept as InnerException.
                throw new Exception(@"Ошибка при добавлении c?в?зи должника с управляющим", ex);
            }
        }

  }
}
