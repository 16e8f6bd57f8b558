/*
 * Builds the ajax dispatcher for a backend. The dispatcher maps each action name to an IBackend
 * call and converts the request into the typed argument object that call needs. Unmatched actions
 * fall through to a handler that throws. The result is wrapped so that exceptions go to the
 * backend's registrar, then passed to execute_ajax.
 */
namespace valvinia.mod.welrinix {
	public class ForScripting : valvinia.wbi.ForScripting {
		public static valvinia.wbi.ajax.task.Execute Execute_ajax_action_for(IBackend back) {
			return valvinia.wbi.ForScripting.execute_ajax(
				valvinia.wbi.ForScripting.Регистрируя_Exception(
					back
					,known_actions(back, valvinia.wbi.ForScripting.throw_unexpected_action())
				)
			);
		}
		public static actions known_actions(IBackend over, valvinia.wbi.ForScripting.actions for_unknown) {
			return (p) => {
				switch(p.action) {
				// Casting post_data to object and calling ToString yields a string, which the
				// implicit string conversion turns into JSON-deserialized Args_document. Void
				// actions answer null.
				case "document.save"            : over.document_save((Args_document)((object)p.post_data).ToString()); return null;
				// The casts from url_args select the implicit Dictionary conversions in args.cs,
				// which read named query keys.
				case "manager.info"             : return over.GetManagerInfo  ((Args_ИНН      )p.url_args);
				case "debtor.info"              : return over.GetProcedureInfo((Args_Должник  )p.url_args);
				case "signing.certs"            : return over.GetSigningCerts ((Args_ИгнорВалидации )p.url_args);
				case "signing"                  : return over.DoSigning       ((Args_FileInfo )((object)p.post_data).ToString());
				case "welrinix_open_web"            : over.OpenLink((Args_OpenLink)p.url_args); return null;
				case "show.cert"                : over.ShowCertificate((Args_Thumbprint)p.url_args); return null;
				}
				return for_unknown(p);
			};
		}
	}
}
