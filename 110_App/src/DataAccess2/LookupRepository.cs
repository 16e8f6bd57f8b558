/*
 * Reads two single values and one two-column record for a given Guid, using a connection supplied
 * by the caller and kept for the object's lifetime. Each method joins SQL fragments from the
 * resource string table, binds the Guid under one parameter name shared by all three methods, runs
 * the command and maps the result. GetStringById and GetGuidById share their last two fragments
 * and differ only in the first. Any failure is rethrown as ApplicationException with the original
 * exception inside.
 */
using System;
using System.Data;
using System.Text;
using GARTARO.DBHelpers;

namespace DataAccess2
{
    /// <summary>
    /// Класс работы с таблицей привязок сегментов определения к примечаниям на досрочное прекращение производства по делу
    /// </summary>
    class LookupRepository 
    {
        /// <summary>
        /// The class never opens, closes or disposes this connection, so its state stays the
        /// caller's responsibility.
        /// </summary>
        private IDbConnection medialog;

        public LookupRepository(IDbConnection medialog)
        {
            this.medialog = medialog;
        }

        /// <summary>
        /// Получает примечание
        /// </summary>
        public string GetStringById(Guid seguid) 
        {
            StringBuilder query = new StringBuilder();
            // The fragments are joined with no separator, so any spacing between them must already
            // be inside the resource strings.
            query.Append(App.Resources.StringTable.cPR());
            query.Append(App.Resources.StringTable.cPr());
            query.Append(App.Resources.StringTable.bdQ());
            try
            {
                using (IDbCommand cmd = medialog.CreateCommand())
                {
                    cmd.CommandText = query.ToString();
                    // The Guid is bound as a typed parameter instead of being spliced into the SQL
                    // text.
                    DBCommandsHelper.AddParameterWithValue(cmd, App.Resources.StringTable.LocalText649(), DbType.Guid, seguid);
                    object obj = cmd.ExecuteScalar();
                    // ExecuteScalar yields the first column of the first row; a database null
                    // becomes string.Empty, so callers cannot tell it apart from a stored empty
                    // string.
                    if (!DBCommandsHelper.IsDbNull(obj))
                        return obj.ToString();
                    else
                        return string.Empty;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(App.Resources.StringTable.cPS(), ex);
            }
        }

        /// <summary>
        /// Получает примечание
        /// </summary>
        public Guid GetGuidById(Guid seguid)
        {
            StringBuilder query = new StringBuilder();
            query.Append(App.Resources.StringTable.cPs());
            query.Append(App.Resources.StringTable.cPr());
            query.Append(App.Resources.StringTable.bdQ());

            try
            {
                using (IDbCommand cmd = medialog.CreateCommand())
                {
                    cmd.CommandText = query.ToString();
                    DBCommandsHelper.AddParameterWithValue(cmd, App.Resources.StringTable.LocalText649(), DbType.Guid, seguid);
                    object obj = cmd.ExecuteScalar();
                    // The unboxing cast needs the provider to return a System.Guid; any other type
                    // throws InvalidCastException, which the catch below wraps.
                    if (!DBCommandsHelper.IsDbNull(obj))
                        return (Guid)obj;
                    else
                        return Guid.Empty;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(App.Resources.StringTable.cPT(), ex);
            }
        }

        /// <summary>
        /// Возвращает расчетные сумы основного долга и процентов 
        /// </summary>
        public global::App.Messages.Contact LoadDetails(Guid SegOpredelenieID) 
        {
            // Created before the query runs, so if no rows come back the caller gets this fresh
            // Contact untouched.
            global::App.Messages.Contact res = new global::App.Messages.Contact();
            StringBuilder query = new StringBuilder();
            query.Append(App.Resources.StringTable.cPt());
            query.Append(App.Resources.StringTable.cPU());
            query.Append(App.Resources.StringTable.cPu());
            query.Append(App.Resources.StringTable.amN());
            try
            {
                using (IDbCommand cmd = medialog.CreateCommand())
                {
                    cmd.CommandText = query.ToString();
                    DBCommandsHelper.AddParameterWithValue(cmd, App.Resources.StringTable.LocalText649(), DbType.Guid, SegOpredelenieID);

                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        // Every row is passed on, and null columns are skipped, so a null in a
                        // later row leaves whatever an earlier row supplied.
                        while (reader.Read())
                        {
                            if (!reader.IsDBNull(0))
                                res.GivenName(reader.GetString(0));
                            if (!reader.IsDBNull(1))
                                res.FamilyName(reader.GetString(1));
                        }
                    }
                    return res;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(App.Resources.StringTable.cPV(), ex);
            }
        }
    }
}
