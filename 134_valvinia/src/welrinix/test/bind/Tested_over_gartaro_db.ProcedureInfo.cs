/*
 * Looks up the one open procedure for a debtor given by INN, OGRN or SNILS, and turns that
 * database row into a procedure model. A single joined query fetches the procedure, debtor, court
 * contact, manager and procedure-type columns. The row count must be exactly one, and that row is
 * then copied field by field into the ProcedureInfo, Debtor, Court and extra-parameter objects.
 * Text values go through NormalizeString and dates through GetDateString. Addresses are built from
 * postal index, region, city and street parts by the shared address provider.
 */
using valvinia.db;
using System;
using System.Security.AccessControl;

namespace valvinia.welrinix.test.bind
{
	public partial class Tested_over_gartaro_db
	{
		/// <summary>
		/// Any one of the three identifiers is enough to match, because the query joins them with
		/// OR. For example, a debtor row whose INN equals debtorInn is found even if the OGRN and
		/// SNILS passed in differ. Being virtual, the lookup can be replaced in a subclass.
		/// </summary>
		public virtual torlavan.models.procedure.ProcedureInfo GetProcedureInfo(string debtorInn, string deptorOgrn, string deptorSnils)
		{
			// The mark is recorded before the query runs, so it is made even for calls that end in
			// the exception further down.
			_functionMarker.Mark(valvinia.mod.welrinix.bind_gartaro.MarkType.GetProcedureInfo);

			// The two outputs are inserted at two different places in the query below: top_fetch
			// right after select, and top_limit after the order by clause.
			d.top_limit(1, out string top_fetch, out string top_limit);
			// Only procedures with closed = False are taken, newest procedure_start first. Because
			// of the inner joins, a procedure missing its debtor, contact, manager or
			// procedure-type row is not returned at all. The column aliases are the names the
			// mapping below reads from the row.
			string query = $@"
            select {top_fetch}
                mp.verdict_id as verdict_id,
                mp.beginfoundation as begin_foundation,
                mp.procedure_start as procedure_start,
                mp.proc_start_resolute as proc_start_resolute,
                m.inn as manager_inn,
                m.manager_id as manager_id,
                d.fullname as deptor_name,
                d.inn as deptor_inn,
                d.snils as deptor_snils,
                d.ogrn as deptor_ogrn,
                d.post_index as deptor_post_index1,
                d.region1 as deptor_region1,
                d.city as deptor_city1,
                d.a_address as deptor_address1,
                d.region2 as deptor_region2,
                d.city2 as deptor_city2,
                d.a_address2 as deptor_address2,
                d.post_index2 as deptor_post_index2,
                d.name as deptor_short_name,
                d.date_birth as deptor_date_birth,
                d.place_birth as deptor_address_birth,
                d.passport_series as deptor_passport_series,
                d.passport_number as deptor_passport_number,
                d.passport_given as deptor_passport_given,
                d.passport_date as deptor_passport_date,
                d.passport_code as deptor_passport_code,
                c.lastname as court_name,
                c.shortname as court_short_name,
                c.post_index as court_post_index,
                c.region1 as court_region,
                c.city as court_city,
                c.a_address as court_address,
                c.inn as court_inn,
                c.kpp as court_kpp,
                c.ogrn as court_ogrn,
                c.director as court_head_fio,
                c.number_prefix as court_number_prefix,
                c.revision as court_revision,
                p.shortname as procedure_short_name
            from
                (((ManagerProcedure mp 
                inner join Deptor d ON d.deptor_id = mp.deptor_id)
                inner join Contact c ON c.contact_id = mp.contact_id)
                inner join Manager m on m.manager_id = mp.manager_id)
                inner join ProcedureList p ON p.procedure_id = mp.procedure_id
            where
                mp.closed = False
                AND (d.inn = @deptor_inn OR d.ogrn = @deptor_ogrn OR d.snils = @deptor_snils)
            order by
                mp.procedure_start desc {top_limit}
            ;";

			// The property names of the anonymous object match the @deptor_inn, @deptor_ogrn and
			// @deptor_snils placeholders in the query text.
			Rows debtorInfos = c.execute_query(query, new
			{
				deptor_inn = debtorInn,
				deptor_ogrn = deptorOgrn,
				deptor_snils = deptorSnils,
			});

			// Any count other than one is an error. For example, a debtor with no open procedure
			// gives "found 0 ManagerProcedure rows for inn=..., ogrn=..., snils=...", with all
			// three identifiers echoed so the lookup can be traced.
			if (debtorInfos.Count != 1)
				throw new Exception($"found {debtorInfos.Count} ManagerProcedure rows for inn={debtorInn}, ogrn={deptorOgrn}, snils={deptorSnils}");

			// After the check above, index 0 is the only row.
			var debtor_rec = debtorInfos[0];
			// The three top-level identifiers are copied without NormalizeString, while most
			// nested text fields pass through it. manager_id is converted to a string, the court
			// gets a fixed id_court of 1 and an empty CasebookTag, and begin_foundation is
			// translated through GetFoundation.
			var result = new torlavan.models.procedure.ProcedureInfo() //PROCEDURE
			{
				CaseNumber = debtor_rec.verdict_id,       //бронь
				Inn = debtor_rec.deptor_inn,               //бронь
				ArbitrManagerID = debtor_rec.manager_id.ToString(),    //бронь
				code_mptype = debtor_rec.procedure_short_name,
				debtor = new torlavan.models.procedure.Debtor() //DEBTOR
				{
					Inn = NormalizeString(debtor_rec.deptor_inn),                           //бронь
																					   //----- идентификация физ. лица
					Snils = NormalizeString(debtor_rec.deptor_snils),                       //бронь
					Name = NormalizeString(debtor_rec.deptor_name),                         //бронь
					OGRN = NormalizeString(debtor_rec.deptor_ogrn),                         //бронь
					Address = NormalizeString(_addressProvider.BuildAddress(
						debtor_rec.deptor_post_index1,
						debtor_rec.deptor_region1,
						debtor_rec.deptor_city1,
						debtor_rec.deptor_address1
					)),                                                                //бронь
					Address_placement = NormalizeString(_addressProvider.BuildAddress(
						debtor_rec.deptor_post_index2,
						debtor_rec.deptor_region2,
						debtor_rec.deptor_city2,
						debtor_rec.deptor_address2
					)),

					ExtraParams = new torlavan.models.procedure.DebptorExtraParams()
					{
						BirthDate = GetDateString(debtor_rec.deptor_date_birth),
						BirthAddress = NormalizeString(debtor_rec.deptor_address_birth),
						ShortName = NormalizeString(debtor_rec.deptor_short_name),
						Passport = new torlavan.models.procedure.Passport
						{
							Series = NormalizeString(debtor_rec.deptor_passport_series),
							Number = NormalizeString(debtor_rec.deptor_passport_number),
							Given = NormalizeString(debtor_rec.deptor_passport_given),
							Date = GetDateString(debtor_rec.deptor_passport_date),
							Code = NormalizeString(debtor_rec.deptor_passport_code),
						}
					}
				},

				court = new torlavan.models.procedure.Court
				{
					id_court = 1,
					Name = NormalizeString(debtor_rec.court_name),                           //бронь
					CasebookTag = string.Empty,
					ShortName = NormalizeString(debtor_rec.court_short_name),
					Address = _addressProvider.BuildAddress(
						debtor_rec.court_post_index,
						debtor_rec.court_region,
						debtor_rec.court_city,
						debtor_rec.court_address
					),                                                          //бронь
					NumberPrefix = NormalizeString(debtor_rec.court_number_prefix),
					INN = NormalizeString(debtor_rec.court_inn),
					KPP = NormalizeString(debtor_rec.court_kpp),
					OGRN = NormalizeString(debtor_rec.court_ogrn),
					HeadFIO = NormalizeString(debtor_rec.court_head_fio),
					post_index = NormalizeString(debtor_rec.court_post_index),
					city = NormalizeString(debtor_rec.court_city),
					a_address = NormalizeString(debtor_rec.court_address),
					Revision = (int?)debtor_rec.court_revision
				},

				ExtraParams = new torlavan.models.procedure.ProcedureExtraParams()
				{
					begin_foundation = debtor_rec.begin_foundation == null ? null : GetFoundation((int)debtor_rec.begin_foundation),
					procedure_start = GetDateString(debtor_rec.procedure_start),
					procedure_start_resulte = GetDateString(debtor_rec.proc_start_resolute),
				}
			};

			// begin_foundation above is left null when that column has no value, and is otherwise
			// cast to int. Revision is cast to int?, so an empty revision stays
			// null. The court's Address is built without NormalizeString, unlike the debtor's
			// addresses.
			return result;
		}
	}
}
