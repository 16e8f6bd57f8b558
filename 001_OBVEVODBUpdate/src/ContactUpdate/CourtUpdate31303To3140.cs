/*
 * Rewrites a_address for selected Contact rows inside a transaction the caller owns.
 * UpdateCourt(c, t) first reads a_address and contact_id for the contact whose id comes from
 * Util.ConvertLongToGuid(68L), or whose lastname matches either spelling. It collects the ids
 * whose trimmed address equals the old address. Only after that reader is disposed does it call
 * the per-row overload, which issues one parameterised UPDATE for each collected id. Committing or
 * rolling back updateTrans is left to the caller.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using log4net;
using OBVEVO.Common;
using OBVEVO.Data;

namespace OBVEVO.DBUpdate.ContactUpdate
{
    /// <summary>
    /// Скрипт обновления таблицы Contact с версии 3.130.3 на 3.140
    /// </summary>
    public class CourtUpdate31303To3140
    {
        private readonly ILog log = LogManager.GetLogger(typeof(CourtUpdate31303To3140));

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            log.InfoFormat("Start update court verson {0}", "3.130.3 -- 3.140");
            UpdateCourt(connection, updateTrans);
        }

        private void UpdateCourt(IDbConnection c, IDbTransaction t)
        {
            Dictionary<Guid, string> courtAddressChanges = new Dictionary<Guid, string>();

            using (IDbCommand cmd = c.CreateCommand())
            {
                string queryString = @"SELECT a_address, contact_id FROM Contact WHERE contact_id=@contact_id OR lastname='Арбитражный суд города Санкт-Петербурга и Ленинградской области' OR lastname='АРБИТРАЖНЫЙ СУД ГОРОДА САНКТ -ПЕТЕРБУРГА И ЛЕНИНГРАДСКОЙ ОБЛАСТИ'";
                cmd.CommandText = queryString; // это Арбитражный суд СПБ и ЛО
                // Binding the read to t keeps it in the same transaction as the UPDATEs that
                // follow.
                cmd.Transaction = t;
                cmd.AddWithValue("@contact_id", Util.ConvertLongToGuid(68L));
                IDataReader dr = null;
                try
                {
                    using (dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            string aAddress = dr[0].ToString();
                            Guid id = new Guid(dr[1].ToString());
                            // The comparison is exact and case-sensitive after trimming, so a
                            // value with only extra spaces around it is changed while a different
                            // spelling or case is left alone. A contact_id seen twice would make
                            // Add throw, and that surfaces as the BOException below.
                            if (aAddress.Trim() == "проспект Суворовский д. 50/52")
                            {
                                string newAddress = "ул. Смольного, д. 6";
                                courtAddressChanges.Add(id, newAddress);
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    if (dr != null && !dr.IsClosed) dr.Close();
                    throw new BOException("Ошибка при чтении адреса арбитражного суда", ex);
                }
            }

            try
            {
                // Updates start only after the reader's using block has ended, so no UPDATE runs
                // while the reader is still open on the connection. An empty dictionary means
                // nothing is written.
                foreach (Guid id in courtAddressChanges.Keys)
                {
                    UpdateCourt(courtAddressChanges[id], id, c, t);
                }
            }
            catch (Exception ex)
            {
                // Errors from the per-row overload arrive already wrapped once and are wrapped
                // again here.
                throw new Exception("Ошибка при обновлении арбитражного суда", ex);
            }
        }

        private void UpdateCourt(string newAddress, Guid id, IDbConnection c, IDbTransaction t)
        {
            string queryString = "UPDATE Contact SET a_address = @a_address WHERE contact_id = @contact_id";
            try
            {
                using (IDbCommand cmd = c.CreateCommand())
                {
                    cmd.Transaction = t;
                    cmd.CommandText = queryString;
                    cmd.AddWithValue("@a_address", newAddress);
                    cmd.AddWithValue("@contact_id", id);
                    // The affected-row count is ignored, so an id that no longer matches a row
                    // changes nothing and raises no error.
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении адреса арбитражного суда", ex);
            }
        }
    }
}
