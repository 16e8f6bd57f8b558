/*
 * Builds a publication model for one manager procedure by reading a single joined database row and
 * mapping its columns into debtor, manager and applicant sections. The procedure id is parsed as a
 * Guid and used as the query parameter, and the query must return exactly one row. The class's
 * helpers GetDeptorType, GetDeptorCategory, GetDate and GetMpType convert raw column values. The
 * header provider field builds the content from the procedure and procedure-type ids.
 */
using System ;
using System . Collections . Generic ;
using System . Linq ;
using System . Text ;
using System . Threading . Tasks ;
using valvinia . db ;

using valvinia . mod . soldebex . bind_gartaro ;

namespace valvinia . soldebex . test . bind {
public partial class Tested_over_gartaro_db : System . MarshalByRefObject , IМетоды , valvinia . mod . bind_gartaro . IГенератор_документов , System . IDisposable {

/// <summary>
/// section_id is only used in the error message, and ptype is copied into publication_type_id.
/// </summary>
public torlavan . models . Publication GetPublication ( string procedure_id , string section_id , string ptype ) {
// Asks for a limit of 1. The resulting top and limit text are spliced into the query, one right
// after select and one after the order by clause.
d.top_limit (
1 ,
out var top ,
out var limit
) ;

// Parsing happens before any query runs, so malformed or null input throws here without touching
// the database.
var pk = Guid.Parse (
procedure_id
) ;

// Only the contact join is left, so a procedure with no contact still yields a row with null court
// columns. A missing debtor, manager or procedure-list row drops the row entirely. The parameter
// name comes from nameof, so it matches the anonymous object property below.
var SQL_request = $@"
            select {top}
                mp.verdict_id as verdict_id,
                m.inn as manager_inn,
                m.snils as manager_snils,
                m.manager_id as manager_id,
                mp.is_iomanager as is_iomanager,
                mp.assigned_manager_date as assigned_manager_date,
                mp.assigned_manager_resolute as au_motivation_date,
                mp.manproc_id as procedure_id,
                mp.procedure_id as procedure_type_id,
                m.firstname as manager_firstname,
                m.lastname as manager_lastname,
                m.middlename as manager_middlename,
                m.phone as manager_phone,
                m.a_address as manager_address,
                m.email as manager_email,
                m.sro_inn as manager_sro_inn,
                m.elrolor_regnum as manager_elrolor_regnum,
                d.category as deptor_category,
                d.name as deptor_name,
                d.fullname as deptor_full_name,
                d.date_birth as birth_date,
                d.place_birth as birth_place,
                d.inn as deptor_inn,
                d.ogrn as deptor_ogrn,
                d.snils as deptor_snils,
                d.kpp as deptor_kpp,
                d.post_index as deptor_post_index1,
                d.region1 as deptor_region1,
                d.city as deptor_city1,
                d.a_address as deptor_address1,
                c.lastname as court_name,
                c.shortname as court_short_name,
                c.post_index as court_post_index,
                c.region1 as court_region,
                c.city as court_city,
                c.a_address as court_address,
                p.shortname as procedure_short_name
            from
                (((ManagerProcedure mp 
                inner join Deptor d ON d.deptor_id = mp.deptor_id)
                left join Contact c ON c.contact_id = mp.contact_id)
                inner join Manager m on m.manager_id = mp.manager_id)
                inner join ProcedureList p ON p.procedure_id = mp.procedure_id
            where
                mp.manproc_id = @{nameof ( procedure_id ) }
            order by
                mp.procedure_start desc {limit}
            ;";

var rows = c.execute_query (
SQL_request ,
new {
procedure_id = pk
}
) ;
// An unknown id gives "found 0 ManagerProcedure rows…". Several rows surviving the limit also
// throw rather than taking the first.
if ( rows. Count != 1 ) {
throw new Exception (
$"found {rows.Count} ManagerProcedure rows for procedure_id={procedure_id}, section_id={section_id}"
) ;
}

// Columns are read dynamically, so a misspelled alias fails only at runtime.
dynamic o = rows [ 0 ] ;

// The debtor address joins only non-blank parts with ", ". For example, a null region, city "X"
// and address "Y" give "X, Y". The header ids pass through ToString and Guid.Parse, so the columns
// may hold either Guid or text values.
var rt = new torlavan . models . Publication {
from = @"pau" ,
case_number = o.verdict_id ,
content = _kommersantHeaderProvider.GetHeader (
Guid.Parse (
o.procedure_id . ToString ()
) ,
Guid.Parse (
o.procedure_type_id . ToString ()
)
) ,
publication_type_id = ptype ,

raw_data = new torlavan . models . PublicationData {

debtor =
new torlavan . models . Debtor {
type =
GetDeptorType (
o.deptor_category
) ,
case_number =
o.verdict_id ,
court_name =
o.court_name ,
debtor_type =
GetDeptorType (
o.deptor_category
) ,
debtor_opf =
null ,
debtor_name =
o.deptor_name ,
debtor_name_full =
o.deptor_full_name ,
birth_date =
GetDate (
o.birth_date
) ,
birth_place =
o.birth_place ,
debtor_inn =
o.deptor_inn ,
debtor_snils =
o.deptor_snils ,
debtor_ogrn =
o.deptor_ogrn ,
debtor_kpp =
o.deptor_kpp ,
debtor_address =
string . Join (
", " ,
new object [] { o.deptor_region1 , o.deptor_city1 , o.deptor_address1 }
. Select ( x => x?.ToString () )
. Where ( x => ! string . IsNullOrWhiteSpace ( x ) )
) ,
debtor_post_index =
o.deptor_post_index1 ,
debtor_category =
GetDeptorCategory (
o.deptor_category ,
o.procedure_short_name
) ,
au_is_io =
o.is_iomanager ,
au_assign_date =
GetDate (
o.assigned_manager_date
) ,
au_motivation_date =
GetDate (
o.au_motivation_date
) ,
procedure_type_id =
GetMpType (
o.procedure_short_name
)
} ,

au =
new torlavan . models . Manager {
firstname =
o.manager_firstname ,
lastname =
o.manager_lastname ,
middlename =
o.manager_middlename ,
efrsb_number =
o.manager_elrolor_regnum ,
inn =
o.manager_inn ,
snils =
o.manager_snils ,
phone =
o.manager_phone ,
address =
o.manager_address ,
email =
o.manager_email ,
sro =
new torlavan . models . Sro {
inn = o.manager_sro_inn
}
} ,

applicant =
new torlavan . models . Applicant {
type =
468 ,
pay_documents_for =
63 ,
pay_documents_send =
64 ,
phone =
string . Empty ,
comment =
string . Empty
}
}
} ;

return rt ;
}
}
}
