/*
 * Drives the posting of one stored statement into the host. bextract_process loads the statement
 * with its debtor and stamps TimeProcessingStart. It then runs the modal posting through the
 * модальный_учёт_банковской_выписки delegate and sets or clears TimeProcessingFinish from the
 * host's answer. bextract_unprocessed and bextract_processed set the same columns by hand.
 * Together with bextract_to_process these timestamps define three states: start null is not
 * started, start set with finish null is in progress, and finish set is posted.
 */
using System;
using b=valvinia.bend;
using ARM = valvinia.rmyf;
using mod_rmyf=valvinia.mod.rmyf;

namespace valvinia.rmyf {


    
    public partial class Backend {

        /// <summary>
        /// Метод для запуска модального учёта банковской выписки в LORDATEC.
        /// 
        /// Параметры:
        /// - счёт по которому получена выписка.
        /// - с_даты и по_дату периода выписки.
        /// - текст_банковской_выписки.
        /// </summary>
        public System.Func<mod_rmyf.select2.baccount.Item,string,string,string, mod_rmyf.Результат_учёта_банковской_выписки> модальный_учёт_банковской_выписки {private get;set;}

        public ARM.bextract.process.Response bextract_process(ARM.bextract.Args args) {
            var id_BExtract=args.id_BExtract;
            var rows=execute_query($@"select
                be.id_BExtract as {e("id_BExtract")}
                , {dt_format("DateStart", "dd.mm.yyyy")} as {e("С_даты")}
                , {dt_format("DateFinish", "dd.mm.yyyy")} as {e("По_дату")}
                , be.AccountNumber as {e("Номер_счёта")}
                , {concat("d.LastName", "' '", "d.FirstName", "' '", "d.MiddleName")} as {e("Должник")}
                , d.id_ama_Debtor as {e("id_ama_Debtor")}
                , be.Body as {e("Body")}
                , be.Body_bytes as {e("Body_bytes")}
            from rmyf_bextract as be
            inner join rmyf_debtor as d on d.id_Debtor=be.id_Debtor
            where be.id_BExtract=@id_BExtract"
            ,new {id_BExtract=id_BExtract});
            // The inner join means a statement without its debtor row, like an unknown id, gives
            // zero rows and throws.
            if(1!=rows.Count) throw new Exception($"found {rows.Count} rows for id_BExtract={id_BExtract}");
            var row=rows[0];
            
            var now=sql_now();
            // The start mark is written before the modal call, so the row already counts as in
            // progress if the call throws. iif keeps an earlier start time when a statement is
            // opened again.
            var cnt=execute_query_get_affected_rows($@"update rmyf_bextract 
            set TimeProcessingStart= {iif("TimeProcessingStart is null","@now1","TimeProcessingStart")}, TimeLastChange=@now2 
            where id_BExtract=@id_BExtract",new {now1=now,now2=now,id_BExtract=id_BExtract});
            if(1!=cnt) throw new Exception($"affected {cnt} rows when update bextract for id_BExtract={id_BExtract}");

            string текст_выписки = bextract.row.текст_выписки(row);
            // Only the debtor id is filled in the account item; it is id_ama_Debtor formatted with
            // the "B" format string. The period goes as the dd.mm.yyyy strings selected above.
            mod_rmyf.Результат_учёта_банковской_выписки select_response=модальный_учёт_банковской_выписки(
                new mod_rmyf.select2.baccount.Item{
                    должник=new mod_rmyf.select2.Item{
                        id=row.id_ama_Debtor.ToString("B")
                    }
                }
                ,row.С_даты,row.По_дату
                ,текст_выписки
            );
            var response= new ARM.bextract.process.Response();
            response.ok=select_response.ok;
            response.message=select_response.message;
            response.Отметить_как_учтённую=select_response.Отметить_как_учтённую;
            response.Перейти_к_следующей_выписке=select_response.Перейти_к_следующей_выписке;

            now=sql_now();
            // TimeProcessingFinish is set only when the host asks to mark the statement as posted.
            // Otherwise it is written as null, which also clears an earlier finish mark and leaves
            // the row in progress.
            update_row_get_affected_rows("rmyf_bextract",new {
                TimeProcessingFinish=response.Отметить_как_учтённую ? now : null
                ,TimeLastChange=now
            },new {id_BExtract=id_BExtract});

            return response;
            
        }

        /// <summary>
        /// Снять отметку об учёте выписки.
        /// </summary>
        public b.Response bextract_unprocessed(rmyf.bextract.Args args) {
            var now=sql_now();
            // TimeProcessingStart is kept, so the row goes back to the in-progress branch of
            // bextract_to_process.
            var cnt=execute_query_get_affected_rows(@"update rmyf_bextract set 
                    TimeProcessingFinish=null, TimeLastChange=@TimeLastChange
                where id_BExtract=@id_BExtract;",new {TimeLastChange=now,id_BExtract=args.id_BExtract});
            if(1!=cnt) throw new Exception($"affected {cnt} rows when unprocess bextract for id_BExtract={args.id_BExtract}");
            return b.Response.create_ok();
        }


        /// <summary>
        /// Отметить выписку как учтённую.
        /// </summary>
        public b.Response bextract_processed(rmyf.bextract.Args args) {
            var now=sql_now();
            // Also fills TimeProcessingStart when the statement was never opened, so a row marked
            // here always has both timestamps.
            var cnt=execute_query_get_affected_rows(@"update rmyf_bextract set 
                    TimeProcessingFinish=@TimeProcessingFinish, TimeLastChange=@TimeLastChange
                    , TimeProcessingStart= "+iif("TimeProcessingStart is null","@now","TimeProcessingStart")+@"
                where id_BExtract=@id_BExtract;",new {TimeProcessingFinish=now,TimeLastChange=now,now=now,id_BExtract=args.id_BExtract});
            if(1!=cnt) throw new Exception($"affected {cnt} rows when processed bextract for id_BExtract={args.id_BExtract}");
            return b.Response.create_ok();
        }


    }
}
