/*
 * Core of the backend class: a database Connection that implements the rmyf backend interfaces and
 * holds two outward links, the brilevan client and the host methods. The constructor reads pause
 * settings from the local app settings and wires the modal posting delegate to the host link. The
 * rest covers account search for select2 and deleting statements by id or by state. It also
 * downloads a statement's text to a file through a replaceable delegate that runs on the owner
 * control's UI thread.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Windows.Forms;

using ARM = valvinia.rmyf;

using valvinia.db.proxy;
using b=valvinia.bend;

using brilevan =valvinia.brilevan;
using Client = valvinia.brilevan.Client;
using mod_rmyf=valvinia.mod.rmyf;
using log4net;



namespace valvinia.rmyf {

    public partial class Backend:Connection
        ,  rmyf.IBackend
        ,  ARM.sync.IBackend
        ,  ARM.bextract.IBackend
        ,  ARM.service.IBackend
        ,  ARM.debtor.IBackend
        ,  ARM.baccount.IBackend
    {

        private static ILog log = LogManager.GetLogger(typeof(Backend));

        /// <summary>
        /// Клиент сервиса brilevan.
        /// </summary>
        public brilevan.IClient m_brilevan_client;

        /// <summary>
        /// The связь_с_LORDATEC property below reads and writes this same field, so setting the
        /// link also changes what the statement and debtor methods call.
        /// </summary>
        private mod_rmyf.bind_gartaro.IМетоды m_methods_from_ama;


        public Backend() {
            log.Debug("create "+GetType().FullName);
            // Runs in the constructor: a missing setting keeps the field's default, and a
            // malformed one makes construction throw.
            read_pause_settings(LocalConfigurationManager.AppSettings);
            // The lambda reads связь_с_LORDATEC when called, so the host link may be set after
            // construction but must be set before processing.
            модальный_учёт_банковской_выписки=(счёт,с_даты,по_дату,текст_банковской_выписки)=>
                связь_с_LORDATEC.запустить_модальный_учёт_банковской_выписки(счёт,с_даты,по_дату,текст_банковской_выписки);
        }

        /// <summary>
        /// Also passed to the brilevan Client so its dialogs get the same parent window; other IClient
        /// types ignore it.
        /// </summary>
        public Control owner {
            set {
                m_owner=value;
                // Only the client assigned at this moment gets the owner, so the client must be
                // set before owner for it to receive the value.
                var brilevan_client=m_brilevan_client as brilevan.Client;
                if(null!=brilevan_client)
                    brilevan_client.owner=value;
            }
        }


        public rmyf.baccount.select2.Response baccount_select2(rmyf.baccount.select2.Args args){
            // The account search is scoped by the debtor id from the request, and each result
            // carries its debtor as a nested select2 item.
            var select_response=m_methods_from_ama.выбрать_банковские_счета_по_строке_запроса_select2(args.q,args.id_debtor);
            var response= new List<rmyf.baccount.select2.Item>();
            foreach(var r in select_response.results){
                response.Add(new rmyf.baccount.select2.Item{
                    id=r.id
                    ,text=r.text
                    ,debtor=new valvinia.bend.select2.Item{
                        id=r.должник.id
                        ,text=r.должник.text
                    }
                });
            }

            return new rmyf.baccount.select2.Response(response);
        }



        /// <summary>
        /// Leaves opt_value unchanged when the setting is absent or empty. A non-integer value
        /// throws, and by then int.TryParse has already set the referenced value to 0.
        /// </summary>
        protected void read_int_option(NameValueCollection settings,string opt_name,ref int opt_value){
            var s_opt=settings[opt_name];
            if(!string.IsNullOrEmpty(s_opt)) {
                if(!int.TryParse(s_opt,out opt_value))
                    throw new Exception($"can not parse app setting {opt_name}={s_opt} as int");
            }
        }


        private Control m_owner=null;

        /// <summary>Удалить выписку.</summary>
        public b.Response bextract_delete(rmyf.bextract.Args args) {
            // The delete runs before the count check, so an unknown id throws after deleting
            // nothing.
            var cnt=execute_query_get_affected_rows("delete from rmyf_bextract where id_BExtract=@id_BExtract;",new {id_BExtract=args.id_BExtract});
            if(1!=cnt) throw new Exception($"affected {cnt} rows when delete bextract for id_BExtract={args.id_BExtract}");
            return b.Response.create_ok();
        }

        /// <summary>Удалить все выписки.</summary>
        public b.Response bextract_delete_all() {
            execute_query_no_results("delete from rmyf_bextract;",null);
            return b.Response.create_ok();
        }
        /// <summary>Удалить выставленные как учтённые.</summary>
        public b.Response bextract_delete_processed() {
            // This also removes rows closed by an error explanation in answer_order_status, since
            // that path sets TimeProcessingFinish too.
            execute_query_no_results("delete from rmyf_bextract where TimeProcessingFinish is not null;",null);
            return b.Response.create_ok();
        }
        /// <summary>
        /// Удалить выставленные с сообщениями об ошибках.
        /// </summary>
        public b.Response bextract_delete_errors() {
            // Removes rows with an error, whether it was set when ordering or when polling.
            execute_query_no_results("delete from rmyf_bextract where ErrorMessage is not null;",null);
            return b.Response.create_ok();
        }

        /// <summary>
        /// Default download action. As a public field it can be replaced or set to null, and
        /// bextract_download skips a null one. Invoke runs the body on the owner's UI thread and
        /// waits for it.
        /// </summary>
        public System.Action<Control,string> m_Download_bextract=(Control owner,string текст_выписки)=>{
            owner.Invoke(new MethodInvoker(()=>{
                if(null==текст_выписки) {
                    MessageBox.Show(owner, "Выписка не получена!", "Отказ выгружать");
                }else {
                    using(var saveFileDialog1 = new SaveFileDialog()) {
                        saveFileDialog1.FileName="bextract.txt";
                        saveFileDialog1.Filter = "txt files (*.txt)|*.txt|All files (*.*)|*.*";
                        // Index 2 preselects the "All files" filter, and the dialog starts in the
                        // user's documents folder.
                        saveFileDialog1.FilterIndex = 2;
                        saveFileDialog1.RestoreDirectory = true;
                        saveFileDialog1.InitialDirectory=Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                        if (DialogResult.OK == saveFileDialog1.ShowDialog(owner)){
                            // WriteAllText overwrites an existing file and writes UTF-8 without a
                            // byte order mark.
                            System.IO.File.WriteAllText(saveFileDialog1.FileName, текст_выписки);
                        }
                    }
                }
            }));
        };

        public b.Response bextract_download(rmyf.bextract.Args args) {
            var select_clause=$@"select
                Body as {e("Body")}
                ,Body_bytes as {e("Body_bytes")}
            from rmyf_bextract
            where id_BExtract=@id_BExtract";
            // The id is parsed as int here, so a non-numeric id throws a FormatException before
            // any query runs.
            var rows=execute_query(select_clause, new {id_BExtract=int.Parse(args.id_BExtract)});
            if(1!=rows.Count) throw new Exception($"found {rows.Count} rows for id_BExtract={args.id_BExtract}");
            var row=rows[0];
            string текст_выписки = bextract.row.текст_выписки(row);
            // The text is built from the Body and Body_bytes columns. A null text makes the
            // default action show a refusal message instead of a dialog.
            if(null!=m_Download_bextract)
                m_Download_bextract(m_owner, текст_выписки);
            return b.Response.create_ok();
        }


        #region Реализация интерфейса ARM.IBackend для связи с _*LORDATEC*_
        public mod_rmyf.bind_gartaro.IМетоды связь_с_LORDATEC {
            get {
                return m_methods_from_ama;
            }
            set {
                m_methods_from_ama=value;
            }
        }
        #endregion


    }
}
