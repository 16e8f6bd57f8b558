/*
 * Looks up a debtor's bank accounts by INN. It runs one parameterised join across Deptor,
 * DeptorAccount and Contact, maps each result row to a debtor.Bank_account, and returns the
 * results as an array.
 */
using System;
using System.Linq;
using valvinia.db;
using ama = valvinia;

using valvinia.mod.alravio.bind_ama;

namespace valvinia.mod.alravio.bind_gartaro
{
    public partial class Tested_over_gartaro_db : MarshalByRefObject, IМетоды, IDisposable, IМетоды_работы_с_фотографиями
    {
        public debtor.Bank_account[ ] получить_информацию_о_банковских_счетах_должника( string ИНН_должника)
		{
			// The bank name, BIK and correspondent account are read from the contact's lastname,
			// firstname and middlename columns. Only the bank_name alias goes through
			// e().
			string query=
				    @"select 
                a.account, a.account_form, a.account_type,
                c.lastname as " + e( "bank_name") + @", c.firstname as bik, c.middlename as corr_account
            from (Deptor as d
            inner join DeptorAccount a on d.deptor_id=a.deptor_id)
            inner join Contact c on c.contact_id=a.account_contact_id
            where d.inn=@deptor_inn
            ;"
				;
			
			// The INN is passed as the @deptor_inn parameter rather than concatenated into the
			// SQL, and a query with no matching rows yields an empty array.
			return m_connection.execute_query( query, new { deptor_inn=ИНН_должника})
                .Select( row => 
            {
                var accountData = new debtor.Bank_account();

                accountData.Номер_счёта = (string)row.account;
                accountData.Форма_счета = row.account_form;
                accountData.Тип_счета = (int)row.account_type;

                accountData.Наименование_банка = row.bank_name;
                // The BIK is kept only if it contains nine consecutive digits somewhere, since the
                // pattern is unanchored: "044525225" is kept, while "12345" or null becomes "".
                accountData.БИК_банка = row.bik != null && System.Text.RegularExpressions.Regex.IsMatch(row.bik, @"\d{9}") ? row.bik : "";
                // The correspondent account uses the same rule with twenty consecutive digits.
                accountData.Корр_счет = row.corr_account != null && System.Text.RegularExpressions.Regex.IsMatch(row.corr_account, @"\d{20}") ? row.corr_account : "";

                return accountData;
            }
            ).ToArray( );
			
		}
	}
}
