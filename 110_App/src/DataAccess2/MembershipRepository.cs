/*
 * Counts and changes links between an ID and a segment ID, both bound as Guid parameters under the
 * same two resource names in each method. The count query starts with a fragment chosen by whether
 * the connection is PostgreSQL, then adds a shared tail; the change command is the same for every
 * provider. Failures are wrapped in ApplicationException with the original inside.
 */
using System;
using System.Data;
using System.Text;

namespace DataAccess2
{
    /// <summary>
    /// Класс работы со справочником "Условия делей"
    /// </summary>
    class MembershipRepository
    {
        /// <summary>
        /// подключение к БД
        /// </summary>
        private readonly IDbConnection medialog;

        /// <summary>
        /// Конструктор класса
        /// </summary>
        /// <param name="medialog">Подключение к БД</param>
        public MembershipRepository(IDbConnection medialog)
        {
            this.medialog = medialog;
        }

        /// <summary>
        /// Проверка использования примечания для сегмента определения в определении
        /// </summary>
        /// <param name="parid">ID примечания</param>
        /// <param name="segOpredelenieID">сегмент определения в определении</param>
        public int CountMemberships(Guid parid, Guid segOpredelenieID)
        {
            StringBuilder query = new StringBuilder();

            // Only the opening fragment depends on the dialect; both branches are followed by the
            // same cPP fragment.
            if (GARTARO.DBHelpers.DBCommandsHelper.IsPostgresql(medialog))
            {
                query.Append(App.Resources.StringTable.cPO());
            }
            else
            {
                query.Append(App.Resources.StringTable.cPo());
            }

            query.Append(App.Resources.StringTable.cPP());

            // Declared outside the try so the catch block can reach it; it stays null if the
            // failure happens before ExecuteReader returns.
            IDataReader reader = null;

            try
            {
                using (IDbCommand cmd = medialog.CreateCommand())
                {
                    cmd.CommandText = query.ToString();
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(cmd, App.Resources.StringTable.vf(), DbType.Guid, parid);
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(cmd, App.Resources.StringTable.wK(), DbType.Guid, segOpredelenieID);

                    using (reader = cmd.ExecuteReader())
                    {
                        int num = 0;
                        // Zero is returned both when there is no row and when the first value is
                        // null; for example, an empty result gives 0, not an error. GetInt32 needs
                        // the provider to hand back a 32-bit integer.
                        if (reader.Read() && !GARTARO.DBHelpers.DBCommandsHelper.IsDbNull(reader.GetValue(0)))
                        {
                            num = reader.GetInt32(0);
                        }

                        return num;
                    }
                }
            }
            catch (Exception ex)
            {
                // Closes the reader when it is still open before the exception is wrapped.
                if (reader != null && !reader.IsClosed)
                {
                    reader.Close();
                }

                throw new ApplicationException(App.Resources.StringTable.cOt(), ex);
            }
        }

        /// <summary>
        /// Обновляет привязку сегмента определения к определению
        /// </summary>
        /// <param name="parid">Примечание</param>
        /// <param name="segOpredelenieID">сегмент определения в определении</param>
        public void RemoveMembership(Guid parid, Guid segOpredelenieID)
        {
            StringBuilder query = new StringBuilder();

            // Unlike the count query, this command has no dialect branch.
            query.Append(App.Resources.StringTable.cPp());
            query.Append(App.Resources.StringTable.cPQ());

            try
            {
                using (IDbCommand cmd = medialog.CreateCommand())
                {
                    cmd.CommandText = query.ToString();
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(cmd, App.Resources.StringTable.vf(), DbType.Guid, parid);
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(cmd, App.Resources.StringTable.wK(), DbType.Guid, segOpredelenieID);

                    // The affected-row count is ignored, so a call that matches nothing completes
                    // without error.
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(App.Resources.StringTable.cPq(), ex);
            }
        }
    }
}
