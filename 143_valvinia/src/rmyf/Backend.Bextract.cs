/*
 * Keeps the rmyf_bextract table of ordered bank statements. It lists rows for a jqGrid, reads one
 * statement with its manager and debtor, stores new orders and picks the next statement to post.
 * bextract_store_request turns the request into a host-side order through заказ and gets one
 * parameter set per account back from the host methods. It then upserts debtors and managers by
 * INN in batches of 100 and inserts one row per account with its period. Rows inserted here have
 * no TimeRequested, which is the condition the sync methods use to find rows still to be ordered.
 * bextract_to_process only considers rows whose Body or Body_bytes is filled.
 */
using System;
using System.Linq;
using System.Collections.Generic;

using valvinia.mod;
using b=valvinia.bend;
using rmyf = valvinia.rmyf;


namespace valvinia.rmyf {
    public partial class Backend {

        /// <summary>
        /// Grid spec given as a lambda over spec. Each alias names a grid column. Every date column
        /// is passed through dt_format with a dd.mm.yyyy or dd.mm.yyyy hh:nn pattern.
        /// </summary>
        public static b.jqgrid.LazySpec _bextract_jqgrid=new b.jqgrid.LazySpec(spec => {
            // Должник joins the last name with the first letters of the first and middle names;
            // for example LastName X, FirstName Yuri, MiddleName Zoya gives "X Y.Z.". d.LastName
            // is given as a second expression alongside it. Ошибка is the boolean (ErrorMessage is
            // not null), so the grid gets a flag rather than the message text.
            spec.fields=new List<b.jqgrid.Spec.Field>{
                 b.jqgrid.Spec.field_table("id_BExtract","be")
                ,b.jqgrid.Spec.alias_table_expr("Должник","d",latrs=>latrs.concat(
                     "d.LastName","' '","left(d.FirstName,1)","'.'","left(d.MiddleName,1)","'.'"
                )
                    ,"d.LastName"
                )
                ,b.jqgrid.Spec.alias_table_field("ИНН", "d", "INN")
                ,b.jqgrid.Spec.alias_table_field("ОГРН", "d", "OGRN")
                ,b.jqgrid.Spec.alias_table_field("СНИЛС", "d", "SNILS")

                ,b.jqgrid.Spec.alias_table_field("Номер_счёта","be","AccountNumber")
                ,b.jqgrid.Spec.alias_table_expr("С_даты","be",latrs=>latrs.dt_format("DateStart","dd.mm.yyyy"))
                ,b.jqgrid.Spec.alias_table_expr("По_дату" ,"be",latrs=>latrs.dt_format("DateFinish","dd.mm.yyyy"))
                ,b.jqgrid.Spec.alias_table_expr("Сохранено","be",latrs=>latrs.dt_format("TimeCreated","dd.mm.yyyy hh:nn"))
                ,b.jqgrid.Spec.alias_table_expr("Обновлено","be",latrs=>latrs.dt_format("TimeUpdated","dd.mm.yyyy hh:nn"))
                ,b.jqgrid.Spec.alias_table_expr("Запрошено","be",latrs=>latrs.dt_format("TimeRequested","dd.mm.yyyy hh:nn"))
                ,b.jqgrid.Spec.alias_table_expr("Получено","be",latrs=>latrs.dt_format("TimeReceived","dd.mm.yyyy hh:nn"))
                ,b.jqgrid.Spec.alias_table_expr("Завершено","be",latrs=>latrs.dt_format("TimeMarkedAsReceived","dd.mm.yyyy hh:nn"))
                ,b.jqgrid.Spec.alias_table_expr("Ошибка","be","(ErrorMessage is not null)")
                ,b.jqgrid.Spec.alias_table_expr("Учёт_начат","be",latrs=>latrs.dt_format("TimeProcessingStart","dd.mm.yyyy hh:nn"))
                ,b.jqgrid.Spec.alias_table_expr("Учтено","be",latrs=>latrs.dt_format("TimeProcessingFinish","dd.mm.yyyy hh:nn"))
            };
            // The left join keeps statement rows whose debtor row is missing; their debtor columns
            // are empty. bextract_get uses inner joins, so such a row would not be found there.
            spec.from_tables=new List<b.jqgrid.Spec.From_table>{
                 b.jqgrid.Spec.from("be","rmyf_bextract")
                ,b.jqgrid.Spec.left_join("d","rmyf_debtor","id_Debtor","be")
            };
            // Most recently changed first; id_BExtract desc orders rows that share a
            // TimeLastChange.
            spec.default_order= " TimeLastChange desc, id_BExtract desc ";
        });



