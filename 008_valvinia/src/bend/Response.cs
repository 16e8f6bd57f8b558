using System.Collections.Generic;

namespace valvinia.bend
{
    public class Response
    {
        public bool ok;
        public string message;

        //IMPORTANT to be used with lua scripts, since it will avoid crash on lua side
        //due to known bug in lua binder dealing with class construction in csharp
        public static object create_dynamic_ok()
        {
            dynamic o = new System.Dynamic.ExpandoObject();
            o.ok = true;
            return o;
        }

        public static Response create_ok()
        {
            return new Response {ok = true};
        }
    }

    /// <summary>
    /// Base for request arguments parsed from URL query values; subclasses read their own keys in
    /// fill_from.
    /// </summary>
    public class Args
    {
        public virtual void fill_from(Dictionary<string, string> url_args)
        {
        }

        public static TArgs from<TArgs> (Dictionary<string, string> url_args) where TArgs:Args, new()
        {
            var r = new TArgs();
            r.fill_from(url_args);
            return r;
        }
    }
}
