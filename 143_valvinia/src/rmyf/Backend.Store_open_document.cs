/*
 * Stores an HTML statement document in the host as a generated document of the statement's
 * procedure. The statement row supplies the manager and the debtor. These are rebuilt as a
 * mod.Процедура with host ids taken from id_ama_Manager and id_ama_Debtor. The HTML is then handed
 * to учесть_сгенерированный_документ with a fixed relative path and to_open set.
 */
using System;
using ARM = valvinia.rmyf;
using b = valvinia.bend;
using ё = System.Char;
using ы = System.Int32;
using э = System.Boolean;
using х = System.String;


namespace valvinia.rmyf
{


    public partial class Backend
    {
        #region 1.10 Интеграция с функцией «Расчетный счет должника» LORDATEC
        /// <summary>
        /// 1.10.2	Сохранение и регистрация выписки, предназначенной для открытия на веб-портале или печати
        /// </summary>
        public b.Response store_open_document(ARM.bextract.Args args,х html_body)
        {
            var rows = execute_query($@"select
                 m.LastName as {e("m_LastName")}, m.FirstName as {e("m_FirstName")}, m.MiddleName as {e("m_MiddleName")}
                ,m.INN as {e("m_INN")}, m.id_ama_Manager as {e("id_ama_Manager")}
                ,d.LastName as {e("d_LastName")}, d.FirstName as {e("d_FirstName")}, d.MiddleName as {e("d_MiddleName")}
                ,d.INN as {e("d_INN")}, d.SNILS as {e("d_SNILS")}, d.OGRN as {e("d_OGRN")}
                ,d.id_ama_Debtor as {e("id_ama_Debtor")}

            from (rmyf_bextract as be
            inner join rmyf_manager as m on m.id_Manager=be.id_Manager)
            inner join rmyf_debtor as d on d.id_Debtor=be.id_Debtor
            where be.id_BExtract=@id_BExtract", new {id_BExtract=args.id_BExtract});
            // Inner joins: a statement without its manager or debtor row gives zero rows and
            // throws, as does an unknown id.
            if (1 != rows.Count) throw new Exception($"found {rows.Count} rows for id_BExtract={args.id_BExtract}");
            var row = rows[0];

            // The debtor is always sent as a natural person; no party type is derived from the
            // stored row.
            var процедура = new mod.Процедура{
                АУ = new mod.АУ{
                    ama_id = row.id_ama_Manager.ToString()
                    ,фамилия = row.m_LastName
                    ,имя = row.m_FirstName
                    ,отчество=row.m_MiddleName
                    ,ИНН=row.m_INN
                }
                ,должник=new mod.Должник{
                    ama_id=row.id_ama_Debtor.ToString()
                    ,ИНН=row.d_INN
                    ,ОГРН=row.d_OGRN
                    ,СНИЛС=row.d_SNILS
                    ,тип_лица=mod.Тип_лица.физическое
                    ,фамилия=row.d_LastName
                    ,имя=row.d_FirstName
                    ,отчество=row.d_MiddleName
                }
            };
            // Every statement is registered under this one relative path.
            var rel_path=@"выписки\выписка.doc";
            var to_open=true;
            связь_с_LORDATEC.учесть_сгенерированный_документ(процедура,rel_path,html_body,to_open);



            return b.Response.create_ok();

        }

        #endregion
    }
}