        /// <summary>
        /// Получить выписку по id_BExtract.
        /// </summary>
        public rmyf.bextract.get.Response bextract_get(rmyf.bextract.Args args) {
            // Inner joins to both rmyf_manager and rmyf_debtor: a statement whose manager or
            // debtor row is gone yields no row, and the count check below throws. id_External
            // comes back under the plain alias id. The time patterns here include seconds, unlike
            // the grid's. Both Body and Body_bytes are returned.
            var txt=@"select
                be.id_BExtract as "+e("id_BExtract")+@"
                ,be.id_External as id
                ,m.LastName as "+e("m_LastName")+@", m.FirstName as "+e("m_FirstName")+@", m.MiddleName as "+e("m_MiddleName")+@"
                ,m.INN as "+e("m_INN")+@"
                ,d.LastName as "+e("d_LastName")+@", d.FirstName as "+e("d_FirstName")+@", d.MiddleName as "+e("d_MiddleName")+@"
                ,d.INN as "+e("d_INN")+", d.SNILS as "+e("d_SNILS")+", d.OGRN as "+e("d_OGRN")+@"

                ,be.AccountNumber as "+e("Номер_счёта")+@"
                , "+dt_format("be.DateStart","dd.mm.yyyy")+@" as "+e("DateStart")+@"
                , "+dt_format("be.DateFinish","dd.mm.yyyy")+@" as "+e("DateFinish")+@"

                , "+dt_format("be.TimeCreated","dd.mm.yyyy hh:nn:ss")+@" as "+e("Сохранено")+@"
                , "+dt_format("be.TimeLastChange","dd.mm.yyyy hh:nn:ss")+@" as "+e("Изменено")+@"
                , "+dt_format("be.TimeUpdated","dd.mm.yyyy hh:nn:ss")+@" as "+e("Обновлено")+@"
                , "+dt_format("be.TimeRequested","dd.mm.yyyy hh:nn:ss")+@" as "+e("Запрошено")+@"
                , "+dt_format("be.TimeReceived","dd.mm.yyyy hh:nn:ss")+@" as "+e("Получено")+@"
                , "+dt_format("be.TimeMarkedAsReceived","dd.mm.yyyy hh:nn:ss")+@" as "+e("Завершено")+@"
                , "+dt_format("be.TimeProcessingStart","dd.mm.yyyy hh:nn:ss")+@" as "+e("Учёт_начат")+@"
                , "+dt_format("be.TimeProcessingFinish","dd.mm.yyyy hh:nn:ss")+@" as "+e("Учтено")+@"

                ,be.ErrorMessage as "+e("Ошибка")+@"
                ,be.Body as "+e("Body")+@"
                ,be.Body_bytes as "+e("Body_bytes")+@"

            from (rmyf_bextract as be
            inner join rmyf_manager as m on m.id_Manager=be.id_Manager)
            inner join rmyf_debtor as d on d.id_Debtor=be.id_Debtor
            where be.id_BExtract=@id_BExtract";
            var id_BExtract=args.id_BExtract;
            var t_row=execute_query<rmyf.bextract.get.Response>(txt,new {id_BExtract=id_BExtract});
            // An unknown id (zero rows) and an ambiguous one both throw instead of returning an
            // empty response.
            if(1!=t_row.Count) throw new Exception($"found {t_row.Count} rows for id_BExtract={id_BExtract}");
            return t_row[0];
        }

        /// <summary>
        /// Hands the spec and the grid's request args to the shared jqgrid helper, with this
        /// backend passed as the first argument.
        /// </summary>
        public b.jqgrid.Response bextract_jqgrid(b.jqgrid.Args parameters) {
            return b.jqgrid.Helper.prepare_response_for_jqgrid(this,
                _bextract_jqgrid.spec(),
                parameters
            );
        }



