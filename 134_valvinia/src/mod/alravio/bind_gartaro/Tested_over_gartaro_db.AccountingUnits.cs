/*
 * Loads accounting units for one debtor from the gartaro database by taxpayer number and item ids,
 * and turns each row into an Учётная_единица. The method builds one SQL query, runs it on
 * m_connection and walks the rows as dynamic objects. It reads region and address from each row's
 * JSON column and builds short and full texts through the valvinia.retp helpers. It marks pledged
 * items and fills holders and details through собрать_залогодержателей and собрать_реквизиты.
 */
using System;
using System.Linq;
using System.Collections;
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.Web.Script.Serialization;





using gartaro;
using valvinia.mod.alravio.debtor.КМ;
using valvinia.retp;


using valvinia.mod.alravio.bind_ama;

namespace valvinia.mod.alravio.bind_gartaro
{
	public partial class Tested_over_gartaro_db : MarshalByRefObject, IМетоды, IDisposable, IМетоды_работы_с_фотографиями
	{
		/************* IМетоды *******************/
		//------------------------------------------------------------------
		public Учётная_единица[] получить_учётные_еденицы_КМ(String ИНН_должника, String[] gartaro_ids)
		{
			// Each id has its single quotes doubled, and the ids are joined with "', '" so that
			// wrapping in IN ('...') yields quoted literals. For example, ids a and b'c become IN
			// ('a', 'b''c').
			var gartaro_ids_text = String.Join("', '", gartaro_ids.Select(id => id?.Replace("'", "''")));
			var инн_текст = ИНН_должника?.Replace("'", "''");

			// The filter on D.inn drops rows with no matching debtor, so the LEFT JOINs return
			// only items whose procedure leads to that debtor.
			String query = @"SELECT
                IL.item_id, IL.name, IL.json,
                IL.group_id, IL.is_personal, IL.item_sold,
                IL.item_exclude, IL.made_year, IL.item_deposit, IL.claim_id
            FROM (ItemList AS IL
            LEFT JOIN ManagerProcedure AS MP ON MP.manproc_id = IL.manproc_id)
            LEFT JOIN Deptor AS D ON D.deptor_id = MP.deptor_id
            WHERE D.inn = '" + инн_текст + "' AND IL.item_id IN ('" + gartaro_ids_text + @"')
            ;";

			var lot_rs = m_connection.execute_query(query, null);


			var inits = new List<Учётная_единица>();

			// With no rows found, the method returns an empty array.
			if (lot_rs.Any())
			{
				var serializer = new JavaScriptSerializer();

				foreach (var elem in lot_rs)
				{
					dynamic row = elem;

					IDictionary<string, object> item = null;
					dynamic region = null;
					dynamic dep_text = null;

					// Region comes from address.Region.text and address from address.text. If the
					// JSON is absent or any level is missing, that value stays null.
					if (row.json != null)
					{
						item = serializer.Deserialize<Dictionary<string, Object>>(Convert.ToString(row.json));

						if (item != null && item.TryGetValue("address", out object address_obj))
						{
							var address = address_obj as IDictionary<string, object>;
							if (address != null)
							{
								if (address.TryGetValue("Region", out object region_obj))
								{
									if (region_obj is IDictionary<string, object> reg)
									{
										if (reg.TryGetValue("text", out object text_obj))
										{
											region = text_obj;
										}
									}
								}

								if (address.TryGetValue("text", out object dep_text_obj))
								{
									dep_text = dep_text_obj;
								}
							}
						}
					}

					// The item may still be null here when the row has no JSON.
					List<ОЗалогодержателе> залоги = собрать_залогодержателей(item, row);

					// The group_id column must hold a Guid, because this cast fails on any other
					// value, including null.
					var group_text = (Guid)row.group_id;

					String краткоеОписание = "";
					String полноеОписание = "";
					// The is_personal flag picks which text builder is used. Each builder is
					// called once with true for the short text and once without it for the full
					// text.
					if (row.is_personal)
					{
						краткоеОписание = valvinia.retp.ИГ_для_торгов.текст_в_лот(group_text, row, true);

						полноеОписание = valvinia.retp.ИГ_для_торгов.текст_в_лот(group_text, row);

						String код_ефрсб = valvinia.retp.ИГ_для_торгов.код_класса_ефрсб(row);
					}
					else
					{
						краткоеОписание = valvinia.retp.КМ_для_торгов.получить_текст_по_ид_группы(group_text, row, true);

						полноеОписание = valvinia.retp.КМ_для_торгов.получить_текст_по_ид_группы(group_text, row);

						String код_ефрсб = valvinia.retp.КМ_для_торгов.код_класса_ефрсб(row);
					}

					// An item counts as pledged if it has any holders or a true item_deposit
					// column. Blank holder names are left out of the full text, so an item with no
					// usable names gets only the plain pledge sentence.
					if (залоги.Count > 0 || IsTrue(GetRowValue(row, "item_deposit")))
					{
						краткоеОписание = "(залог) " + краткоеОписание;

						var names = залоги.Select(holder => holder.наименование).Where(name => !String.IsNullOrWhiteSpace(name)).ToList();

						if (names.Count > 0)
						{
							полноеОписание += " Объект в залоге. Залогодержатель " + String.Join(", ", names) + ".";
						}
						else
						{
							полноеОписание += " Объект в залоге.";
						}
					}//если залог

					Учётная_единица dt = new Учётная_единица()
					{
						ama_id = row.item_id.ToString(),
						наименование = row.name,
						краткоеОписание = краткоеОписание,
						полноеОписание = полноеОписание,
						регион = region,
						адрес = dep_text,
						залогодержатели = залоги.ToArray()
					};
					dt.реквизиты = собрать_реквизиты(item, row);

					inits.Add(dt);
				}
			}

			return inits.ToArray();
		}



	}//	public partial class Tested_over_gartaro_db : MarshalByRefObject, IМетоды, IDisposable, IМетоды_работы_с_фотографиями
}//////////////////// end of namespace
