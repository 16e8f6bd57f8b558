/*
 * Bridges script in a WinForms WebBrowser page to host code. Page script calls ajax(key, options),
 * which queues a task under a lock on this instance. A BackgroundWorker started in the constructor
 * polls that queue. For each task it splits the URL into file, action and query arguments, runs
 * ExecuteAction, and serializes the result to JSON. It then passes status, text and key back to
 * the page's external_ajax_callback function on the browser's UI thread. The task list is the only
 * state the script thread and the worker share, and both sides lock the instance to use it.
 */
using System;
using System.Collections.Generic;
using System.Dynamic;

using System.Windows.Forms;

using System.Web;
using System.Web.Script.Serialization;
using System.Diagnostics;

using System.Threading;


namespace valvinia.wbi
{
    /// <summary>
    /// WebBrowser.ObjectForScripting accepts only COM-visible objects, which page script then
    /// reaches as window.external.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ObjectForScripting
    {
        static log4net.ILog log = log4net.LogManager.GetLogger(typeof(ObjectForScripting));

        protected System.ComponentModel.BackgroundWorker m_BackgrowndWorker = null;
        protected WebBrowser m_webBrowser = null;
        /// <summary>
        /// Receives file, action, parsed URL arguments and POST data, and returns the object to
        /// serialize. While it is null, the call in ExecuteAction throws and the worker reports
        /// status 500.
        /// </summary>
        protected Func<string, string, Dictionary<string, string>, object, object> m_Actions = null;


        public ObjectForScripting(WebBrowser webBrowser)
        {
            m_webBrowser = webBrowser;

            // m_webBrowser is assigned before the worker starts, because the loop reads it after
            // every task.
            m_BackgrowndWorker = new System.ComponentModel.BackgroundWorker();
            m_BackgrowndWorker.DoWork += new System.ComponentModel.DoWorkEventHandler(m_BackgrowndWorker_DoWork);
            m_BackgrowndWorker.RunWorkerAsync();
        } // constructor


        protected virtual object ExecuteAction(string file, string action, Dictionary<string, string> url_args, object data)
        {
            return m_Actions(file, action, url_args, data);
        }


        /// <summary>
        /// Virtual, so a subclass can send these messages somewhere other than the log4net debug
        /// level.
        /// </summary>
        public virtual void write_to_log(string txt)
        {
            log.Debug(txt);
        }


        protected List<ajax_task> m_ajax_tasks = new List<ajax_task>();

        /// <summary>
        /// Called from page script. The key is returned unchanged to external_ajax_callback so the
        /// page can match each reply to its request. options is a script object that ajax_task
        /// reads by reflection.
        /// </summary>
        public void ajax(string key, dynamic options)
        {
            lock (this)
            {
                ajax_task ajax_task = new ajax_task(key, options);
                write_to_log("catch ajax type=" + ajax_task.type + ", url=" + ajax_task.url);
                m_ajax_tasks.Add(ajax_task);
            }
        }


        /// <summary>
        /// Takes the oldest queued task (first in, first out) and returns null when the queue is
        /// empty, which makes the worker sleep.
        /// </summary>
        private ajax_task GetTaskToExecute()
        {
            lock (this)
            {
                if (0 < m_ajax_tasks.Count)
                {
                    var ajax_task = m_ajax_tasks[0];
                    m_ajax_tasks.RemoveAt(0);
                    return ajax_task;
                }
            }
            return null;
        } // GetTaskToExecute


        /// <summary>
        /// Serialize copies an ExpandoObject's members into a plain dictionary so
        /// JavaScriptSerializer writes them as a JSON object. Deserialize returns null, so only
        /// output uses this converter.
        /// </summary>
        public class ExpandoJsonConverter : JavaScriptConverter
        {
            public override object Deserialize(IDictionary<string, object> dictionary, Type type, JavaScriptSerializer serializer)
            {
                return null; // NotImplemented
            } // Deserialize


            public override IDictionary<string, object> Serialize(object obj, JavaScriptSerializer serializer)
            {
                var result = new Dictionary<string, object>();
                var dictionary = obj as IDictionary<string, object>;
                foreach (var item in dictionary) result.Add(item.Key, item.Value);
                return result;
            } // Serialize


            public override IEnumerable<Type> SupportedTypes
            {
                get
                {
                    return new System.Collections.ObjectModel.ReadOnlyCollection<Type>(new Type[] { typeof(System.Dynamic.ExpandoObject) });
                } // get
            }
        } // ExpandoJsonConverter


        /// <summary>
        /// One serializer with the Expando converter registered, built once in the static
        /// constructor and shared by every instance's worker.
        /// </summary>
        static System.Web.Script.Serialization.JavaScriptSerializer _static_json_serializer = null;

        static ObjectForScripting()
        {
            _static_json_serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
            _static_json_serializer.RegisterConverters(new JavaScriptConverter[] { new ExpandoJsonConverter() });
        } // static constructor

        #region ajax
        /// <summary>
        /// Reads url and type from the script options through InvokeMember with GetProperty, which
        /// works on late-bound script objects. data is read only when type is exactly "POST"
        /// (case-sensitive), and otherwise stays null.
        /// </summary>
        protected class ajax_task
        {
            //environment
            internal ajax_task(string key, dynamic options)
            {
                this.key = key;

                Func<dynamic, string, object> GetProp = (dynamic js_res, string field_name) =>
                {
                    return js_res.GetType().InvokeMember(field_name, System.Reflection.BindingFlags.GetProperty, null, js_res, new object[] { });
                };

                //config
                url = GetProp(options, "url");
                type = GetProp(options, "type");
                if ("POST" == type) data = GetProp(options, "data");
            } // ajax_task

            //environment
            internal string key;

            //config
            internal string url;
            internal string type;
            internal dynamic data;
        } // ajax_task


        /// <summary>
        /// Example: "svc.ashx?action=list&amp;id=5" gives file "svc.ashx" and arguments {action:
        /// "list", id: "5"}. A URL with no '?' or several splits into a count other than 2, and
        /// both cases throw BadRequestException.
        /// </summary>
        private string ExecuteAjaxTask(ajax_task task)
        {
            string[] url_arg = task.url.Split('?');
            if (2 != url_arg.Length) throw new valvinia.wbi.ajax.BadRequestException("too many ? in url");

            string file = url_arg[0];
            Dictionary<string, string> arguments = ParseUrlArguments(url_arg[1]);

            string action;
            if (!arguments.TryGetValue("action", out action)) throw new valvinia.wbi.ajax.BadRequestException("skipped argument action in url");

            dynamic result_obj = ExecuteAction(file, action, arguments, task.data);

            return _static_json_serializer.Serialize(result_obj);
        } // ExecuteAjaxTask


        /// <summary>
        /// Example: "a=1&amp;b=x%20y&amp;flag" gives a→"1", b→"x y", flag→null. Only values are
        /// URL-decoded. A pair with more than one '=', such as "q=a=b", is stored whole as a key
        /// with a null value. A repeated key makes Dictionary.Add throw ArgumentException.
        /// </summary>
        public static Dictionary<string, string> ParseUrlArguments(string url_arguments)
        {
            Dictionary<string, string> result = new Dictionary<string, string>();
            {
                string[] arg_dataset = url_arguments.Split('&');
                foreach (string dataset in arg_dataset)
                {
                    string[] arg = dataset.Split('=');
                    if (2 != arg.Length)
                    {
                        result.Add(dataset, null);
                    }
                    else
                    {
                        result.Add(arg[0], HttpUtility.UrlDecode(arg[1]));
                    } // if
                } // for

            }

            return result;
        } // ParseUrlArguments


        // Эта функция отдельным бэкграундворкером работает!!
        protected void m_BackgrowndWorker_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
        {
            // The loop has no exit, so the worker runs for the life of the process and handles one
            // task at a time.
            while (true)
            {
                var task_to_execute = GetTaskToExecute();

                if (null == task_to_execute)
                {
                    Thread.Sleep(10);
                    continue;
                }

                int status = 200;
                string responseText = "";

                try
                {
                    // Without an exception, the reply is status 200 with the JSON text.
                    responseText = ExecuteAjaxTask(task_to_execute);
                }
                catch (valvinia.wbi.ajax.BadStatusException ex)
                {
                    // BadStatusException supplies its own HTTP-like status and sends only its
                    // message. Any other exception becomes status 500 with its full ToString text.
                    log.Error("catched bad ajax status exception on ExecuteAjaxTask", ex);
                    status = ex.status;
                    responseText = ex.Message;
                }
                catch (Exception ex)
                {
                    log.Error("catched exception on ExecuteAjaxTask", ex);
                    status = 500;
                    responseText = ex.ToString();
                }

                lock (this) m_ajax_tasks.Remove(task_to_execute);

                // Invoke runs the callback on the thread that owns the control, where
                // Document.InvokeScript is allowed. It also blocks the worker until the page's
                // callback returns.
                WebBrowser browser = m_webBrowser;

                // Invoke - выполняем его в виндовом потоке (в отдельном), на який и возможен InvokeScript (с непустым аргументом)
                browser.Invoke(new MethodInvoker(() =>
                {
                    browser.Document.InvokeScript("external_ajax_callback", new object[] { status, responseText, task_to_execute.key });
                }));

            } // while
        } // m_BackgrowndWorker_DoWork

        #endregion ajax

    } // class ObjectForScripting
}
