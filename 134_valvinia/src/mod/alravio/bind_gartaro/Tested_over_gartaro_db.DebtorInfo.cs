/*
 * Looks up one debtor by INN in the Deptor table and maps that row into a debtor.info object.
 * Address parts are joined into strings and the birth date is formatted as text. The query runs
 * through the class's m_connection field.
 */
using System;
using System.Data.SqlTypes;
using System.Data.SqlClient;
using System.Xml.Serialization;
using System.Transactions;
using log4net;

using SCS = System.Configuration;

using valvinia.mod.alravio.bind_ama;

namespace valvinia.mod.alravio.bind_gartaro
{
public partial class Tested_over_gartaro_db : MarshalByRefObject, valvinia.mod.alravio.bind_ama.IМетоды, IDisposable, IМетоды_работы_с_фотографиями
{
    public valvinia.mod.alravio.debtor.info получить_информацию_о_должнике(string ИНН_должника)
    {
        var sql_query = @"select 
                 d.last_name, d.first_name, d.middle_name,
                 d.name, d.fullname,
                 d.phone, d.celphone, d.fax, d.email, d.snils,
                 d.post_index, d.region1, d.city, d.a_address,
                 d.post_index2, d.region2, d.city2, d.a_address2,
                 d.date_birth, d.place_birth
            from Deptor as d
            where d.inn=@deptor_inn
            ;";
        // The INN goes in as the @deptor_inn parameter through an anonymous object rather than
        // being spliced into the SQL text.
        var d_rows=m_connection.execute_query(sql_query, new {deptor_inn = ИНН_должника});
        // Exactly one row is required; zero or several matches for the INN throw, with the count
        // and INN in the message.
        if(1!=d_rows.Count)
        { throw new Exception(string.Format("found {0} Deptor rows for inn={1}", d_rows.Count, ИНН_должника)); }
        dynamic d=d_rows[0];
        // The second address column set feeds the postal address and the first feeds the
        // registration address; Trim removes only comma characters at either end, not spaces.
        var rt = new debtor.info
             { фамилия=d.last_name
              ,имя=d.first_name 
              ,отчество=d.middle_name
              ,наименование=d.name 
              ,полное_наименование=d.fullname
              ,СНИЛС=d.snils
              ,номер_телефона=d.phone
              ,номер_мобильного_телефона=d.celphone
              ,номер_факса=d.fax
              ,email=d.email
              ,почтовый_адрес=string.Format("{0}, {1}, {2}, {3}", d.post_index2, d.region2, d.city2, d.a_address2).Trim(new char[]{','})
              ,адрес_регистрации=string.Format("{0}, {1}, {2}, {3}", d.post_index, d.region1, d.city, d.a_address).Trim(new char[]{','})
              ,дата_рождения=d.date_birth!=null?d.date_birth.ToString("yyyy-MM-dd"):null
              ,место_рождения=d.place_birth
              };
        return rt;
    }
}
}
