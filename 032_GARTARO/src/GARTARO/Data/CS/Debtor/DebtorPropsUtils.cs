/*
 * Copies a debtor's name, sex, birth data, identity numbers, passport and address from a
 * properties object into a typed debtor data row. Some columns are derived on the way: the full
 * name, the region from its code, and a single address line. The method returns the same row it
 * was given, so calls can be chained.
 */
using System;
using System.Linq;
using OBVEVO.Data;
using System.Collections.Generic;
using OBVEVO.Common;
using OBVEVO.Domain.Debtor.DebtorProps;

namespace GARTARO.Data.CS.Debtor
{
	public static class DebtorPropsUtils
	{
		public static DeptorDS.DeptorRow FillByDebtorInfo(this DeptorDS.DeptorRow debtorRow, DebtorPropsInfo debtorProps)
		{
			if (debtorRow == null)
			{
				throw new ArgumentNullException("debtorProps");
			}
			debtorRow.last_name = debtorProps.LastName;
			debtorRow.first_name = debtorProps.FirstName;
			debtorRow.middle_name = debtorProps.MiddleName;
			// The full name is built from the three parts just assigned, and name takes the same
			// string.
			debtorRow.fullname = StringUtils.FullName(debtorRow.first_name, debtorRow.middle_name, debtorRow.last_name);
			debtorRow.name = debtorRow.fullname;
			debtorRow.sex = debtorProps.Sex;
			// Only the date part is kept. A missing birth date writes DB null, so an older value
			// in the row does not survive.
			if (debtorProps.BirthDate.HasValue)
			{
				debtorRow.date_birth = debtorProps.BirthDate.GetValueOrDefault().Date;
			}
			else
			{
				debtorRow.Setdate_birthNull();
			}
			debtorRow.place_birth = debtorProps.BirthPlace;
			debtorRow.inn = debtorProps.INN;
			debtorRow.snils = debtorProps.SNILS;
			debtorRow.ogrn = debtorProps.OGRN;
			debtorRow.passport_number = debtorProps.Passport.Number;
			debtorRow.passport_series = debtorProps.Passport.Serial;
			debtorRow.passport_given = debtorProps.Passport.GivenBy;
			debtorRow.passport_code = debtorProps.Passport.GivenCode;
			if (debtorProps.Passport.GivenDate.HasValue)
			{
				debtorRow.passport_date = debtorProps.Passport.GivenDate.GetValueOrDefault().Date;
			}
			else
			{
				debtorRow.Setpassport_dateNull();
			}
			// region1 first takes the raw subject. If RegionCode parses as an integer, a known
			// code sets id_region and replaces region1 with the looked-up name. An unknown code
			// nulls both columns. An unparsable code leaves region1 as the subject and does not
			// touch id_region.
			debtorRow.region1 = debtorProps.Address.Subject;
			int regionCode = 0;
			if (int.TryParse(debtorProps.Address.RegionCode, out regionCode))
			{
				string subjName = RegionAddressHelper.RegionByCode(regionCode);
				if (!string.IsNullOrEmpty(subjName))
				{
					debtorRow.id_region = regionCode;
					debtorRow.region1 = subjName;
				}
				else
				{
					debtorRow.Setid_regionNull();
					debtorRow.Setregion1Null();
				}
			}
			debtorRow.city = debtorProps.Address.City;
			debtorRow.post_index = debtorProps.Address.PostIndex;
			// Null or empty parts are dropped before joining, so Street "Main", House "5", an
			// empty Building and Office "12" give "Main, 5, 12".
			IEnumerable<string> addressParts = new string[4]
			{
				debtorProps.Address.Street,
				debtorProps.Address.House,
				debtorProps.Address.Building,
				debtorProps.Address.Office
			}.Where((string x) => !string.IsNullOrEmpty(x));
			debtorRow.a_address = string.Join(", ", addressParts);
			return debtorRow;
		}
	}
}
