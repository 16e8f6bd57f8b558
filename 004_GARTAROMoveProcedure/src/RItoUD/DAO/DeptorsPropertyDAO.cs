/*
 * Copies third-party property rows (DeptorsProperty) from one procedure into another.
 * GetCopyingDeptorsProperty returns the ID of each row tied to the old procedure.
 * CopyDeptorsPropertyTo duplicates one such row per call under a new ID, new manproc_id and new
 * author, and copies the seven remaining columns unchanged. Both methods use the connection from
 * the constructor and the optional transaction, and wrap any failure in ApplicationException.
 */
using GARTARO.DBHelpers;
using GARTARO.MoveProcedure.RItoUD.Models;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    /// <summary>
    /// DAO для работы с <see cref="DeptorsProperty">имуществом третьих лиц.</see>
    /// </summary>
    internal class DeptorsPropertyDAO
    {
        /// <summary>
        /// Connection supplied by the caller. This DAO neither opens nor disposes it.
        /// </summary>
        private IDbConnection _conn;

        public DeptorsPropertyDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// Получение списка <see cref="DeptorsProperty.ID">имущества третьих лиц</see> для копирования в новую процедуру.
        /// </summary>
        /// <param name="oldManprocId">Идентификатор Процедуры, имущество третьих лиц которой нужно получить.</param>
        /// <returns>Список идентификаторов имущества третьих лиц</returns>
        public List<Guid> GetCopyingDeptorsProperty(Guid oldManprocId, IDbTransaction tr = null)
        {
            List<Guid> res = new List<Guid>();
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT ID FROM DeptorsProperty ");
            // An unknown procedure, or one without property rows, yields an empty list rather than
            // an error.
            sb.Append("WHERE manproc_id = @old_manproc_id");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    // With tr null the command runs outside any transaction.
                    cmd.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(cmd, "@old_manproc_id", DbType.Guid, oldManprocId);

                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Column 0 is ID and must be a non-null GUID for GetGuid to succeed.
                            res.Add(reader.GetGuid(0));
                        }
                    }
                }

                return res;
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении списка имущества третьих лиц для копирования.", ex);
            }
        }

        /// <summary>
        /// Копирование <see cref="DeptorsProperty">имущества третьих лиц.</see>
        /// </summary>
        /// <param name="oldId">Идентификатор <see cref="DeptorsProperty.ID">имущества третьих лиц,</see> копирование которого нужно проводить.</param>
        /// <param name="newManprocId">Идентификатор новой <see cref="DeptorsProperty.ManprocId">процедуры,</see> в которую нужно скопировать имущество третьих лиц.</param>
        /// <param name="newAuthorId">Идентификатор пользователя, переводящего процедуру.</param>
        /// <returns>Идентификатор вставленной записи.</returns>
        public Guid CopyDeptorsPropertyTo(Guid oldId, Guid newManprocId, Guid? newAuthorId, IDbTransaction tr = null)
        {
            // The key is created before the SQL runs so the method can return it without a second
            // query.
            Guid newId = Guid.NewGuid();
            StringBuilder sb = new StringBuilder();
            sb.Append("INSERT INTO DeptorsProperty (");
            // The column order here must match the SELECT list position by position. No column is
            // bracketed for MS Access here, so the same SQL text is sent to every provider.
            sb.Append("ID, manproc_id, PropNumber, PropName, PropPriceBalance, PropPricePermanent, PropPriceEstimation, ");
            sb.Append("PropOwner, PropNote, author) ");
            sb.Append("SELECT ");
            sb.Append("@new_id AS ID, @new_manproc_id as manproc_id, PropNumber, PropName, PropPriceBalance, PropPricePermanent, PropPriceEstimation, ");
            // Only ID, manproc_id and author come from parameters. Number, name, the three prices,
            // owner and note are copied from the source row.
            sb.Append("PropOwner, PropNote, @new_author as author ");
            sb.Append("FROM DeptorsProperty ");
            sb.Append("WHERE ID = @old_id");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(cmd, "@new_id", DbType.Guid, newId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@new_manproc_id", DbType.Guid, newManprocId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@new_author", DbType.Guid, DBCommandsHelper.DbValue(newAuthorId));
                    DBCommandsHelper.AddParameterWithValue(cmd, "@old_id", DbType.Guid, oldId);
                    // The row count is not checked, so an oldId with no matching row inserts
                    // nothing and still returns newId.
                    cmd.ExecuteNonQuery();

                    return newId;
                }
            }
            catch (Exception ex)
            {
                // The original exception is kept as InnerException of the wrapper.
                throw new ApplicationException("Произошла ошибка при копировании имущества третьих лиц в новую процедуру.", ex);
            }
        }
    }
}