        /// <summary>Сохранить заказ выписок.</summary>
        public b.Response bextract_store_request(rmyf.bextract.store.Req req) {
            // The host methods expand the order into one parameter set per account. A null or
            // empty result stores nothing, and the method still reports ok.
            var baccaunts = m_methods_from_ama.подготовить_параметры_выписок(заказ(req));
            if(null!=baccaunts && 0<baccaunts.Count) {
                // обновить информацию о должниках и id_ama_Debtor должников
                var by_id_Debtor=актуализировать_должников(baccaunts);

                // обновить информацию об аукционных управляющих и id_ama_Manager АУ
                var by_id_Manager=актуализировать_АУ(baccaunts);

                // All stored periods are SQL dates. By default a period ends today. The
                // one-month-back date is computed once for use by every account.
                var dtNow= b.safe.DateTime.Now;
                var dtLastMonth=dtNow.AddMonths(-1);
                var dbDateLastMonth = sql_date(dtLastMonth);
                object dbFromDate=null;
                var dbToDate=sql_date(dtNow);

                // Any choice other than "since the last statement" applies the dates typed into
                // the request to every account. DateTime.Parse reads them with the current culture
                // and throws on text it cannot parse.
                if("с_даты_последней_выписки_по_настоящее_время"!=req.За_период) {
                    var d = req.выбранный_период;
                    dbFromDate = sql_date(DateTime.Parse(d.с_даты));
                    dbToDate = sql_date(DateTime.Parse(d.по_дату));
                }

                var dbnow= sql_date(dtNow);

                // With an explicit period dbFromDate is set and reused as is; otherwise each
                // account derives its own start below.
                foreach(var params_of_account in baccaunts) {
                    var dbDateStart=dbFromDate;
                    if(null==dbDateStart) {
                        // 1.10.1 Интеграция с функцией «Расчетный счет должника» LORDATEC
                        // Если заказ выписок осуществляется за период c даты последнего заказа по настоящее время
                        var dss=execute_query($@"select max(be.DateFinish) as {e("max_DateFinish")}
                            from rmyf_bextract as be where be.AccountNumber=@anum"
                        ,new {anum=params_of_account.Номер_расчётного_счёта});
                        // max() over an account with no rows still yields one row holding null, so
                        // exactly one row is expected here.
                        if(1!=dss.Count) throw new Exception($"found {dss.Count} rmyf_bextract with AccountNumber={params_of_account.Номер_расчётного_счёта}");
                        var ds=dss[0];
                        if(null!=ds.max_DateFinish) {
                            // The new period starts on the previous statement's DateFinish itself,
                            // so that day is covered twice. For example, if the latest stored row
                            // for the account ends on day N, the new order runs from day N to
                            // today.
                            dbDateStart = sql_date(ds.max_DateFinish);
                        }else {
                            // Если его нет в в истории заказов, то следует заказывать выписку за последний месяц.
                            dbDateStart = dbDateLastMonth;
                        }
                    }

                    // id_Debtor and id_Manager are looked up in the INN maps built above, so each
                    // account's debtor and manager INN must be among the upserted ones. The row
                    // gets only creation times; TimeRequested stays null until сохранить in the
                    // sync code stamps it.
                    insert_row_get_last_insert_id("rmyf_bextract",new {
                        id_Debtor= by_id_Debtor[params_of_account.Должник.ИНН]
                        ,id_Manager= by_id_Manager[params_of_account.АУ.ИНН]
                        ,AccountNumber=params_of_account.Номер_расчётного_счёта

                        ,TimeCreated=dbnow
                        ,TimeLastChange=dbnow
                        ,DateStart=dbDateStart
                        ,DateFinish=dbToDate

                    });
                }
            }
            return b.Response.create_ok();
        }


        /// <summary>
        /// Collapses the accounts' debtors to one per ama_id, keeping the first one seen, before
        /// the batch upsert. The map returned is keyed by INN, not by ama_id.
        /// </summary>
        Dictionary<string,int> актуализировать_должников(List<mod.rmyf.Параметры_выписки> baccaunts) {
            var debtors=new Dictionary<string,IДолжник>();
            foreach(var pb in baccaunts) {
                var Debtor=pb.Должник;
                var key=Debtor.ama_id;
                if(!debtors.ContainsKey(key))
                    debtors.Add(key,Debtor);
            }
            return актуализировать_должников(debtors.Values);
        }

        /// <summary>
        /// Same de-duplication for managers: one IАУ per ama_id, first occurrence kept.
        /// </summary>
        Dictionary<string,int> актуализировать_АУ(List<mod.rmyf.Параметры_выписки> baccaunts) {
            var managers=new Dictionary<string,IАУ>();
            foreach(var pb in baccaunts) {
                var Debtor=pb.АУ;
                var key=Debtor.ama_id;
                if(!managers.ContainsKey(key))
                    managers.Add(key,Debtor);
            }
            return актуализировать_АУ(managers.Values);
        }


