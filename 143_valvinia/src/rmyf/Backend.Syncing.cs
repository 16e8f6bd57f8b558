/*
 * Exchanges statement orders with the brilevan service and records each step in rmyf_bextract.
 * sync_todo sorts pending rows by stage. sync_order sends unrequested rows for a single manager in
 * one order, sync_update polls one ordered row and stores the statement or an error, and sync_got
 * confirms receipt. The stages are marked in turn by TimeRequested, TimeReceived and
 * TimeMarkedAsReceived, and a non-null ErrorMessage drops a row from sync_todo. Before each call
 * the client's ау is set to the rows' manager, and process_brilevan_client_exception turns client
 * exceptions into failed responses.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using ARM = valvinia.rmyf;

using b=valvinia.bend;
using rmyf = valvinia.rmyf;
using brilevan = valvinia.brilevan;




namespace valvinia.rmyf {

    partial class Backend {

        public ARM.sync.todo.Response sync_todo() {
            var ret = new ARM.sync.todo.Response();

            // Only rows still in the cycle are selected: not yet confirmed as received and without
            // an error. The debtor is shown as last name plus initials.
            var txt=$@"select
                  be.id_BExtract as {e("id_BExtract")}
                , {dt_format("be.DateStart","dd.mm.yyyy")} as {e("С_даты")}
                , {dt_format("be.DateFinish","dd.mm.yyyy")} as {e("По_дату")}
                , be.AccountNumber as {e("Номер_счёта")}
                , {concat("d.LastName","' '","left(d.FirstName,1)","'.'","left(d.MiddleName,1)","'.'")}
                as {e("Должник")}
                , be.TimeRequested as {e("TimeRequested")}
                , be.TimeReceived as {e("TimeReceived")}
                , be.TimeMarkedAsReceived as {e("TimeMarkedAsReceived")}
                , be.id_External as {e("id_External")}
            from rmyf_bextract as be
            inner join rmyf_debtor as d on d.id_Debtor=be.id_Debtor
            where be.TimeMarkedAsReceived is null and be.ErrorMessage is null
            order by be.id_BExtract;";
            var all=execute_query<ARM.sync.row>(txt,null);
            // to_order stays null when there is nothing to order, while to_update and to_got are
            // always lists, possibly empty.
            ret.to_order=null;
            ret.to_update=new List<rmyf.sync.row>();
            ret.to_got=new List<rmyf.sync.row>();
            // The three tests are mutually exclusive: no TimeRequested goes to to_order, requested
            // but not received to to_update, and received to to_got. The TimeMarkedAsReceived test
            // always holds here because the query already excludes marked rows.
            foreach(var row in all){
                if(null==row.TimeRequested) {
                    if(null==ret.to_order)
                        ret.to_order = new List<ARM.sync.row>();
                    ret.to_order.Add(row);
                }
                if(null!=row.TimeRequested && null==row.TimeReceived)
                    ret.to_update.Add(row);
                if(null!=row.TimeReceived && null==row.TimeMarkedAsReceived)
                    ret.to_got.Add(row);
            }
            return ret;
        }

        /// <summary>
        /// Произвести заказ выписок.
        /// </summary>
        public ARM.sync.order.Response sync_order() {
            // Получить список расчётных счетов из таблицы rmyf_bextract на которые не заказывали выписки
            var unordered_list=execute_query<to_order>(to_order.txt_query(this),null);

            // Сформировать запрос из полученного списка счетов
            brilevan.АУ ау=null;
            // Keyed by account number, this map blocks a second order for the same account in one
            // call. It is later used to match the service's answer back to rows.
            var order_list=new Dictionary<string,to_order>(); // по номеру расчётного счёта
            // One debtor order per id_Debtor, each with a single period and a list of accounts.
            var by_id_Debtor=new Dictionary<string,brilevan.Заказ_по_должнику>();
            // ау starts null and is set by the helper from the first row; only rows of that
            // manager are taken.
            var added=Подготовить_заказы_выписок(ref ау,unordered_list,order_list,by_id_Debtor);
            var заказ = new brilevan.Заказ{
                АУ=ау,
                По_должникам=by_id_Debtor.Values.ToList()
            };
            brilevan.На_заказ ответ_на_заказ = null;

            // Передать запрос через brilevan.Client
            m_brilevan_client.ау=ау;
            // A null ret means the call returned normally. A handled client exception yields a
            // failed response and nothing is saved, so the rows stay unrequested for the next
            // call.
            var ret = process_brilevan_client_exception<ARM.sync.order.Response>("заказ выписок", ()=>{
                // запрос заказа на выписки
                ответ_на_заказ = m_brilevan_client.Заказать_выписки(заказ);
            });

            // Получить ответ
            if(null==ret) {
                ret = сохранить_ответ_brilevan(ответ_на_заказ,order_list);
                // Counts the rows left for later calls; for example, 5 unrequested rows of which 2
                // fit this order leave 3.
                ret.осталось_заказать = unordered_list.Count - added;
                ret.messageId=m_brilevan_client.messageId;
            }
            return ret;
        }

        /// <summary>
        /// Runs the client call and returns null when it succeeds. An unfinished authorization
        /// gives ok=false with httpcode -1. A non-OK HTTP status gives its numeric code and a
        /// message with an optional description, and the exception is also reported to the host.
        /// Any other exception propagates.
        /// </summary>
        private T process_brilevan_client_exception<T>(string method_title,System.Action action) where T:ARM.sync.Response,new() {
            T ret=null;
            try {
                action();
            }catch(brilevan.Client.AuthorizationWasNotCompletedException ex) {
                ret = new T {
                    ok=false
                    ,message=ex.Message
                    ,httpcode=-1
                };
            }catch(brilevan.Client.HttpStatusCode_not_OK_Exception ex) {
                // For example, a 401 while ordering gives "сервис brilevan на заказ выписок вернул
                // код 401" followed by the Unauthorized description.
                var msg=$"сервис brilevan на {method_title} вернул код {(int)ex.status}";
                var descr =HttpStatusCodeDescription(ex.status);
                if(!string.IsNullOrEmpty(descr))
                    msg+=descr;
                ret = new T {
                    ok=false
                    ,message=msg
                    ,httpcode=(int)ex.status
                };
                Зарегистрировать_Exception(ex);
            }
            return ret;
        }

        /// <summary>
        /// Only Unauthorized has a description; its text starts with a space so it can be appended
        /// straight after the code. Every other status gives null.
        /// </summary>
        static string HttpStatusCodeDescription(System.Net.HttpStatusCode status){
            switch(status) {
            case System.Net.HttpStatusCode.Unauthorized:
                return " (Unauthorized). Это означает что код авторизации некорректен, можно попробовать авторизоваться снова и указать новый код.";
            default:
                break;
            }
            return null;    
        }
        /// <summary>
        /// Сгруппировать заказы выписок по должникам и аукционным управляющим.
        /// </summary>
        private int Подготовить_заказы_выписок(ref brilevan.АУ ау,List<to_order> заказы_для_передачи,Dictionary<string,to_order> заказы_по_номеру_счёта,Dictionary<string,brilevan.Заказ_по_должнику> заказы_по_id_Debtor) {
            // Walks the unrequested rows in id order and counts those added. Example rows: A
            // (manager 1, debtor 1, account 1, period P), B (manager 2), C (manager 1, debtor 1,
            // account 2, P), D (manager 1, debtor 1, account 3, period Q), E (manager 1, debtor
            // 2). A and C are added and B is skipped. D stops the loop because its period differs,
            // and E waits for a later call, so the result is 2.
            int added = 0;
            foreach(var order in заказы_для_передачи) {
                // The first row fixes the manager; an ау already passed in is kept.
                if(null==ау)
                    ау=order.ау();
                // A repeated account number is skipped, so each account is ordered at most once
                // per call.
                if(ау.ИНН==order.manager_ИНН && !заказы_по_номеру_счёта.ContainsKey(order.Номер_счёта)) {
                    brilevan.Заказ_по_должнику by_debtor;
                    if(заказы_по_id_Debtor.TryGetValue(order.id_Debtor,out by_debtor)) {
                        if(!order.для_того_же_периода_что_и(by_debtor.Период)) {
                            // запрашиваются расчётные счета одного должника, но за разные периоды времени.
                            // такое невозможно. Прерываем заказ расчётных счетов до следующего вызова.
                            break;
                        }
                    }else{
                        // The first row of a debtor fixes that debtor's period for the whole
                        // order.
                        by_debtor = order.заказ_по_должнику();
                        заказы_по_id_Debtor.Add(order.id_Debtor,by_debtor);
                    }
                    by_debtor.Счета.Add(order.счёт());
                    заказы_по_номеру_счёта.Add(order.Номер_счёта,order);
                    added++;
                }
            }
            return added;
        }

        /// <summary>
        /// Matches the service's answer to the sent orders by account number. Ordered accounts
        /// found in the answer are saved and removed from the map. Answered accounts that were
        /// never ordered are reported but not saved. Whatever remains in the map got no answer and
        /// is saved with an error text, so every sent row gets TimeRequested and the passed map
        /// ends up empty.
        /// </summary>
        private ARM.sync.order.Response сохранить_ответ_brilevan(brilevan.На_заказ ответ_на_заказ,Dictionary<string,to_order> заказы_по_номеру_счёта) {
            var ret = new ARM.sync.order.Response();
            ret.счета=new List<rmyf.sync.row_ordered>();
            foreach(var answer in ответ_на_заказ.Счета) {
                to_order order;
                ARM.sync.row_ordered результ_обработки;
                if(!заказы_по_номеру_счёта.TryGetValue(answer.Номер,out order)) {
                    результ_обработки = row_ordered_util.не_заказанный(answer);
                }else{
                    результ_обработки = row_ordered_util.по_заказу(answer,order);
                    сохранить(результ_обработки);
                    заказы_по_номеру_счёта.Remove(answer.Номер);
                }
                ret.счета.Add(результ_обработки);
            }
            var not_used=заказы_по_номеру_счёта.Values;
            foreach(var order in not_used) {
                // нужно зафиксировать ошибку при передаче этого заказа в сервис "myf"
                var unused = new brilevan.На_заказ_по_счёту{ Номер=order.Номер_счёта, ошибка="В полученно из банка ответе отсутствует информация о заказе по даному счёту"};
                // The made-up answer carries only the account number and the error text, and it
                // goes through the same по_заказу and сохранить path as a real one.
                var id_BExtract = row_ordered_util.по_заказу(unused,order);
                сохранить(id_BExtract);
                ret.счета.Add(id_BExtract);
            }
            ret.ok = true;
            return ret;
        }

        /// <summary>
        /// Marks a row as requested: TimeRequested and TimeLastChange get now, and the service's
        /// id_External and error text are stored as given.
        /// </summary>
        void сохранить(ARM.sync.row_ordered об_ответе_по_счёту) {
            var now=sql_now();
            update_row_get_affected_rows("rmyf_bextract", new {
                TimeRequested=now
                ,TimeLastChange=now
                ,id_External=об_ответе_по_счёту.id_External
                ,ErrorMessage=об_ответе_по_счёту.Ошибка
            }, new {id_BExtract=об_ответе_по_счёту.id_BExtract},null);
        }





        /// <summary>
        /// Проверка состояния заказа.
        /// </summary>
        public ARM.sync.update.Response sync_update(ARM.bextract.Args args) {
            // Loads the order's service id and timing together with the manager the order was
            // placed for.
            var txt=$@"select 
                id_External as {e("id_External")} 
                ,TimeRequested as {e("TimeRequested")} 
                ,TimeUpdated as {e("TimeUpdated")} 
                ,m.LastName as {e("LastName")} 
                ,m.FirstName as {e("FirstName")}
                ,m.MiddleName as {e("MiddleName")}
                ,m.INN as {e("INN")}
            from rmyf_bextract as be 
            inner join rmyf_manager m on be.id_Manager=m.id_Manager 
            where id_BExtract=@id_BExtract;"
            ;
            var t_row=execute_query(txt,new {id_BExtract=args.id_BExtract});
            if(1!=t_row.Count) throw new Exception($"found {t_row.Count} bextract for id_BExtract={args.id_BExtract}");
            var row = t_row[0];
            var id_External = row.id_External;

            // Only rows that were ordered can be polled; a row without id_External throws.
            if(null==id_External)
                throw new Exception($"null==id_External for id_BExtract={args.id_BExtract}");

            var now = b.safe.DateTime.Now;


            // disable_pause skips both waits below, so every call reaches the service.
            if(!disable_pause) {

                // Если сделали заказ менее `pause_after_order` секунд назад - выписку ещё наверняка не подготовили, нет смысла спрашивать. Делаем паузу.
                if((now - row.TimeRequested).TotalSeconds < pause_after_order) {
                    // With the default pause_after_order of 120, an order placed 90 s ago returns
                    // "заказали менее 2 мин. назад" without calling the service.
                    return ARM.sync.update.Response.не_запрашивали("заказали менее "+pause_sec(pause_after_order)+" назад");
                }

                // Если прошло слишком мало времени с последнего обновления, не надо спрашивать - паузу
                var TimeUpdated=row.TimeUpdated;
                // A row never polled has a null TimeUpdated and passes this check.
                if(null!=TimeUpdated && (now - TimeUpdated).TotalSeconds < pause_between_update) {
                    return ARM.sync.update.Response.не_запрашивали("запрашивали менее "+pause_sec(pause_between_update)+" назад");
                }

            }
          
            // Сделать запрос brilevan.Client
            var ау = m_brilevan_client.ау = new brilevan.АУ {
                Фамилия=row.LastName,
                Имя=row.FirstName,
                Отчество=row.MiddleName,
                ИНН=row.INN
            };
            brilevan.О_выписке о_выписке = null;
            // Same exception handling as ordering; on success answer_order_status interprets and
            // stores the answer.
            var ret = process_brilevan_client_exception<ARM.sync.update.Response>("получение выписки",()=>{
                // проверка заказанной ранее на выписки
                о_выписке = m_brilevan_client.Получить_выписку(id_External);
            });
            if(null==ret) {
                ret = answer_order_status(args.id_BExtract,id_External,о_выписке,row.TimeRequested);
                ret.messageId = m_brilevan_client.messageId;
            }
            return ret;
        }

        /// <summary>
        /// Uses the largest unit that divides the seconds evenly: 7200 gives "2 час.", 120 gives "2
        /// мин." and 90 gives "90 сек.". 0 divides by 3600 and gives "0 час.".
        /// </summary>
        private static string pause_sec(int sec) {
            if(0==sec%3600) {
                return $"{sec/3600} час.";
            }else if(0==sec%60) {
                return $"{sec/60} мин.";
            }else{
                return $"{sec} сек.";
            }
        }

        /// <summary>
        /// Decides the row's next state from the service answer, checked in this order: an
        /// explanation means an error, a statement body is the result, and otherwise the order is
        /// still pending.
        /// </summary>
        ARM.sync.update.Response answer_order_status(string id_BExtract,string id_External,brilevan.О_выписке о_выписке,DateTime TimeRequested) {
            var ret=new ARM.sync.update.Response{
                ok=о_выписке.успешно
               ,id_External= id_External
            };
            var now=b.safe.DateTime.Now;
            var nowDb= sql_date(now);
            // An explanation ends the cycle. ErrorMessage drops the row from sync_todo,
            // TimeProcessingFinish marks it finished for posting as well, and a statistics event
            // goes to the host.
            if(!string.IsNullOrEmpty(о_выписке.Пояснение)) {
                ret.Ошибка=о_выписке.Пояснение;
                связь_с_LORDATEC.зарегистрировать(mod.rmyf.Событие_для_статистического_учёта.выписка_ошибка);
                update_row_get_affected_rows("rmyf_bextract",new {
                    TimeLastChange=nowDb
                    ,TimeUpdated= nowDb
                    ,TimeProcessingFinish=nowDb
                    ,ErrorMessage=ret.Ошибка
                },new {id_BExtract=id_BExtract});
            }else if(!string.IsNullOrEmpty(о_выписке.Выписка)) {
                // The statement text is stored UTF-8 encoded in Body, which makes the row visible
                // to bextract_to_process. The response gets the receive time as dd.MM.yyyy
                // HH:mm:ss.
                ret.Выписка=о_выписке.Выписка;
                ret.TimeReceived= now.ToString("dd.MM.yyyy HH:mm:ss");
                update_row_get_affected_rows("rmyf_bextract",new {
                    TimeLastChange=nowDb
                    ,TimeUpdated= nowDb
                    ,TimeReceived=nowDb
                    ,Body= System.Text.Encoding.UTF8.GetBytes( ret.Выписка)
                },new {id_BExtract=id_BExtract});
            }else{
                // Still pending: within pause_to_bad_order seconds of the order only TimeUpdated
                // moves. With the default 3600, an order 3700 s old instead gets the error
                // "…(более 1 час.)…" and leaves sync_todo.
                if((now - TimeRequested).TotalSeconds <= pause_to_bad_order) {
                    update_row_get_affected_rows("rmyf_bextract",new {
                        TimeLastChange=nowDb
                        ,TimeUpdated= nowDb
                    },new {id_BExtract=id_BExtract});
                }else{
                    ret.Ошибка="Ждём выписку долго (более "+pause_sec(pause_to_bad_order)+"), считаем заказ безнадёжным! Возможно позже его можно будет успешно повторить.";
                    связь_с_LORDATEC.зарегистрировать(mod.rmyf.Событие_для_статистического_учёта.выписка_долго);
                    update_row_get_affected_rows("rmyf_bextract",new {
                        TimeLastChange=nowDb
                        ,TimeUpdated= nowDb
                        ,ErrorMessage=ret.Ошибка
                    },new {id_BExtract=id_BExtract});
                }
            }
            // The service state is passed on only when no error was set.
            if(!string.IsNullOrEmpty(о_выписке.состояние) && string.IsNullOrEmpty(ret.Ошибка))
                ret.Состояние= о_выписке.состояние;
            return ret;
        }


        /// <summary>
        /// Сообщить о получении.
        /// </summary>
        public ARM.sync.Response sync_got(ARM.bextract.Args args) {
            // Same row and manager lookup as sync_update; here only id_External and the manager
            // fields are used.
            var txt=$@"select 
                id_External as {e("id_External")} 
                ,TimeRequested as {e("TimeRequested")} 
                ,TimeUpdated as {e("TimeUpdated")} 
                ,m.LastName as {e("LastName")} 
                ,m.FirstName as {e("FirstName")}
                ,m.MiddleName as {e("MiddleName")}
                ,m.INN as {e("INN")}
            from rmyf_bextract as be 
            inner join rmyf_manager m on be.id_Manager=m.id_Manager 
            where id_BExtract=@id_BExtract;"
            ;
            var t_row=execute_query(txt,new {id_BExtract=args.id_BExtract});
            if(1!=t_row.Count) throw new Exception($"found {t_row.Count} bextract for id_BExtract={args.id_BExtract}");
            var row = t_row[0];

            ARM.sync.Response ret=null;
            var client = m_brilevan_client;
            var ау = client.ау = new brilevan.АУ {
                Фамилия=row.LastName,
                Имя=row.FirstName,
                Отчество=row.MiddleName,
                ИНН=row.INN
            };
            brilevan.На_получение о_выписке = null;
            // A handled client exception leaves the row unmarked, so it stays in to_got.
            ret = process_brilevan_client_exception<ARM.sync.Response>("удаление выписки",()=>{
                о_выписке = client.Сообщить_об_успешном_получении(row.id_External);
            });
            if(null==ret) {
                ret=new ARM.sync.Response();
                ret.ok = о_выписке.успешно;
                var now=sql_now();
                // TimeMarkedAsReceived is written once the call returns, whatever успешно says; ok
                // carries the service's answer.
                update_row_get_affected_rows("rmyf_bextract",new {
                    TimeLastChange=now
                    ,TimeMarkedAsReceived=now
                },new {id_BExtract=args.id_BExtract});
            }
            return ret;
        }


        /// <summary>
        /// Строка таблицы rmyf_bextract, по которой ещё не заказана выписка.
        /// </summary>
        public class to_order {
            /// <summary>
            /// Filled from txt_query, whose column aliases match these field names one to one.
            /// </summary>
            public string id_BExtract;
            public string id_Debtor;
            public string Номер_счёта;
            public string debtor_ИНН;
            public string debtor_ОГРН;
            public string debtor_Фамилия;
            public string debtor_Имя;
            public string debtor_Отчество;
            public string debtor_СНИЛС;
            public string manager_Фамилия;
            public string manager_Имя;
            public string manager_Отчество;
            public string manager_ИНН;
            /// <summary>
            /// Only the date part is used, as yyyy-MM-dd.
            /// </summary>
            public DateTime DateStart;
            public DateTime DateFinish;

            internal brilevan.Должник должник() {
                // The debtor is always sent as a natural person.
                return new brilevan.Должник{
                    Тип=brilevan.Тип_лица.физлицо,
                    ИНН=debtor_ИНН,
                    ОГРН=debtor_ОГРН,
                    Фамилия=debtor_Фамилия,
                    Имя=debtor_Имя,
                    Отчество=debtor_Отчество,
                    СНИЛС=debtor_СНИЛС
                };
            }

            internal brilevan.Период период() {
                return new brilevan.Период{
                    Дата_начала=DateStart.ToString("yyyy-MM-dd"),
                    Дата_конца=DateFinish.ToString("yyyy-MM-dd")
                };
            }

            /// <summary>
            /// Compares yyyy-MM-dd strings, the same form that период() produces, so dates that
            /// differ only in time of day still match.
            /// </summary>
            internal bool для_того_же_периода_что_и(brilevan.Период период) {
                return период.Дата_начала==DateStart.ToString("yyyy-MM-dd")
                    && период.Дата_конца==DateFinish.ToString("yyyy-MM-dd");
            }

            internal brilevan.Заказ_по_должнику заказ_по_должнику() {
                return new brilevan.Заказ_по_должнику{
                    Должник=должник(),
                    Период=период(),
                    Счета=new List<brilevan.Счёт>()
                };
            }

            internal brilevan.Счёт счёт() {
                return new brilevan.Счёт{ Номер=Номер_счёта };
            }

            internal brilevan.АУ ау() {
                return new brilevan.АУ{
                    ИНН=manager_ИНН,
                    Фамилия=manager_Фамилия,
                    Имя=manager_Имя,
                    Отчество=manager_Отчество
                };
            }

            /// <summary>
            /// Selects rows with no TimeRequested, lowest id first, joined to their debtor and
            /// manager. The dialect escapes each alias.
            /// </summary>
            internal static string txt_query(valvinia.db.IDialect dialect) {
                return $@"select
                      be.id_BExtract as {dialect.e("id_BExtract")}
                    , d.id_Debtor as {dialect.e("id_Debtor")}
                    , be.AccountNumber as {dialect.e("Номер_счёта")}

                    , d.INN as {dialect.e("debtor_ИНН")}
                    , d.OGRN as {dialect.e("debtor_ОГРН")}
                    , d.LastName as {dialect.e("debtor_Фамилия")}
                    , d.FirstName as {dialect.e("debtor_Имя")}
                    , d.MiddleName as {dialect.e("debtor_Отчество")}
                    , d.SNILS as {dialect.e("debtor_СНИЛС")}

                    , m.INN as {dialect.e("manager_ИНН")}
                    , m.LastName as {dialect.e("manager_Фамилия")}
                    , m.FirstName as {dialect.e("manager_Имя")}
                    , m.MiddleName as {dialect.e("manager_Отчество")}

                    , be.DateStart as {dialect.e("DateStart")}
                    , be.DateFinish as {dialect.e("DateFinish")}
                from (rmyf_bextract as be
                inner join rmyf_debtor as d on d.id_Debtor=be.id_Debtor)
                inner join rmyf_manager as m on be.id_Manager=m.id_Manager
                where be.TimeRequested is null
                order by be.id_BExtract
                ";
            }
        }


    }

}
