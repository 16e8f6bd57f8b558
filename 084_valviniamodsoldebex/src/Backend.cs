/*
 * Backend implements IBackend by unpacking each typed argument object and passing its fields
 * positionally to the bind_ama.IМетоды instance given at construction. It returns that instance's
 * model unchanged. Exceptions handed to Зарегистрировать are written to the class logger at error
 * level.
 */
namespace valvinia.mod.soldebex
{
  using qualavik = valvinia.mod;
  using string32 = System.String;
  using ILog = log4net.ILog;
  using Exception = System.Exception;
  using base64_1 = System.String;
  using seed = torlavan;
  using Number = System.Int64;
  using LogManager = log4net.LogManager;
  using IFormat = System.String;
  using ASCIIEncoding = System.Text.ASCIIEncoding;
  using base64_2 = System.String;
  using models = torlavan.models;

  public interface IBackend: valvinia.wbi.ForScripting.IРегистратор_исключений
  {
    void document_save(Args_document post_data);

    models.Procedure GetProcedures(Args_Procedures args);

    models.Advertisement Sections(Args_Sections args);
    models.Publication GetPublication(Args_Publication args);

    models.Signature GetSignature(Args_Manager_ИНН args);
    models.AccountPublicationResult AccountPublication(Args_PublicationAccount args_PublicationAccount);
  }

  public class Backend: IBackend, wbi.ForScripting.IРегистратор_исключений
  {
    static private ILog log = LogManager.GetLogger(typeof (Backend));

    private bind_ama.IМетоды m_external_methods;

    /// <summary>
    /// With this constructor m_external_methods stays null, so each forwarding method would throw
    /// NullReferenceException; only Зарегистрировать does useful work.
    /// </summary>
    public Backend()
    {}

    public Backend(bind_ama.IМетоды external_methods)
    {
      m_external_methods = external_methods;
    }

    public void document_save(Args_document post_data)
    {}

    public void Зарегистрировать(Exception ex)
    {
      log.Error("Uncatched exception", ex);
    }

    public models.Procedure GetProcedures(Args_Procedures args)
    {
      // The external method takes the manager INN first and the query second, the reverse of the
      // field order in Args_Procedures.
      return m_external_methods.GetProcedures(args.manager_inn, args.Запрос);
    }

    public models.Advertisement Sections(Args_Sections args)
    {
      return m_external_methods.Sections(args.procedure_id, args.announcement_type, args.query);
    }

    public models.Publication GetPublication(Args_Publication args)
    {
      return m_external_methods.GetPublication(args.procedure_id, args.section, args.ptype);
    }



    /// <summary>
    /// Only the value of the manager_inn URL key reaches the external call, through the ИНН field.
    /// </summary>
    public models.Signature GetSignature(Args_Manager_ИНН ИНН)
    {
      return m_external_methods.GetSignature(ИНН.ИНН);
    }

    public models.AccountPublicationResult AccountPublication(Args_PublicationAccount args_PublicationAccount)
    {
      // All five values are strings passed by position, so this order of procedure, date,
      // newspaper number, advertisement number and message must match the external signature.
      return m_external_methods.AccountPublication(
        args_PublicationAccount.procedure_id,
        args_PublicationAccount.date_time,
        args_PublicationAccount.publish_newspaper_num,
        args_PublicationAccount.publish_advertisment_num,
        args_PublicationAccount.message);
    }
  }
}