        /// <summary>
        /// Feeds debtors to the batch routine 100 at a time so each IN list stays bounded; for
        /// example, 250 debtors run as batches of 100, 100 and 50. All batches fill the one INN map
        /// that is returned.
        /// </summary>
        Dictionary<string, int> актуализировать_должников(ICollection<IДолжник> должники) {
            var id_Debtor_by_INN=new Dictionary<string,int>();

            var порция=new List<IДолжник>();
            var max=100;
            foreach(var Должник in должники){
                порция.Add(Должник);
                if(max==порция.Count) {
                    актуализировать_порцию_должников(порция,id_Debtor_by_INN);
                    порция.Clear();
                }
            }
            if(порция.Count>0)
                актуализировать_порцию_должников(порция,id_Debtor_by_INN);
            return id_Debtor_by_INN;
        }

        /// <summary>
        /// Per batch, one select finds which INNs already exist. Those rows are updated and the
        /// rest inserted. Each new id is added to the map, so a later debtor with the same INN in
        /// this batch is updated instead of inserted again.
        /// </summary>
        void актуализировать_порцию_должников(ICollection<IДолжник> порция,Dictionary<string, int> id_Debtor_by_INN) {
            var txtExisted=$@"select id_Debtor as {e("id_Debtor")}, INN as {e("INN")}
            from rmyf_debtor where {in_list("INN",порция.Select(d=> d.ИНН))}";
            var debtors_existed=execute_query(txtExisted,null);
            foreach(var row in debtors_existed) {
                id_Debtor_by_INN.Add(row.INN,row.id_Debtor);
            }
            foreach(var d in порция) {
                // The same column set serves both update and insert, so the stored debtor,
                // including id_ama_Debtor, always follows the host data.
                dynamic row=new {
                    id_ama_Debtor=d.ama_id,
                    LastName=d.фамилия,
                    FirstName=d.имя,
                    MiddleName=d.отчество,
                    INN=d.ИНН,
                    OGRN=d.ОГРН,
                    SNILS=d.СНИЛС
                };
                int id_Debtor;
                if(id_Debtor_by_INN.TryGetValue(d.ИНН,out id_Debtor)) {
                    update_row_get_affected_rows("rmyf_debtor",row, new {id_Debtor=id_Debtor});
                }else {
                    id_Debtor=insert_row_get_last_insert_id("rmyf_debtor",row);
                    id_Debtor_by_INN.Add(d.ИНН,id_Debtor);
                }
            }
        }

        /// <summary>
        /// Manager batching has the same shape as the debtor version: 100 per batch, one INN map
        /// for the whole list.
        /// </summary>
        Dictionary<string,int> актуализировать_АУ(ICollection<IАУ> список_ау) {
            var id_Manager_by_INN=new Dictionary<string,int>();

            var порция=new List<IАУ>();
            var max=100;
            foreach(var ау in список_ау){
                порция.Add(ау);
                if(max==порция.Count) {
                    актуализировать_порцию_АУ(порция,id_Manager_by_INN);
                    порция.Clear();
                }
            }
            if(порция.Count>0)
                актуализировать_порцию_АУ(порция,id_Manager_by_INN);
            return id_Manager_by_INN;
        }

        /// <summary>
        /// Upsert of one manager batch keyed by INN: existing managers are updated, new ones
        /// inserted and added to the map. Managers store no OGRN or SNILS.
        /// </summary>
        void актуализировать_порцию_АУ(ICollection<IАУ> порция,Dictionary<string,int> id_Manager_by_INN) {
            var txtExisted=$@"select id_Manager as {e("id_Manager")}, INN as {e("INN")}
            from rmyf_manager where {in_list("INN",порция.Select(d=> d.ИНН))}";
            var managers_existed=execute_query(txtExisted,null);
            foreach(var row in managers_existed) {
                id_Manager_by_INN.Add(row.INN,row.id_Manager);
            }
            foreach(var ау in порция) {
                dynamic row=new {
                    id_ama_Manager=ау.ama_id,
                    LastName=ау.фамилия,
                    FirstName=ау.имя,
                    MiddleName=ау.отчество,
                    INN=ау.ИНН
                };
                int id_Manager;
                if(id_Manager_by_INN.TryGetValue(ау.ИНН,out id_Manager)) {
                    update_row_get_affected_rows("rmyf_manager",row, new {id_Manager=id_Manager});
                }else {
                    id_Manager=insert_row_get_last_insert_id("rmyf_manager",row);
                    id_Manager_by_INN.Add(ау.ИНН,id_Manager);
                }
            }
        }


