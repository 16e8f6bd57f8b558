/*
 * Defines the shared backend shapes for replies and URL arguments. Response carries an ok flag and
 * a failure message. Args subclasses override fill_from to read URL arguments. The static from and
 * ConvertFrom methods construct the subclass and call the fill_from overload that matches the
 * dictionary shape, so a subclass that overrides only one overload ignores arguments of the other
 * shape.
 */
using System;
using System.Collections.Generic;
using System.Dynamic;

namespace valvinia.bend
{
    public class Response
    {
        public bool ok;
        public string message;

        public static Response create_ok() { return new Response{ok=true}; }
        /// <summary>
        /// Returns an ExpandoObject rather than a Response, so callers can attach further members
        /// beside ok.
        /// </summary>
        public static dynamic create_dynamic_ok()
            { dynamic r = new ExpandoObject(); r.ok = true; return r; }
        public static Response create_fail(string message)
            { return new Response{ok=false, message=message}; }
    }
    
    public class Args
    {
        /// <summary>
        /// Both overloads do nothing by default, so a subclass that does not override one leaves
        /// its fields at their defaults for that input shape.
        /// </summary>
        public virtual void fill_from(Dictionary<string, string> url_args) {}
        public virtual void fill_from(Dictionary<string, string[]> url_args) {}

        public static TArgs from<TArgs>( Dictionary<string, string> url_args )
                                                        where TArgs : Args, new()
            { TArgs r = new TArgs(); r.fill_from(url_args); return r; }
        public static TArgs from<TArgs>( Dictionary<string, string[]> url_args )
                                                        where TArgs : Args, new()
            { TArgs r = new TArgs(); r.fill_from(url_args); return r; }

        /// <summary>
        /// Dispatches on the runtime type of url_args and accepts three dictionary shapes; any
        /// other object type raises ArgumentException naming that type.
        /// </summary>
        public static TArgs ConvertFrom<TArgs>(object url_args) where TArgs : Args, new()
        {
            TArgs r = new TArgs();
            if (url_args is Dictionary<string, string>)
                r.fill_from( url_args as Dictionary<string, string> );
            else if (url_args is Dictionary<string, string[]>)
                r.fill_from( url_args as Dictionary<string, string[]> );
            else if (url_args is Dictionary<string, object>)
            {
                Dictionary<string, object> d = url_args as Dictionary<string, object>;
                Dictionary<string, string> ds = new Dictionary<string, string>();
                Dictionary<string, string[]> das = new Dictionary<string, string[]>();
                // Splits a mixed dictionary: string[] values go to das, string values go to ds,
                // and any other value is dropped. For example, {q:"a", ids:["1","2"], n:5} gives
                // ds {q:"a"} and das {ids:["1","2"]}. Both overloads are then called, the string
                // one first.
                foreach (var kv in d)
                {
                    string[] vas = kv.Value as string[];
                    if (vas != null) das[kv.Key] = vas;
                    else
                    {
                        string vs = kv.Value as string;
                        if (vs != null) ds[kv.Key] = vs;
                    }
                }
                r.fill_from( ds );
                r.fill_from( das );
            }
            else throw new ArgumentException(
                    string.Format("Unsupported dictionary type: {0}", url_args.GetType())
                );

            return r;
        }
    }
}
