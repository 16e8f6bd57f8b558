/*
 * Reads and writes registration records and their publication details through DAO commands on the
 * shared DB.g_Connection. Read methods run a command, map each row by column name into a model,
 * and return the model or list. Rows whose procedure code is РИ, РД or УД have their person name
 * passed through CovertNameToShortName. The Kommersant and paging methods append WHERE, ORDER BY
 * and LIMIT text to a base query. Add, update and delete run in a caller's transaction, or in
 * their own ReadCommitted transaction when none is given.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using GARTARO.Data.CS.RegisterInfo.DAO;
using GARTARO.Data.CS.RegisterInfo.Models;
using GARTARO.Data.CS.RegisterInfo.Models.kommersant;
using log4net;
using OBVEVO.Common;
using OBVEVO.Data;

namespace GARTARO.Data.CS.RegisterInfo.BO
{
    /// <summary>
    /// Has no instance state. Each method builds a new DAO on DB.g_Connection, so calls need no
    /// particular order and share only that connection and the logger.
    /// </summary>
    public class MassiveRegisterBO
    {
        /// <summary>
        /// Shared by every catch block in the class. The error is logged here with the original
        /// exception and then rethrown as BOException, so callers always get BOException while the
        /// log keeps the original cause.
        /// </summary>
        private static readonly ILog logger = LogManager.GetLogger(typeof(MassiveRegisterBO));

        /// <summary>
        /// Получение информации о публикации по Id Процедуры
        /// </summary>
        /// <param name="manProcId">Id Процедуры</param>
        /// <returns></returns>
        public static MassMediaPublicationModel GetPublicationByManProc(Guid manProcId)
        {
            try
            {
                // Starts as an empty model, so a procedure with no matching row returns an object
                // with default fields rather than null.
                MassMediaPublicationModel mmPubModel = new MassMediaPublicationModel();

                MassiveRegisterDAO massiveRegisterDAO = new MassiveRegisterDAO(DB.g_Connection);
                using (IDbCommand command = massiveRegisterDAO.GetMassMediaInfoByManProcId)
                {
                    // The parameter name must match the placeholder in the DAO's command text.
                    command.AddParameterWithValue("@manproc_id", manProcId, DbType.Guid);
                    using (IDataReader dataReader = command.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            // Each row overwrites the previous one, so if the command returns
                            // several rows, the last one read is returned.
                            mmPubModel = MapMassMediaPublicationModel(dataReader);
                        }
                    }

                    return mmPubModel;
                }
            }
            catch (Exception ex)
            {
                logger.Error($"Произошла ошибка при получении процедуры по {manProcId}", ex);
                throw new BOException($"Произошла ошибка при получении процедуры по {manProcId}", ex);
            }
        }

        /// <summary>
        /// Получение всех Процедур для привязки
        /// </summary>
        /// <returns></returns>
        public static List<ProcedureModel> GetAllProcedures()
        {
            try
            {
                // Every mapped row is kept; the procedure code only decides whether the debtor
                // name is shortened first.
                List<ProcedureModel> ProceduresModels = new List<ProcedureModel>();

                MassiveRegisterDAO ProceduresDAO = new MassiveRegisterDAO(DB.g_Connection);
                using (IDbCommand command = ProceduresDAO.GetAllManagerProceduresCommand)
                {
                    using (IDataReader dataReader = command.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            ProcedureModel model = MapProcedureModel(dataReader);
                            // ShortName is filled from the procedure_name column by
                            // MapProcedureModel. If that column was NULL, ShortName keeps the
                            // model's initial value, and Equals is called on that value.
                            if (model.ShortName.Equals("РИ") || model.ShortName.Equals("РД") || model.ShortName.Equals("УД"))
                            {
                                // CovertNameToShortName reads the second word, so a one-word
                                // debtor name throws IndexOutOfRangeException. The catch below
                                // turns that into BOException and no list is returned.
                                model.DebtorName = CovertNameToShortName(model.DebtorName);
                            }

                            ProceduresModels.Add(model);
                        }
                    }

                    return ProceduresModels;
                }
            }
            catch (Exception ex)
            {
                logger.Error("Произошла ошибка при получении всех процедур", ex);
                throw new BOException("Произошла ошибка при получении всех процедур", ex);
            }
        }

        /// <summary>
        /// Информация о процедуре по идентификатору
        /// </summary>
        /// <returns></returns>
        public static ProcedureModel GetProcedureById(Guid procId)
        {
            try
            {
                // As in GetPublicationByManProc, an unknown id yields an empty model rather than
                // null.
                ProcedureModel model = new ProcedureModel();

                MassiveRegisterDAO ProceduresDAO = new MassiveRegisterDAO(DB.g_Connection);
                using (IDbCommand command = ProceduresDAO.GetManagerProcedureByIdCommand)
                {
                    command.AddParameterWithValue("@proc_id", procId, DbType.Guid);
                    using (IDataReader dataReader = command.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            // The last row read wins if the id matches more than one row.
                            model = MapProcedureModel(dataReader);
                        }
                    }

                    return model;
                }
            }
            catch (Exception ex)
            {
                logger.Error($"Произошла ошибка при получении процедуры по {procId}", ex);
                throw new BOException($"Произошла ошибка при получении процедуры по {procId}", ex);
            }
        }

        /// <summary>
        /// Получения регистраций из кошрсанта с фильтрами по умолчанию
        /// </summary>
        /// <returns></returns>
        public static List<RegisterKommersantModel> GetKommersantRegistersDefault()
        {
            try
            {
                List<RegisterKommersantModel> model = new List<RegisterKommersantModel>();

                RegisterKommersantDAO registerKommersantDAO = new RegisterKommersantDAO(DB.g_Connection);

                using (IDbCommand command = registerKommersantDAO.SelectDefault)
                {
                    using (IDataReader dataReader = command.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            // The shortname column decides whether the name column
                            // (ProcedureFullname) is shortened; rows with other codes keep the
                            // stored text.
                            var mapModel = MapRegisterKommersantModel(dataReader);
                            if (mapModel.ProcedureShortname.Equals("РИ") || mapModel.ProcedureShortname.Equals("РД") || mapModel.ProcedureShortname.Equals("УД"))
                            {
                                mapModel.ProcedureFullname = CovertNameToShortName(mapModel.ProcedureFullname);
                            }
                            // Shortened for every row regardless of code, because
                            // MapRegisterKommersantModel always builds it as "last first middle".
                            mapModel.ManagerFullname = CovertNameToShortName(mapModel.ManagerFullname);

                            // ProcedureFinish is the continuation date when one is present,
                            // otherwise the finish date. A row with neither keeps
                            // default(DateTime), fails this test and is dropped. This filtering
                            // happens in memory after the query.
                            if (mapModel.ProcedureFinish > DateTime.Now)
                            {
                                model.Add(mapModel);
                            }
                        }
                    }
                }

                return model;
            }
            catch (Exception ex)
            {
                logger.Error("Произошла ошибка при получении всех регистраций в коммерсанте", ex);
                throw new BOException("Произошла ошибка при получении всех регистраций в коммерсанте", ex);
            }
        }

        /// <summary>
        /// Получения регистраций из кошрсанта с примененными фильтрами
        /// </summary>
        /// <returns></returns>
        public static List<RegisterKommersantModel> GetKommersantRegistersByFilters(FilterParamsModel filterProps)
        {
            // These three dialect pieces are chosen by connection type. An Npgsql connection gets
            // case-insensitive ilike, single-quoted date literals and '.' separators. Any other
            // connection gets like, '#'-delimited literals and '/' separators, which FormatDate
            // pairs with month-first order. The checks sit before the try, so an exception here is
            // not wrapped in BOException.
            var oleLike = Common.IsNpgsqlConnection(DB.g_Connection) ? "ilike" : "like";
            var oleStrMark = Common.IsNpgsqlConnection(DB.g_Connection) ? '\'' : '#';
            var ListSeparateChar = Common.IsNpgsqlConnection(DB.g_Connection) ? '.' : '/';

            try
            {
                List<RegisterKommersantModel> model = new List<RegisterKommersantModel>();

                RegisterKommersantDAO registerKommersantDAO = new RegisterKommersantDAO(DB.g_Connection);
                StringBuilder searchBuilder = new StringBuilder();

                // Without IsShowSpecified, the filter targets procedures with an incomplete
                // publication: no publication date, or an empty poster number or newspaper number.
                if (!filterProps.IsShowSpecified)
                {
                    // A procedure passes the date test if its effective start is on or before the
                    // chosen date. The effective start is proc_start_resolute when set, otherwise
                    // procedure_start.
                    if (filterProps.ProcedureDate != default)
                    {
                        string procedureDate = FormatDate(filterProps.ProcedureDate, ListSeparateChar);

                        searchBuilder.AppendLine($" WHERE ((MP.proc_start_resolute IS NOT NULL AND MP.proc_start_resolute <= {oleStrMark}{procedureDate}{oleStrMark}) OR " +
                                                $"(MP.proc_start_resolute IS NULL AND MP.procedure_start <= {oleStrMark}{procedureDate}{oleStrMark}) ) and " +
                                                $"(MP.publication_date is null or (MP.poster_no is null or MP.poster_no = '') or (MP.newspaper_no is null or MP.newspaper_no = ''))");
                    }
                    else
                    {
                        // With no procedure date, only the incomplete-publication condition and
                        // the open flag are applied.
                        searchBuilder.AppendLine(" WHERE (MP.publication_date is null or (MP.poster_no is null or MP.poster_no = '') or (MP.newspaper_no is null or MP.newspaper_no = '')) AND Not MP.closed ");
                    }
                }
                else
                {
                    // With IsShowSpecified, the first branch whose inputs are all set wins. The
                    // order runs from all three filters, through the pairs, down to each filter
                    // alone. Publication date must match exactly, while procedure date is only an
                    // upper bound on the effective start.
                    if (!string.IsNullOrEmpty(filterProps.Gazete) && filterProps.PublicationDate != default && filterProps.ProcedureDate != default)
                    {
                        string procedureDate = FormatDate(filterProps.ProcedureDate, ListSeparateChar);
                        string publicationDate = FormatDate(filterProps.PublicationDate, ListSeparateChar);
                        searchBuilder.AppendLine($" WHERE ((MP.proc_start_resolute IS NOT NULL AND MP.proc_start_resolute <= {oleStrMark}{procedureDate}{oleStrMark}) OR " +
                                                $"(MP.proc_start_resolute IS NULL AND MP.procedure_start <= {oleStrMark}{procedureDate}{oleStrMark}) ) and " +
                                                $"MP.publication_date = {oleStrMark}{publicationDate}{oleStrMark} and MP.newspaper_no {oleLike} @gazete");
                    }
                    else if (!string.IsNullOrEmpty(filterProps.Gazete) && filterProps.PublicationDate != default)
                    {
                        string publicationDate = FormatDate(filterProps.PublicationDate, ListSeparateChar);
                        searchBuilder.AppendLine($" WHERE MP.publication_date = {oleStrMark}{publicationDate}{oleStrMark} and MP.newspaper_no {oleLike} @gazete");
                    }
                    else if (!string.IsNullOrEmpty(filterProps.Gazete) && filterProps.ProcedureDate != default)
                    {
                        string procedureDate = FormatDate(filterProps.ProcedureDate, ListSeparateChar);
                        searchBuilder.AppendLine($" WHERE ((MP.proc_start_resolute IS NOT NULL AND MP.proc_start_resolute <= {oleStrMark}{procedureDate}{oleStrMark}) OR (MP.proc_start_resolute IS NULL AND MP.procedure_start <= {oleStrMark}{procedureDate}{oleStrMark})) " +
                                                "and MP.newspaper_no " + oleLike + " @gazete");
                    }
                    else if (filterProps.ProcedureDate != default && filterProps.PublicationDate != default)
                    {
                        string procedureDate = FormatDate(filterProps.ProcedureDate, ListSeparateChar);
                        string publicationDate = FormatDate(filterProps.PublicationDate, ListSeparateChar);
                        searchBuilder.AppendLine($" WHERE ((MP.proc_start_resolute IS NOT NULL AND MP.proc_start_resolute <= {oleStrMark}{procedureDate}{oleStrMark}) OR " +
                                                $"(MP.proc_start_resolute IS NULL AND MP.procedure_start <= {oleStrMark}{procedureDate}{oleStrMark})) and " +
                                                $"MP.publication_date = {oleStrMark}{publicationDate}{oleStrMark} ");
                    }
                    else if (filterProps.ProcedureDate != default)
                    {
                        string procedureDate = FormatDate(filterProps.ProcedureDate, ListSeparateChar);
                        searchBuilder.AppendLine($" WHERE ((MP.proc_start_resolute IS NOT NULL AND MP.proc_start_resolute <= {oleStrMark}{procedureDate}{oleStrMark}) OR (MP.proc_start_resolute IS NULL AND MP.procedure_start <= {oleStrMark}{procedureDate}{oleStrMark}))");
                    }
                    else if (filterProps.PublicationDate != default)
                    {
                        string publicationDate = FormatDate(filterProps.PublicationDate, ListSeparateChar);
                        searchBuilder.AppendLine($" WHERE MP.publication_date = {oleStrMark}{publicationDate}{oleStrMark} ");
                    }
                    else if (!string.IsNullOrWhiteSpace(filterProps.Gazete))
                    {
                        searchBuilder.AppendLine(" WHERE MP.newspaper_no " + oleLike + " @gazete ");
                    }
                }
                // Every path ends up excluding closed procedures: existing WHERE text is extended
                // with AND, and an empty builder starts a new WHERE.
                if (searchBuilder.Length > 0)
                {
                    searchBuilder.Append(" AND Not MP.closed ");
                }
                else
                {
                    searchBuilder.Append(" WHERE Not MP.closed ");
                }


                using (IDbCommand command = registerKommersantDAO.SelectAllCommand)
                {
                    // The appended text begins with WHERE, so this relies on the base
                    // SelectAllCommand text ending before any WHERE clause of its own.
                    command.CommandText += searchBuilder.ToString();

                    // MapSortParams returns an empty string when both sort modes are Default, and
                    // then no ORDER BY is added.
                    command.CommandText += MapSortParams(filterProps.PublicationDateSortition, filterProps.ProcedureDateSortition);

                    // @gazete is bound only when a chosen branch put it into the text. The value
                    // is wrapped in %, so it matches anywhere in newspaper_no; for example "12"
                    // matches "A-123".
                    if (searchBuilder.ToString().Contains("@gazete"))
                    {
                        command.AddParameterWithValue("@gazete", $"%{filterProps.Gazete}%", DbType.String);
                    }

                    using (IDataReader dataReader = command.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            // Mapping, name shortening and the finish-date filter below repeat
                            // GetKommersantRegistersDefault, so both methods return rows in the
                            // same shape.
                            var mapModel = MapRegisterKommersantModel(dataReader);
                            if (mapModel.ProcedureShortname.Equals("РИ") || mapModel.ProcedureShortname.Equals("РД") || mapModel.ProcedureShortname.Equals("УД"))
                            {
                                mapModel.ProcedureFullname = CovertNameToShortName(mapModel.ProcedureFullname);
                            }
                            mapModel.ManagerFullname = CovertNameToShortName(mapModel.ManagerFullname);

                            if (mapModel.ProcedureFinish > DateTime.Now)
                            {
                                model.Add(mapModel);
                            }
                        }
                    }
                    return model;
                }
            }
            catch (Exception ex)
            {
                logger.Error("Произошла ошибка при получении отфильтрованных регистраций в коммерсанте", ex);
                throw new BOException("Произошла ошибка при получении отфильтрованных регистраций в коммерсанте", ex);
            }
        }

        /// <summary>
        /// Every mapper in the class loops over the columns by name, skips NULL columns and ignores
        /// unknown names. Column order and extra columns therefore do not matter, and a NULL column
        /// leaves the model's default in place. The typed getters require each column's database
        /// type to match, or they throw.
        /// </summary>
        private static MassMediaPublicationModel MapMassMediaPublicationModel(IDataReader dataReader)
        {
            MassMediaPublicationModel model = new MassMediaPublicationModel();

            for (int i = 0; i < dataReader.FieldCount; i++)
            {
                if (dataReader.IsDBNull(i)) continue;

                switch (dataReader.GetName(i))
                {
                    case "manproc_id": model.ManProcId = dataReader.GetGuid(i); break;
                    case "publication_date": model.PublicationDate = dataReader.GetDateTime(i); break;
                    // The newspaper column feeds NewspaperNumber and poster feeds
                    // PublicationNumber.
                    case "newspaper": model.NewspaperNumber = dataReader.GetString(i); break;
                    case "poster": model.PublicationNumber = dataReader.GetString(i); break;
                    case "debtor_name": model.DebtorName = dataReader.GetString(i); break;
                    case "procedure_name": model.ProcedureName = dataReader.GetString(i); break;
                    case "short_name": model.ShortName = dataReader.GetString(i); break;
                    case "procedure_start": model.DocDate = dataReader.GetDateTime(i); break;
                    case "resolute_start": model.ResoluteDate = dataReader.GetDateTime(i); break;
                    case "newspaper_id": model.NewspaperId = dataReader.GetGuid(i); break;
                    case "newspaper_title": model.NewspaperTitle = dataReader.GetString(i); break;
                    case "inn": model.Inn = dataReader.GetString(i); break;
                    case "sex": model.Sex = dataReader.GetBoolean(i); break;
                }
            }

            return model;
        }

        /// <summary>
        /// Used by every MassiveRegisterModel read. Its ProcedureName holds the procedure code that
        /// the callers compare with РИ, РД and УД.
        /// </summary>
        private static MassiveRegisterModel MapMassiveRegisterModel(IDataReader dataReader)
        {
            MassiveRegisterModel model = new MassiveRegisterModel();

            for (int i = 0; i < dataReader.FieldCount; i++)
            {
                if (dataReader.IsDBNull(i)) continue;

                switch (dataReader.GetName(i))
                {
                    case "id": model.Id = dataReader.GetGuid(i); break;
                    case "date": model.Date = dataReader.GetDateTime(i); break;
                    case "manproc_id": model.ManProcID = dataReader.GetGuid(i); break;
                    case "appointment": model.Appointment = dataReader.GetString(i); break;
                    case "item_id": model.ItemId = dataReader.GetGuid(i); break;
                    case "debtor_name": model.DebtorName = dataReader.GetString(i); break;
                    case "procedure_name": model.ProcedureName = dataReader.GetString(i); break;
                }
            }

            return model;
        }

        /// <summary>
        /// Reads only three columns, and procedure_name is stored in ShortName, the property
        /// GetAllProcedures tests for the shortening codes.
        /// </summary>
        private static ProcedureModel MapProcedureModel(IDataReader dataReader)
        {
            ProcedureModel model = new ProcedureModel();

            for (int i = 0; i < dataReader.FieldCount; i++)
            {
                if (dataReader.IsDBNull(i)) continue;

                switch (dataReader.GetName(i))
                {
                    case "manproc_id": model.ProcedureId = dataReader.GetGuid(i); break;
                    case "debtor_name": model.DebtorName = dataReader.GetString(i); break;
                    case "procedure_name": model.ShortName = dataReader.GetString(i); break;
                }
            }

            return model;
        }

        /// <summary>
        /// The name parts and the two finish dates are first collected in locals, so the model's
        /// combined values can be built from them.
        /// </summary>
        private static RegisterKommersantModel MapRegisterKommersantModel(IDataReader dataReader)
        {
            RegisterKommersantModel model = new RegisterKommersantModel();

            string firstName = string.Empty;
            string lastName = string.Empty;
            string middleName = string.Empty;

            // default(DateTime) serves as the "no value" marker that the ProcedureFinish choice
            // below tests against.
            DateTime procedureFinish = default(DateTime);
            DateTime procedureContinue = default(DateTime);
            for (int i = 0; i < dataReader.FieldCount; i++)
            {
                if (dataReader.IsDBNull(i)) continue;

                switch (dataReader.GetName(i))
                {
                    case "manproc_id": model.Id = dataReader.GetGuid(i); break;
                    case "manager_id": model.ManagerId = dataReader.GetGuid(i); break;
                    case "firstname": firstName = dataReader.GetString(i); break;
                    case "lastname": lastName = dataReader.GetString(i); break;
                    case "middlename": middleName = dataReader.GetString(i); break;
                    case "inn": model.INN = dataReader.GetString(i); break;
                    case "name": model.ProcedureFullname = dataReader.GetString(i); break;
                    case "shortname": model.ProcedureShortname = dataReader.GetString(i); break;
                    case "newspaper_no": model.PublicationNewspaper = dataReader.GetString(i); break;
                    case "poster_no": model.PublicationNumber = dataReader.GetString(i); break;
                    case "publication_date": model.PublicationDate = dataReader.GetDateTime(i); break;
                    case "procedure_start": model.ProcedureStart = dataReader.GetDateTime(i); break;
                    case "procedure_finish": procedureFinish = dataReader.GetDateTime(i); break;
                    case "procedure_continue": procedureContinue = dataReader.GetDateTime(i); break;
                }

                // Recomputed after each column, so after the loop it reflects every column read;
                // with FieldCount zero it is never set. Example: lastname "Last", firstname
                // "First", middlename NULL gives "Last First " with a trailing space. Split then
                // yields an empty third word.
                model.ManagerFullname = lastName + " " + firstName + " " + middleName;
                // Example: finish date set and continuation NULL gives the finish date; with both
                // set, the continuation date wins.
                model.ProcedureFinish = (procedureContinue != default(DateTime)) ? procedureContinue : procedureFinish;
            }

            return model;
        }

        /// <summary>
        /// Returns every registration from the base query, unfiltered and in the order the database
        /// returns them.
        /// </summary>
        public static List<MassiveRegisterModel> GetAllRegistrations()
        {
            try
            {
                List<MassiveRegisterModel> model = new List<MassiveRegisterModel>();

                MassiveRegisterDAO massiveRegisterDAO = new MassiveRegisterDAO(DB.g_Connection);
                using (IDbCommand command = massiveRegisterDAO.GetAllRegisteres)
                {
                    using (IDataReader dataReader = command.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            var mapModel = MapMassiveRegisterModel(dataReader);
                            // ProcedureName carries the procedure code here. If it was NULL in the
                            // row, it keeps the model's initial value.
                            if (mapModel.ProcedureName.Equals("РИ") || mapModel.ProcedureName.Equals("РД") || mapModel.ProcedureName.Equals("УД"))
                            {
                                mapModel.DebtorName = CovertNameToShortName(mapModel.DebtorName);
                            }

                            model.Add(mapModel);
                        }
                    }

                    return model;
                }
            }
            catch (Exception ex)
            {
                logger.Error("Произошла ошибка при получении всех объектов", ex);
                throw new BOException("Произошла ошибка при получении всех объектов", ex);
            }
        }

        /// <summary>
        /// Empty or null filters are left out; with both left out, this returns the same rows as
        /// GetAllRegistrations.
        /// </summary>
        public static List<MassiveRegisterModel> GetAllRegistrationsByFilter(string procFilter, string appointmentFilter)
        {
            try
            {
                List<MassiveRegisterModel> model = new List<MassiveRegisterModel>();

                MassiveRegisterDAO massiveRegisterDAO = new MassiveRegisterDAO(DB.g_Connection);
                using (IDbCommand command = massiveRegisterDAO.GetAllRegisteres)
                {
                    StringBuilder searchBuilder = new StringBuilder();
                    if (!string.IsNullOrEmpty(procFilter) && !string.IsNullOrEmpty(appointmentFilter))
                    {
                        // The parentheses group the two procedure alternatives, so the appointment
                        // condition applies to both. ilike is used here whatever the connection
                        // type, unlike the Kommersant filter.
                        searchBuilder.Append("where (D.name ilike @proc_filter or PL.shortname ilike @proc_filter) and mr.appointment ilike @appointment_filter ");
                    }
                    else if (!string.IsNullOrEmpty(procFilter))
                    {
                        searchBuilder.Append("where D.name ilike @proc_filter or PL.shortname ilike @proc_filter ");
                    }
                    else if (!string.IsNullOrEmpty(appointmentFilter))
                    {
                        searchBuilder.Append("where mr.appointment ilike @appointment_filter ");
                    }

                    // The clause is appended with no leading space, so this relies on the base
                    // GetAllRegisteres text ending in whitespace.
                    command.CommandText += searchBuilder.ToString();

                    // These checks mirror the ones that built the text, so each placeholder gets a
                    // value. @proc_filter appears twice in the text but is bound once.
                    if (!string.IsNullOrEmpty(procFilter))
                    {
                        command.AddParameterWithValue("@proc_filter", $"%{procFilter}%", DbType.String);
                    }
                    if (!string.IsNullOrEmpty(appointmentFilter))
                    {
                        command.AddParameterWithValue("@appointment_filter", $"%{appointmentFilter}%", DbType.String);
                    }

                    using (IDataReader dataReader = command.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            var mapModel = MapMassiveRegisterModel(dataReader);
                            if (mapModel.ProcedureName.Equals("РИ") || mapModel.ProcedureName.Equals("РД") || mapModel.ProcedureName.Equals("УД"))
                            {
                                mapModel.DebtorName = CovertNameToShortName(mapModel.DebtorName);
                            }

                            model.Add(mapModel);
                        }
                    }

                    return model;
                }
            }
            catch (Exception ex)
            {
                logger.Error("Произошла ошибка при получении объектов по id", ex);
                throw new BOException("Произошла ошибка при получении объектов по id", ex);
            }
        }

        /// <summary>
        /// pageIndex is zero-based. Example: pageIndex 2 with rowLimit 10 gives offset 20, which
        /// returns rows 21 to 30 in descending date order.
        /// </summary>
        public static List<MassiveRegisterModel> GetRegistrationsByPagePG(int pageIndex, int rowLimit = 10)
        {
            try
            {
                List<MassiveRegisterModel> model = new List<MassiveRegisterModel>();

                MassiveRegisterDAO massiveRegisterDAO = new MassiveRegisterDAO(DB.g_Connection);
                int offset = pageIndex * rowLimit;
                using (IDbCommand command = massiveRegisterDAO.GetAllRegisteres)
                {
                    StringBuilder searchBuilder = new StringBuilder();

                    // Ordering comes before limit and offset, so pages are cut from the
                    // date-sorted result.
                    searchBuilder.Append("Order by mr.date DESC ");
                    // Both values are ints written straight into the SQL text.
                    searchBuilder.Append($"limit {rowLimit} offset {offset}");

                    command.CommandText += searchBuilder.ToString();

                    using (IDataReader dataReader = command.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            var mapModel = MapMassiveRegisterModel(dataReader);
                            if (mapModel.ProcedureName.Equals("РИ") || mapModel.ProcedureName.Equals("РД") || mapModel.ProcedureName.Equals("УД"))
                            {
                                mapModel.DebtorName = CovertNameToShortName(mapModel.DebtorName);
                            }

                            model.Add(mapModel);
                        }
                    }

                    return model;
                }
            }
            catch (Exception ex)
            {
                logger.Error("Произошла ошибка при получении объектов по id", ex);
                throw new BOException("Произошла ошибка при получении объектов по id", ex);
            }
        }

        /// <summary>
        /// Returns an empty model when no row matches itemId, and the last row when several do.
        /// </summary>
        public static MassiveRegisterModel GetRegisterByItemId(Guid itemId)
        {
            try
            {
                MassiveRegisterModel register = new MassiveRegisterModel();

                MassiveRegisterDAO massiveRegisterDAO = new MassiveRegisterDAO(DB.g_Connection);
                using (IDbCommand command = massiveRegisterDAO.GetRegisterById)
                {
                    command.AddParameterWithValue("@item_id", itemId, DbType.Guid);
                    using (IDataReader dataReader = command.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            register = MapMassiveRegisterModel(dataReader);
                        }
                    }

                    return register;
                }

            }
            catch (Exception ex)
            {
                logger.Error($"Произошла ошибка при получении регистрации по {itemId}", ex);
                throw new BOException($"Произошла ошибка при получении регистрации по {itemId}", ex);
            }
        }

        /// <summary>
        /// The caller may pass a transaction so that this insert commits or rolls back together
        /// with its other work.
        /// </summary>
        public static void AddRegistration(MassiveRegisterModel model, IDbTransaction transaction = null)
        {
            MassiveRegisterDAO dataAccess = new MassiveRegisterDAO(DB.g_Connection);
            try
            {
                // With no caller transaction, it opens its own ReadCommitted transaction on the
                // DAO's connection and is responsible for finishing it.
                if (transaction == null)
                {
                    dataAccess.trans = dataAccess.conn.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    dataAccess.trans = transaction;
                }

                // Attaches the insert command to trans, so the insert runs inside that
                // transaction.
                dataAccess.oleDBDA.InsertCommand.Transaction = dataAccess.trans;

                dataAccess.oleDBDA.InsertCommand.AddParameterWithValue("@register_id", model.Id, DbType.Guid);
                dataAccess.oleDBDA.InsertCommand.AddParameterWithValue("@date", model.Date, DbType.DateTime);
                // The type column is always written as an empty string; the model has no value for
                // it.
                dataAccess.oleDBDA.InsertCommand.AddParameterWithValue("@type", string.Empty, DbType.String);
                dataAccess.oleDBDA.InsertCommand.AddParameterWithValue("@manproc_id", model.ManProcID, DbType.Guid);
                dataAccess.oleDBDA.InsertCommand.AddParameterWithValue("@appointment", model.Appointment, DbType.String);
                dataAccess.oleDBDA.InsertCommand.AddParameterWithValue("@item_id", model.ItemId, DbType.Guid);

                dataAccess.oleDBDA.InsertCommand.ExecuteNonQuery();

                // Only a transaction opened here is committed; a caller's transaction is left open
                // for the caller.
                if (transaction == null)
                {
                    dataAccess.trans.Commit();
                }
            }
            catch (Exception ex)
            {
                if (transaction == null)
                {
                    // The null-conditional call covers a failure before trans was assigned, such
                    // as BeginTransaction throwing. A caller's transaction is never rolled back
                    // here.
                    dataAccess.trans?.Rollback();
                }

                logger.Error("Произошла ошибка при добавлении регистрации", ex);
                throw new BOException("Произошла ошибка при добавлении регистрации", ex);
            }
        }

        /// <summary>
        /// Uses the same transaction rules as AddRegistration.
        /// </summary>
        public static void UpdateRegistration(MassiveRegisterModel model, IDbTransaction transaction = null)
        {
            MassiveRegisterDAO dataAccess = new MassiveRegisterDAO(DB.g_Connection);
            try
            {
                if (transaction == null)
                {
                    dataAccess.trans = dataAccess.conn.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    dataAccess.trans = transaction;
                }

                dataAccess.oleDBDA.UpdateCommand.Transaction = dataAccess.trans;

                // Only the appointment changes, and the row is located by model.Id.
                dataAccess.oleDBDA.UpdateCommand.AddParameterWithValue("@appointment", model.Appointment, DbType.String);
                dataAccess.oleDBDA.UpdateCommand.AddParameterWithValue("@id", model.Id, DbType.Guid);

                dataAccess.oleDBDA.UpdateCommand.ExecuteNonQuery();

                if (transaction == null)
                {
                    dataAccess.trans.Commit();
                }
            }
            catch (Exception ex)
            {
                if (transaction == null)
                {
                    dataAccess.trans?.Rollback();
                }

                logger.Error("Произошла ошибка при изменении регистрации", ex);
                throw new BOException("Произошла ошибка при изменении регистрации", ex);
            }
        }

        /// <summary>
        /// Combines the filter clauses of GetAllRegistrationsByFilter with the paging of
        /// GetRegistrationsByPagePG. page is zero-based, so page 1 with rowLimit 10 skips 10 rows.
        /// </summary>
        public static List<MassiveRegisterModel> GetRegistrationsByPageWithFilters(int page, string procFilter, string appointmentFilter, int rowLimit = 10)
        {
            try
            {
                List<MassiveRegisterModel> model = new List<MassiveRegisterModel>();

                MassiveRegisterDAO massiveRegisterDAO = new MassiveRegisterDAO(DB.g_Connection);
                int offset = page * rowLimit;
                using (IDbCommand command = massiveRegisterDAO.GetAllRegisteres)
                {
                    StringBuilder searchBuilder = new StringBuilder();
                    if (!string.IsNullOrEmpty(procFilter) && !string.IsNullOrEmpty(appointmentFilter))
                    {
                        searchBuilder.Append("where (D.name ilike @proc_filter or PL.shortname ilike @proc_filter) and mr.appointment ilike @appointment_filter ");
                    }
                    else if (!string.IsNullOrEmpty(procFilter))
                    {
                        searchBuilder.Append("where D.name ilike @proc_filter or PL.shortname ilike @proc_filter ");
                    }
                    else if (!string.IsNullOrEmpty(appointmentFilter))
                    {
                        searchBuilder.Append("where mr.appointment ilike @appointment_filter ");
                    }

                    // Ordering and the limit follow the optional WHERE, so filtering happens
                    // before the page is cut.
                    searchBuilder.Append("Order by mr.date DESC ");
                    searchBuilder.Append($"limit {rowLimit} offset {offset}");

                    command.CommandText += searchBuilder.ToString();

                    // As in GetAllRegistrationsByFilter, each binding matches the condition that
                    // put its placeholder in the text.
                    if (!string.IsNullOrEmpty(procFilter))
                    {
                        command.AddParameterWithValue("@proc_filter", $"%{procFilter}%", DbType.String);
                    }
                    if (!string.IsNullOrEmpty(appointmentFilter))
                    {
                        command.AddParameterWithValue("@appointment_filter", $"%{appointmentFilter}%", DbType.String);
                    }

                    using (IDataReader dataReader = command.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            var mapModel = MapMassiveRegisterModel(dataReader);
                            if (mapModel.ProcedureName.Equals("РИ") || mapModel.ProcedureName.Equals("РД") || mapModel.ProcedureName.Equals("УД"))
                            {
                                mapModel.DebtorName = CovertNameToShortName(mapModel.DebtorName);
                            }

                            model.Add(mapModel);
                        }
                    }

                    return model;
                }
            }
            catch (Exception ex)
            {
                logger.Error("Произошла ошибка при получении объектов по id", ex);
                throw new BOException("Произошла ошибка при получении объектов по id", ex);
            }
        }

        /// <summary>
        /// Uses the same transaction rules as AddRegistration: its own ReadCommitted transaction is
        /// opened, committed or rolled back only when the caller passes none.
        /// </summary>
        public static void DeleteById(Guid registerId, IDbTransaction transaction = null)
        {
            MassiveRegisterDAO dataAccess = new MassiveRegisterDAO(DB.g_Connection);
            try
            {
                if (transaction == null)
                {
                    dataAccess.trans = dataAccess.conn.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    dataAccess.trans = transaction;
                }

                dataAccess.oleDBDA.DeleteCommand.Transaction = dataAccess.trans;
                // The row is identified by registerId alone.
                dataAccess.oleDBDA.DeleteCommand.AddParameterWithValue("@register_id", registerId, DbType.Guid);

                dataAccess.oleDBDA.DeleteCommand.ExecuteNonQuery();


                if (transaction == null)
                {
                    dataAccess.trans.Commit();
                }
            }
            catch (Exception ex)
            {
                if (transaction == null)
                {
                    dataAccess.trans?.Rollback();
                }
                logger.Error("Произошла ошибка при удалении регистрации", ex);
                throw new BOException("Произошла ошибка при удалении регистрации", ex);
            }
        }

        /// <summary>
        /// Splits on single spaces and passes word 1, word 2 (or empty when there are only two
        /// words) and word 0 to StringUtils.ShortName. Example: "Last First Middle" becomes
        /// ShortName("First", "Middle", "Last"), and "Last First" becomes ShortName("First", "",
        /// "Last"). Input with fewer than two words throws IndexOutOfRangeException, and null
        /// throws NullReferenceException. Consecutive spaces create empty words that shift the
        /// positions.
        /// </summary>
        private static string CovertNameToShortName(string fullName)
        {
            string[] items = fullName.Split(' ');
            string fifth = string.Empty;
            if (items.Length > 2)
            {
                fifth = items[2];
            }
            return StringUtils.ShortName(items[1], fifth, items[0]);
        }

        /// <summary>
        /// Field order depends on the connection and the separator on the caller. Example: day 7 of
        /// month 3 of year Y gives "7.3.Y" on an Npgsql connection and "3/7/Y" otherwise. The
        /// callers then wrap these in ' or # delimiters.
        /// </summary>
        private static string FormatDate(DateTime date, char separator)
        {
            var isPostgres = Common.IsNpgsqlConnection(DB.g_Connection);
            return !isPostgres ? $"{date.Month}{separator}{date.Day}{separator}{date.Year}" : $"{date.Day}{separator}{date.Month}{separator}{date.Year}";
        }

        /// <summary>
        /// Builds the ORDER BY text from two sort modes; Default means "do not sort on this
        /// column".
        /// </summary>
        private static string MapSortParams(SortMode publSort, SortMode procSort)
        {
            StringBuilder sortBuilder = new StringBuilder();
            Dictionary<SortMode, string> sortDictionary = new Dictionary<SortMode, string>
            {
                { SortMode.Ascending, "ASC" },  // Восходящая сортировка
                { SortMode.Descending, "DESC" }, // Нисходящая сортировка
            };

            // When either mode is Default, at most one column is sorted. Example: publication
            // Descending and procedure Default give "ORDER BY MP.publication_date DESC". With both
            // Default, the result is empty.
            if (publSort == SortMode.Default || procSort == SortMode.Default)
            {
                if (publSort != SortMode.Default)
                    sortBuilder.AppendLine($"ORDER BY MP.publication_date {sortDictionary[publSort]}");
                else if (procSort != SortMode.Default)
                    sortBuilder.AppendLine($"ORDER BY MP.procedure_start {sortDictionary[procSort]}");
            }
            else if (publSort != SortMode.Default && procSort != SortMode.Default)
            {
                // Example: publication Ascending and procedure Descending give "ORDER BY
                // MP.publication_date ASC, MP.procedure_start DESC".
                sortBuilder.AppendLine($"ORDER BY MP.publication_date {sortDictionary[publSort]}, MP.procedure_start {sortDictionary[procSort]}");
            }

            return sortBuilder.ToString();
        }
    }
}