        /// <summary>
        /// Converts the request's string choices into the host's enums. Each switch accepts only
        /// its listed values and throws on anything else, null included. The selected procedure and
        /// account are copied only when present.
        /// </summary>
        mod.rmyf.Заказ_выписок заказ(rmyf.bextract.store.Req req) {
            var ret=new mod.rmyf.Заказ_выписок();
            switch(req.В_процедуре){
                case "текущей":
                    ret.В_процедуре = mod.rmyf.В_процедуре.текущей;
                    break;
                case "всех_активных":
                    ret.В_процедуре = mod.rmyf.В_процедуре.всех_активных;
                    break;
                case "выбранной":
                    ret.В_процедуре = mod.rmyf.В_процедуре.выбранной;
                    break;
                default:
                    throw new Exception("unexpected В_процедуре:"+req.В_процедуре);
            }
            ret.выбранная_процедура = null == req.выбранная_процедура ? null : new mod.rmyf.select2.Item{id=req.выбранная_процедура.id, text=req.выбранная_процедура.text };
            switch(req.По_счетам){
                case "всем_основным":
                    ret.По_счетам = mod.rmyf.По_счетам.всем_основным;
                    break;
                case "выбранному":
                    ret.По_счетам = mod.rmyf.По_счетам.выбранному;
                    break;
                default:
                    throw new Exception("unexpected По_счетам:"+req.По_счетам);
            }
            ret.выбранный_счёт = null == req.выбранный_счёт ? null : new mod.rmyf.select2.Item {id=req.выбранный_счёт.id, text=req.выбранный_счёт.text };
            switch(req.За_период) {
                case "с_даты_последней_выписки_по_настоящее_время":
                    ret.За_период=mod.rmyf.За_период.с_даты_последней_выписки_по_настоящее_время;
                    break;
                case "выбранный":
                    ret.За_период=mod.rmyf.За_период.выбранный;
                    break;
                default:
                    throw new Exception("unexpected За_период:"+req.За_период);
            }
            // The period dates are copied whatever За_период says, so выбранный_период must be
            // present in every request.
            ret.с_даты=req.выбранный_период.с_даты;
            ret.по_дату=req.выбранный_период.по_дату;
            return ret;
        }



        /// <summary>
        /// Отдать незавершённую ни разу выписку или последнюю просмотренную
        /// </summary>
        public object bextract_to_process() {
            // top1 and limit1 are filled for a count of 1. top1 goes right after select and limit1
            // after order by in each branch, so each branch asks for a single row.
            string top1,limit1;
            top_limit(1,out top1,out limit1);
            // First branch: the never-started statement with the earliest TimeReceived. Second
            // branch: the started but unfinished one with the oldest TimeLastChange. Both need a
            // stored body, so the union returns zero, one or two rows.
            var txt=$@"
                (
                    select {top1}
                        id_BExtract as {e("id_BExtract")} 
                        ,TimeProcessingStart as {e("TimeProcessingStart")} 
                    from rmyf_bextract 
                    where (Body is not null or Body_bytes is not null)
                    and TimeProcessingStart is null
                    order by TimeReceived, id_BExtract desc {limit1}
                )
                union
                (
                    select {top1}
                        id_BExtract as {e("id_BExtract")} 
                        ,TimeProcessingStart as {e("TimeProcessingStart")} 
                    from rmyf_bextract 
                    where (Body is not null or Body_bytes is not null)
                    and TimeProcessingStart is not null
                    and TimeProcessingFinish is null
                    order by TimeLastChange, id_BExtract desc {limit1}
                )
                ;"
            ;
            var resp=execute_query(txt,null);
            var ret=b.Response.create_dynamic_ok();
            foreach(var r in resp) {
                // A null TimeProcessingStart identifies the first branch's row, which is returned
                // as id_BExtract. The started one is returned as id_BExtract_started. Each stays
                // unset when its branch found nothing.
                if(null==r.TimeProcessingStart) {
                    ret.id_BExtract=r.id_BExtract;
                }else {
                    ret.id_BExtract_started=r.id_BExtract;
                }
            }
            return ret;
        }



}}
