/*
 * Loads data for a given Guid in two shapes: a whole result set filled into an App.Messages.y
 * through a data adapter, and a single four-column record mapped into an Address2. Both build
 * their SQL from resource fragments and bind the Guid under the same parameter name that
 * LookupRepository uses. The final bdQ fragment is the one that LookupRepository's single-value
 * queries also end with. Failures are wrapped in ApplicationException with the original inside.
 */
using System;
using System.Data;
using System.Text;
using GARTARO.DBHelpers;

namespace DataAccess2
{
    /// <summary>
    /// Класс работы с таблицей привязок сегментов определения к записи на досрочное прекращение производства по делу
    /// </summary>
    class ReportRepository
    {
        /// <summary>
        /// подключение к БД
        /// </summary>
        private readonly IDbConnection medialog;

        /// <summary>
        /// Конструктор класса
        /// </summary>
        /// <param name="medialog">Подключение к БД</param>
        public ReportRepository(IDbConnection medialog)
        {
            this.medialog = medialog;
        }

        /// <summary>
        /// Возвращает адаптер таблицы привязок реквизитов определения к исполнительному листу строке таблицы присрочное прекращение производства
        /// </summary>
        public global::App.Messages.y LoadDataSet(Guid UDELO)
        {
            // Five fragments joined without separators; their order forms the statement, so
            // reordering them breaks it.
            StringBuilder query = new StringBuilder();
            query.Append(App.Resources.StringTable.cPv());
            query.Append(App.Resources.StringTable.cPW());
            query.Append(App.Resources.StringTable.Cwz());
            query.Append(App.Resources.StringTable.cPw());
            query.Append(App.Resources.StringTable.bdQ());
            try
            {
                using (IDbCommand cmd = medialog.CreateCommand())
                {
                    cmd.CommandText = query.ToString();
                    DBCommandsHelper.AddParameterWithValue(cmd, App.Resources.StringTable.LocalText649(), DbType.Guid, UDELO);
                    // The adapter takes cmd as its SelectCommand, so the parameter bound above
                    // travels with it into Fill.
                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(medialog);
                    adapter.SelectCommand = cmd;
                    // Maps the source table name from ui() to the name from arw(), so Fill puts
                    // rows into that table instead of one under the source name.
                    adapter.TableMappings.Add(App.Resources.StringTable.ui(), App.Resources.StringTable.arw());
                    global::App.Messages.y dt = new global::App.Messages.y();
                    adapter.Fill(dt);
                    return dt;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(App.Resources.StringTable.cPX(), ex);
            }
        }

        /// <summary>
        /// Получает привязку реквизита из экземпляра условий деля
        /// </summary>
        public global::App.Messages.Address2 LoadRecord(Guid seguid)
        {
            // Created before the query, so a query with no rows returns an empty Address2 rather
            // than null.
            global::App.Messages.Address2 res = new global::App.Messages.Address2();
            StringBuilder query = new StringBuilder();
            query.Append(App.Resources.StringTable.cPx());
            query.Append(App.Resources.StringTable.CRz());
            query.Append(App.Resources.StringTable.cPY());
            query.Append(App.Resources.StringTable.bdQ());

            try
            {
                using (IDbCommand cmd = medialog.CreateCommand())
                {
                    cmd.CommandText = query.ToString();
                    DBCommandsHelper.AddParameterWithValue(cmd, App.Resources.StringTable.LocalText649(), DbType.Guid, seguid);

                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        // Columns are read by position, so the select list order must match Unit,
                        // City, PostCode, Street, and each must come back as a string for
                        // GetString; null columns are skipped and keep any value an earlier row
                        // set.
                        while (reader.Read())
                        {
                            if (!reader.IsDBNull(0))
                                res.Unit(reader.GetString(0));
                            if (!reader.IsDBNull(1))
                                res.City(reader.GetString(1));
                            if (!reader.IsDBNull(2))
                                res.PostCode(reader.GetString(2));
                            if (!reader.IsDBNull(3))
                                res.Street(reader.GetString(3));
                        }
                    }
                    // Returning inside the using blocks still disposes the reader and command
                    // before the caller gets the result.
                    return res;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(App.Resources.StringTable.cPy(), ex);
            }
        }
    }
}
