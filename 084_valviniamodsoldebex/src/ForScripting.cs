/*
 * Builds the ajax dispatcher, a switch on the action name that routes each request to an IBackend
 * method and sends unknown names to throw_unexpected_action. Execute_ajax_action_for passes that
 * switch, together with the backend, through Регистрируя_Exception and then execute_ajax.
 */
namespace valvinia.mod.soldebex
{
  using Регистратор_исключений = Backend;
  using Type = System.Type;
  using wbi = valvinia.wbi;
  using wparams = valvinia.wbi.ForScripting.wparams;

  public class ForScripting: wbi.ForScripting
  {
    static public wbi.ajax.task.Execute Execute_ajax_action_for(IBackend back)
    {
      var ajax_action = execute_ajax(
        Регистрируя_Exception(back,
          known_actions(back, throw_unexpected_action())
        )
      );
      return ajax_action;
    }

    static public actions known_actions(IBackend over, actions for_unknown)
    {
      actions r = p =>
      {
        object o;
        switch (p.action)
        {

          // The post body is turned into a string, then into Args_document by the implicit
          // conversion, which parses it as JSON; this action yields null.
          case "document.save":
            over.document_save(
              p.post_data.ToString()
            );
            o = null;
            break;

          case "ama.procedure.select2":
            // p.url_args is converted to the parameter type by that Args class's implicit
            // operator, and the returned model becomes the action result.
            o = over.GetProcedures(p.url_args);
          break;

          case "ama.publication.seed":
            o = over.GetPublication(p.url_args);
          break;

          case "ama.section.select2":
            o = over.Sections(p.url_args);
          break;

          case "ama.publication.signature":
            o = over.GetSignature(p.url_args);
          break;

          case "ama.publication.accounted":
            o = over.AccountPublication(p.url_args);
          break;

          default:
            o = for_unknown(p);
          break;
        }
        return o;
      };
      return r;
    }

  }
}
