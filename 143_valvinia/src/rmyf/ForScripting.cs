/*
 * Routes script requests from the embedded web pages to backend calls. Actions builds a delegate
 * that captures one backend. Each call matches an action string, converts the URL arguments or
 * posted data to that backend method's argument type, and returns the method's result to the
 * caller. Any exception, including an unknown action, is first registered with the backend and
 * then rethrown, so both the backend and the caller see the failure.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using valvinia.wbi;
using log4net;
using System.Security.Policy;
using valvinia.brilevan;

namespace valvinia.rmyf
{
    public class ForScripting : valvinia.wbi.ForScripting
    {
        /// <summary>
        /// The static Actions is declared with new, so it hides the base class method of the same
        /// name. Callers that go through this type get this action table.
        /// </summary>
        static new public System.Func<String, String, Dictionary<string, string>, Object, Object> Actions(IBackend back)
        {
            // The delegate takes a file, an action name, the URL query arguments and a request
            // body object. It returns whatever the matched backend method returns.
            return delegate(String file, String action, Dictionary<string, string> url_args, Object post_data) 
            {
                try
                {
                    // Action names are exact, case-sensitive strings grouped by prefix. Adding an
                    // action needs a case here and a matching backend method.
                    switch (action)
                    {
                        case "baccount.select2":
                            // The raw query dictionary is cast to the argument type that each
                            // backend method expects.
                            return back.baccount_select2((baccount.select2.Args)url_args);
                        case "debtor.select2":
                            return back.debtor_select2((valvinia.bend.select2.Args)url_args);
                        case "debtor.selected":
                            return back.debtor_selected();
                        case "bextract.delete-record":
                            return back.bextract_delete((bextract.Args)url_args);
                        case "bextract.delete-all":
                            return back.bextract_delete_all();
                        case "bextract.delete-errors":
                            return back.bextract_delete_errors();
                        case "bextract.delete-processed":
                            return back.bextract_delete_processed();
                        case "bextract.download":
                            return back.bextract_download((bextract.Args)url_args);
                        case "bextract.jqgrid":
                            return back.bextract_jqgrid((valvinia.bend.jqgrid.Args)url_args);
                        case "bextract.process-selected":
                            return back.bextract_process((bextract.Args)url_args);
                        case "bextract.get":
                            return back.bextract_get((bextract.Args)url_args);
                        case "bextract.mark-processed":
                            return back.bextract_processed((bextract.Args)url_args);
                        case "bextract.mark-unprocessed":
                            return back.bextract_unprocessed((bextract.Args)url_args);
                        case "bextract.store-request":
                            // Only this action reads the posted body as JSON, turning it into a
                            // request object before the call.
                            return back.bextract_store_request((bextract.store.Req)json.from(post_data));
                        case "bextract.to-process":
                            return back.bextract_to_process();
                        case "sync.todo":
                            return back.sync_todo();
                        case "sync.order":
                            return back.sync_order();
                        case "sync.update":
                            return back.sync_update((bextract.Args)url_args);
                        case "sync.got":
                            return back.sync_got((bextract.Args)url_args);
                        case "service.info":
                            return back.service_info();
                        case "service.ping":
                            return back.service_ping();
                        case "service.login":
                            return back.service_login();
                        case "time.set":
                            // time.set receives the query dictionary as it is, without conversion.
                            return back.time_set(url_args);
                        case "document.store-open":
                            // The posted body is passed on as text. A null body throws here, and
                            // the catch below registers that exception like any other.
                            return back.store_open_document((bextract.Args)url_args, post_data.ToString());
                        default:
                            // An unmatched action name ends up as a bad-request exception. It also
                            // passes through the catch below before reaching the caller.
                            throw new valvinia.wbi.ajax.BadRequestException("unexpected action " + action);
                    }
                } catch (Exception ex)
                {
                    // The exception is registered with the backend first. Then the bare throw
                    // rethrows it with its original stack trace.
                    back.Зарегистрировать_Exception(ex);
                    throw;
                }
            };
        }
    }
}
