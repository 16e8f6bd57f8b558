using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.Script.Serialization;
using System.Reflection;

namespace valvinia.wbi
{
    /// <summary>
    /// Блок утилит-функций, нужных для написания скриптов
    /// </summary>
    public class ForScripting
    {
        /// <summary>
        /// Провалившийся ajax-запрос
        /// </summary>
        public class BadAjaxStatusException : Exception
        {
            public int status;
            public BadAjaxStatusException(int status, string msg) : base(msg)
            {
                this.status = status;
            }
        }

        /// <summary>
        /// Неправильно сформированный запрос (статус 400)
        /// </summary>
        public class BadRequestException : BadAjaxStatusException
        {
            public BadRequestException(string txt) : base(400, txt) { }
        }

        /// <summary>
        /// Данные в формате JSON, т.е. объект с одним полем - content
        /// </summary>
        public class json
        {
            public object content;
            public static json from(object post_data)
            {
                json data = new json();
                data.content = post_data;
                return data;
            }
        }

        public static T from_json<T>(object data)
        {
            JavaScriptSerializer sr = new JavaScriptSerializer();
            // The input is deserialized from its ToString() text, so it must already hold JSON.
            return sr.Deserialize<T>(data.ToString());
        }

        /// <summary>
        /// Данные в виде урл-строки параметров - в объект берем только те параметры, для которых в классе есть поле с соответствующим именем.
        /// Имена url-параметров сравниваются с селекторами полей.
        /// При этом селекторы могут быть составными, например, name[address][street].
        /// В этом случае в конструируемом объекте берется поле name (если оно пустое, создается конструктором по умолчанию),
        /// в нем - поле address, а в поле street помещается значение соответствующего url-параметра.
        /// 
        /// Если имя параметра не содержит [], то его значение помещается в поле с таким же именем.
        /// Предварительно имя и значение url-параметра декодируются.
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        public static T from_url<T>(object data) where T : class, new()
        {
            T res = new T();
            string[] pairs = data.ToString().Split('&');
            foreach(string uparam in pairs)
            {
                string[] pair = uparam.Split('=');
                // Pairs without '=' or with a second '=' in the raw text are dropped; decoding
                // happens after the split, so an encoded %3D inside a value is kept.
                if(2 == pair.Length)
                {
                    string fselector = HttpUtility.UrlDecode(pair[0]);
                    object value = HttpUtility.UrlDecode(pair[1]);
                    set_field_from_url_by_selector(res, fselector, value);
                }
            }

            return res;
        }

        private static void set_field_from_url_by_selector(dynamic res, string field_selector, dynamic value)
        {
            // Only a selector ending in ']' is treated as compound; Last() throws on an empty
            // name, which a pair like "=x" produces.
            if (']' == field_selector.Last())
            {
                // Splitting "name[address][street]" on '[' and trimming ']' gives "name",
                // "address", "street"; an unbalanced selector such as "a]" still yields one name.
                IEnumerable<string> efnames = field_selector.Split('[').Select(s=>s.TrimEnd(']'));
                using(var itor = efnames.GetEnumerator())
                {
                    // Positions on the first name; the recursion expects Current to already be
                    // valid.
                    itor.MoveNext();
                    set_field_from_url_by_names(res, itor, value);
                }
            }
            else set_field_from_url_by_name(res, field_selector, value);
        }

        // составной селектор:
        // name[a][b]=value
        // поля name и a - вложенные объекты, в поле b помещается value
        private static void set_field_from_url_by_names(dynamic res, IEnumerator<string> efnames, dynamic value)
        {
            string fname = efnames.Current;
            // Advancing first tells whether the current name is the last one in the chain.
            if (!efnames.MoveNext())
            {
                 // это последнее поле. value и есть значение.
                set_field_from_url_by_name(res, fname, value);
            }
            else
            {
                // An intermediate name with no matching public field makes the whole rest of the
                // selector be ignored.
                FieldInfo fi = res.GetType().GetField(fname);
                if(null != fi)
                {
                    dynamic field_obj = fi.GetValue(res);
                    if(null == field_obj)
                    {
                        // не существовало, создаем
                        Type type = fi.FieldType;
                        // Needs a public parameterless constructor; GetConstructor returns null
                        // otherwise and Invoke then throws.
                        System.Reflection.ConstructorInfo constructor = type.GetConstructor(new Type[0]);
                        field_obj = constructor.Invoke(null);
                        fi.SetValue(res, field_obj);
                    }
                    set_field_from_url_by_names(field_obj, efnames, value);
                }
            }
        }

        private static void set_field_from_url_by_name(dynamic res, string fname, dynamic value)
        {
            FieldInfo fi = res.GetType().GetField(fname);
            if(null != fi)
            {
                if(fi.FieldType == typeof(bool))
                {
                    // A bool field accepts only the exact lowercase "true" or "false"; any other
                    // text reaches SetValue as a string, which throws for a bool field.
                    if(value == "true" || value == "false")
                    {
                        value = System.Convert.ToBoolean(value);
                    }
                }
                else if(value == "")
                {
                    // An empty value is stored as a single space rather than an empty string.
                    value = " ";
                }
                // The value is a string unless converted above, so a field of another non-string
                // type makes SetValue throw.
                fi.SetValue(res, value);
            }
        }
    }
}
