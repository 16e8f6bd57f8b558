/*
 * Corrects the postal index, region, city and a_address of specific Contact rows in one
 * transaction that the class opens itself. UpdateAddress first reads every matching contact_id,
 * either by the inn/ogrn pair or by trimmed, lower-cased lastname. It then closes the reader,
 * begins a transaction on the same connection and calls UpdateContactKZ for each id. Any failure
 * rolls back every row and is rethrown wrapped; otherwise all rows commit together. The old and
 * new values live in the instance fields, which UpdateContactKZ binds as parameters.
 */
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using log4net;
using OBVEVO.Common;

namespace OBVEVO.DBUpdate.ContactUpdate
{
	/// <summary>
	/// Обновить контрагент версии 3.100.2 -- 3.110
	/// </summary>
	public class Update31002To3110
	{
		private readonly ILog log = LogManager.GetLogger(typeof(Update31002To3110));

		/// <summary>
		/// The old* values must be lower-case with no outer spaces, because the query compares them
		/// against TRIM(LCASE(column)). An old value containing capitals could never match.
		/// </summary>
		private string oldPostIndex = "420014";
		private string newPostIndex = "420107";
		private string oldRegion = "татарстан респ.";
		private string newRegion = "Республика Татарстан";
		private string oldCity = "г. казань";
		private string newCity = "г. Казань";
		private string oldAddress = "тер. кремль д. 0 корп. 1";
		private string newAddress = "ул. Ново-Песочная, д.40";

		public void Update(OleDbConnection connection)
		{
			log.InfoFormat("Start update Contact version 3.100.2 -- 3.110");

			UpdateAddress(connection);

			log.InfoFormat("End update Contact version 3.100.2 -- 3.110");
		}

		/// <summary>
		/// Обновим адрес арбитражного суда
		/// </summary>
		private void UpdateAddress(OleDbConnection connection)
		{
			using (OleDbCommand cmd = new OleDbCommand("SELECT contact_id FROM Contact WHERE (inn='1654004534' AND ogrn='1031621010332') OR TRIM(LCASE(lastname)) = 'арбитражный суд республики татарстан'", connection))
			{
				List<Guid> ids = new List<Guid>();
				using (OleDbDataReader dr = cmd.ExecuteReader())
				{
					if (dr != null)
						while (dr.Read())
							ids.Add(new Guid(dr[0].ToString()));
				}

				// The transaction is begun after the reader is closed, and the updates run on
				// the same connection once the read is done.
				OleDbTransaction trans = connection.BeginTransaction();

				try
				{
					// With no matching ids the loop does nothing, and an empty transaction is
					// committed.
					foreach (Guid id in ids)
						UpdateContactKZ(id, connection, trans);

					trans.Commit();
				}
				catch (Exception ex)
				{
					trans.Rollback();
					throw new Exception("Ошибка при обновлении адреса АС респ. Татарстан", ex);
				}
			}
		}

		/// <summary>
		/// Обновим контрагент
		/// </summary>
		/// <param name="id">Id контрагента</param>
		/// <param name="connection">Соединение с БД</param>
		/// <param name="transaction">Транзакция</param>
		private void UpdateContactKZ(Guid id, OleDbConnection connection, OleDbTransaction transaction)
		{
			// The new values are written only when all four current columns still hold the old
			// values after trimming and lower-casing. For example, a city stored as " Г. Казань "
			// becomes "г. казань" and matches, while a row already holding the new address matches
			// nothing, so running the update again changes nothing.
			string query = "UPDATE Contact SET post_index=@post_index, a_address=@a_address, region1=@region1, city=@city WHERE contact_id=@contact_id AND TRIM(LCASE(post_index))=@post_index_old AND TRIM(LCASE(a_address))=@a_address_old AND TRIM(LCASE(region1))=@region1_old AND TRIM(LCASE(city))=@city_old";
			try
			{
				OleDbCommand cmd = new OleDbCommand(query, connection, transaction);
				// OleDb binds parameters by position rather than by name, so these Add calls must
				// follow the order of the placeholders in the query. Reordering them would put
				// values into the wrong columns or conditions.
				cmd.Parameters.Add("@post_index", OleDbType.VarWChar);
				cmd.Parameters.Add("@a_address", OleDbType.VarWChar);
				cmd.Parameters.Add("@region1", OleDbType.VarWChar);
				cmd.Parameters.Add("@city", OleDbType.VarWChar);
				cmd.Parameters.Add("@contact_id", OleDbType.Guid);

				cmd.Parameters.Add("@post_index_old", OleDbType.VarWChar);
				cmd.Parameters.Add("@a_address_old", OleDbType.VarWChar);
				cmd.Parameters.Add("@region1_old", OleDbType.VarWChar);
				cmd.Parameters.Add("@city_old", OleDbType.VarWChar);
				cmd.Parameters["@post_index"].Value = newPostIndex;
				cmd.Parameters["@a_address"].Value = newAddress;
				cmd.Parameters["@region1"].Value = newRegion;
				cmd.Parameters["@city"].Value = newCity;
				cmd.Parameters["@contact_id"].Value = id;

				cmd.Parameters["@post_index_old"].Value = oldPostIndex;
				cmd.Parameters["@a_address_old"].Value = oldAddress;
				cmd.Parameters["@region1_old"].Value = oldRegion;
				cmd.Parameters["@city_old"].Value = oldCity;
				// The row count is not checked, so a contact whose fields differ from the old
				// values is silently left as it was.
				cmd.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				throw new Exception("Ошибка при обновлении контрагента", ex);
			}
		}
	}
}
