/*
 * Turns request input into typed argument objects for the module's ajax handlers. Most classes
 * derive from Args and copy named URL query values into public string fields in fill_from. They
 * also offer an implicit conversion from the URL dictionary through Args.from, so a dictionary can
 * be passed wherever one of them is expected. The two document classes instead parse a POST body
 * as JSON, using a JavaScriptSerializer with a raised length limit.
 */
using valvinia.bend;
using valvinia.mod.soldebex.models.documents;
using torlavan.models;
using System.Collections.Generic;
using System.Web.Script.Serialization;

namespace valvinia.mod.soldebex
{
    public class Args_Sections : Args
    {
        public string procedure_id;

        public string announcement_type;

        public string query;

        public override void fill_from(Dictionary<string, string> url_args)
        {
            // Keys differ from field names: this class reads "id_procedure", while the other
            // procedure-bearing classes read "procedure". A missing key leaves the field null,
            // because TryGetValue sets its out argument to the default when the key is absent.
            url_args.TryGetValue("id_procedure", out procedure_id);
            url_args.TryGetValue("ptype", out announcement_type);
            url_args.TryGetValue("q", out query);
        }

        /// <summary>
        /// Lets a raw URL dictionary be handed to any method that takes Args_Sections; Args.from
        /// builds the instance and fills it through fill_from.
        /// </summary>
        public static implicit operator Args_Sections(Dictionary<string, string> url_args) { return Args.from<Args_Sections>(url_args); }
    }

    public class Args_PublicationAccount : Args
    {
        public string procedure_id;

        public string date_time;

        public string message;

        public string publish_newspaper_num;

        public string publish_advertisment_num;

        public override void fill_from(Dictionary<string, string> url_args)
        {
            // The query keys are shortened forms of the fields (publish_np_num, publish_ad_num,
            // content), so renaming either side without the other leaves the field null.
            url_args.TryGetValue("procedure", out procedure_id);
            url_args.TryGetValue("publish_date", out date_time);
            url_args.TryGetValue("publish_np_num", out publish_newspaper_num);
            url_args.TryGetValue("publish_ad_num", out publish_advertisment_num);
            url_args.TryGetValue("content", out message);
        }

        public static implicit operator Args_PublicationAccount(Dictionary<string, string> url_args) { return Args.from<Args_PublicationAccount>(url_args); }
    }

    public class Args_Publication : Args
    {
        public string procedure_id;

        public string section;

        public string ptype;

        public override void fill_from(Dictionary<string, string> url_args)
        {
            url_args.TryGetValue("procedure", out procedure_id);
            url_args.TryGetValue("section", out section);
            // "ptype" is the same key that Args_Sections reads into announcement_type.
            url_args.TryGetValue("ptype", out ptype);
        }

        public static implicit operator Args_Publication(Dictionary<string, string> url_args) { return Args.from<Args_Publication>(url_args); }
    }

    /// <summary>
    /// Один строковый параметр -- ИНН.
    /// </summary>
    public class Args_ИНН : Args
    {
        public string ИНН;
        public override void fill_from(Dictionary<string, string> url_args)
        {
            // Reads key "inn", while Args_Manager_ИНН fills a field of the same name from
            // "manager_inn", so the two classes are not interchangeable.
            url_args.TryGetValue("inn", out ИНН);
        }
        public static implicit operator Args_ИНН(Dictionary<string, string> url_args) { return Args.from<Args_ИНН>(url_args); }
    }


    /// <summary>
    /// Один строковый параметр -- ИНН 
    /// </summary>
    public class Args_Manager_ИНН : Args
    {
        public string ИНН;
        public override void fill_from(Dictionary<string, string> url_args)
        {
            url_args.TryGetValue("manager_inn", out ИНН);
        }
        public static implicit operator Args_Manager_ИНН(Dictionary<string, string> url_args) { return Args.from<Args_Manager_ИНН>(url_args); }
    }

    /// <summary>
    /// Два строковых параметра: строка запроса и ИНН АУ.
    /// </summary>
    public class Args_Procedures : Args
    {
        public string Запрос;
        public string manager_inn;

