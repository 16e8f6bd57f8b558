/*
 * Defines the typed argument objects that ForScripting creates from an ajax request. Query-string
 * arguments derive from valvinia.bend.Args: fill_from reads named keys with TryGetValue, and an
 * implicit conversion from a Dictionary builds them through Args.from. Post-body arguments are
 * deserialized from a JSON string by one shared JavaScriptSerializer with a raised length limit. A
 * missing key leaves a string field null.
 */
using System;
using System.Collections.Generic;

namespace valvinia.mod.welrinix {
	
	public class Args_Должник : valvinia.bend.Args {
		public override void fill_from(System.Collections.Generic.Dictionary<string,string> url_args) {
			// TryGetValue sets the out field to null when the key is absent, so a missing debtor
			// key reaches GetProcedureInfo as null.
			url_args.TryGetValue("debtor[inn]" ,out ИНН  );
			url_args.TryGetValue("debtor[snils]",out Снилс);
			url_args.TryGetValue("debtor[ogrn]" ,out Огрн );
		}
		public static implicit operator Args_Должник(System.Collections.Generic.Dictionary<string,string> url_args) {
			return valvinia.bend.Args.from<Args_Должник>(url_args);
		}
		public string ИНН;
		public string Снилс;
		public string Огрн;
	}

    public class Args_ИНН : valvinia.bend.Args {
        public override void fill_from(System.Collections.Generic.Dictionary<string, string> url_args) {
            url_args.TryGetValue("inn", out ИНН);
        }
        public static implicit operator Args_ИНН(System.Collections.Generic.Dictionary<string, string> url_args) {
            return valvinia.bend.Args.from<Args_ИНН>(url_args);
        }
        public string ИНН;
    }

    public class Args_OpenLink : valvinia.bend.Args {
        public override void fill_from(System.Collections.Generic.Dictionary<string, string> url_args) {
            url_args.TryGetValue("url", out url);
        }
        public static implicit operator Args_OpenLink(System.Collections.Generic.Dictionary<string, string> url_args) {
            return valvinia.bend.Args.from<Args_OpenLink>(url_args);
        }
        public string url;
    }

    public class Args_Thumbprint : valvinia.bend.Args {
        public override void fill_from(System.Collections.Generic.Dictionary<string, string> url_args) {
            url_args.TryGetValue("thumbprint", out thumbprint);
        }
        public static implicit operator Args_Thumbprint(System.Collections.Generic.Dictionary<string, string> url_args) {
            return valvinia.bend.Args.from<Args_Thumbprint>(url_args);
        }
        public string thumbprint;
    }

    public class Args_ИгнорВалидации : valvinia.bend.Args {
        public override void fill_from(System.Collections.Generic.Dictionary<string, string> url_args) {
            // The flag is set only when the key exists and Boolean.TryParse succeeds. That accepts
            // "true" or "false" in any case and with surrounding whitespace. For example, "TRUE"
            // gives true, while "1" or a missing key leaves false.
            if (url_args.TryGetValue("ignoreValidation", out string ignoreValidation) && Boolean.TryParse(ignoreValidation, out bool _ignoreValidation)) {
                ИгнорироватьВалидацию = _ignoreValidation;
            }
        }
        public static implicit operator Args_ИгнорВалидации(System.Collections.Generic.Dictionary<string, string> url_args) {
            return valvinia.bend.Args.from<Args_ИгнорВалидации>(url_args);
        }
        /// <summary>
        /// The private setter means only fill_from can change the flag from its default of false.
        /// </summary>
        public bool ИгнорироватьВалидацию { get; private set; }
    }

    public class Args_ИНН_должника_ИНН_АУ : valvinia.bend.Args {
        public override void fill_from(System.Collections.Generic.Dictionary<string, string> url_args) {
            // These plain "debtor" and "manager" keys differ from the bracketed debtor[...] keys
            // that the page URL carries.
            url_args.TryGetValue("debtor", out ИНН_должника);
            url_args.TryGetValue("manager", out ИНН_АУ);
        }
        public static implicit operator Args_ИНН_должника_ИНН_АУ(System.Collections.Generic.Dictionary<string, string> url_args) {
            return valvinia.bend.Args.from<Args_ИНН_должника_ИНН_АУ>(url_args);
        }
        public string ИНН_должника;
        public string ИНН_АУ;
    }

    public class Json_args_with_large_data {
        /// <summary>
        /// Every derived argument class shares this single serializer, which is created once in the
        /// static constructor.
        /// </summary>
        static protected System.Web.Script.Serialization.JavaScriptSerializer js_serializer;
        static Json_args_with_large_data() {
            js_serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
            // 30 * 1024 * 1024 = 31,457,280 characters of JSON. Longer input makes Deserialize
            // throw instead of returning a result.
            js_serializer.MaxJsonLength = 30 * 1024 * 1024; // Устанавливаем ограничение на размер закладваемого файла до 30 Мб
        }
    }

    public class Args_document : Json_args_with_large_data {
        public static Args_document from(string post_data) {
            // Malformed JSON makes Deserialize throw, and the exception propagates out of the
            // dispatcher call.
            return new Args_document { document = js_serializer.Deserialize<torlavan.models.documents.DocumentInfo>(post_data) };
        }
        /// <summary>
        /// This string conversion is what ForScripting's cast of post_data.ToString() invokes.
        /// </summary>
        public static implicit operator Args_document(string post_data) {
            return from(post_data);
        }
        //
        public torlavan.models.documents.DocumentInfo document;
    }

    public class Args_FileInfo : Json_args_with_large_data {
        public static Args_FileInfo from(string post_data) {
            // This follows the same JSON path as Args_document and produces the file data for the
            // "signing" action.
            return new Args_FileInfo { fileInfo = js_serializer.Deserialize<torlavan.models.dosign.FileInfo>(post_data) };
        }
        public static implicit operator Args_FileInfo(string post_data) {
            return from(post_data);
        }
        //
        public torlavan.models.dosign.FileInfo fileInfo;
    }
}