        public override void fill_from(Dictionary<string, string> url_args)
        {
            // The query text and the manager INN come from separate keys; either may be absent and
            // then stays null.
            url_args.TryGetValue("q", out Запрос);
            url_args.TryGetValue("manager_inn", out manager_inn);
        }
        public static implicit operator Args_Procedures(Dictionary<string, string> url_args) { return Args.from<Args_Procedures>(url_args); }
    }

    public class Args_Select2 : Args
    {
        public string query;

        public override void fill_from(Dictionary<string, string> url_args)
        {
            url_args.TryGetValue("q", out query);
        }
        public static implicit operator Args_Select2(Dictionary<string, string> url_args) { return Args.from<Args_Select2>(url_args); }
    }

    /// <summary>
    /// Два строковых параметра: ИНН должника и ИНН АУ.
    /// </summary>
    public class Args_ИНН_должника_ИНН_АУ : Args
    {
        public string ИНН_должника;
        public string ИНН_АУ;
        public override void fill_from(Dictionary<string, string> url_args)
        {
            // Short keys: "debtor" holds the debtor INN and "manager" holds the АУ INN.
            url_args.TryGetValue("debtor", out ИНН_должника);
            url_args.TryGetValue("manager", out ИНН_АУ);
        }
        public static implicit operator Args_ИНН_должника_ИНН_АУ(Dictionary<string, string> url_args) { return Args.from<Args_ИНН_должника_ИНН_АУ>(url_args); }
    }


    /// <summary>
    /// Общий json сериализатор с увеличенным допустимым размером данных.
    /// </summary>
    public class Json_args_with_large_data
    {
        /// <summary>
        /// Shared with derived classes and set once in the static constructor, which runs before a
        /// derived static method such as Args_documents.from can use it.
        /// </summary>
        protected static JavaScriptSerializer js_serializer;

        static Json_args_with_large_data() {

            js_serializer = new JavaScriptSerializer();
            // 30 * 1024 * 1024 = 31,457,280 characters, raised above the serializer's default so
            // that large document payloads can be parsed.
            js_serializer.MaxJsonLength = 30 * 1024 * 1024;
        }
        
    }
    /// <summary>
    /// Коллекция документов.
    /// </summary>
    public class Args_documents : Json_args_with_large_data
    {
        /// <summary>
        /// Документы с данными о подписи для каждого из них.
        /// </summary>
        public List<DocumentInfo> документы;


        public static Args_documents from(string post_data) {
            // JSON property names map onto public members, so the body must carry a "документы"
            // array for the list to be filled; without it the list stays null.
            return js_serializer.Deserialize<Args_documents>(post_data);
        }

        public static implicit operator Args_documents(string post_data) => from(post_data);
    }
    /// <summary>
    /// This class does not derive from Json_args_with_large_data and keeps its own serializer with
    /// a higher limit.
    /// </summary>
    public class Args_PublicationExpense
    {
        public PublicationExpense расход;

        public static Args_PublicationExpense from(string post_data){
            // Uses the private serializer declared below; the body is expected to hold a "расход"
            // object.
            return js_serializer.Deserialize<Args_PublicationExpense>(post_data);
        }

        public static implicit operator Args_PublicationExpense(string post_data) => from(post_data);

        /// <summary>
        /// 50 * 1024 * 1024 = 52,428,800 characters. The static initializer runs before from is
        /// first called, so declaring the field after the method does not matter.
        /// </summary>
        private static readonly JavaScriptSerializer js_serializer = new JavaScriptSerializer { MaxJsonLength = 50 * 1024*1024 };
    }



    public class Args_Procedure : Args
    {
        public string procedure_id;
        public bool true_начали_false_снять_отметку_о_подаче;

        public override void fill_from(Dictionary<string, string> url_args)
        {
            url_args.TryGetValue("procedure", out procedure_id);

            string arg; 
            // The flag is false only when "started" is present and equals "false", ignoring case.
            // A missing key, "true", "0" or "no" all give true. For example, started=FALSE clears
            // the flag, while started=no keeps it true.
            this.true_начали_false_снять_отметку_о_подаче = !url_args.TryGetValue("started", out arg) || !string.Equals(arg, "false", System.StringComparison.OrdinalIgnoreCase);

        }
        public static implicit operator Args_Procedure(Dictionary<string, string> url_args) { return Args.from<Args_Procedure>(url_args); }
    }


}
