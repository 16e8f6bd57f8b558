/*
 * Typed argument holders for ajax actions: each class copies named keys from a string-to-string
 * URL argument dictionary into public string fields. An implicit conversion from that dictionary
 * lets callers pass the raw dictionary wherever the typed object is expected. Args_document is
 * built from a JSON post body instead. A key missing from the dictionary leaves its field null,
 * because TryGetValue writes the default value on a miss.
 */
namespace valvinia.mod.soldebex
{
  using Dictionary = System.Collections.Generic.Dictionary<string, string>;
  using bend = valvinia.bend;
  using JavaScriptSerializer = System.Web.Script.Serialization.JavaScriptSerializer;

  public class Args_Sections : bend.Args
  {
    public string procedure_id;
    public string announcement_type;
    public string query;

    /// <summary>
    /// Each lookup is independent: a request with only q=abc gives query "abc", while procedure_id
    /// and announcement_type stay null. The procedure key here is id_procedure, but the publication
    /// classes read procedure.
    /// </summary>
    public override void fill_from(Dictionary url_args)
    {
      url_args.TryGetValue("id_procedure", out procedure_id);
      url_args.TryGetValue("ptype", out announcement_type);
      url_args.TryGetValue("q", out query);
    }

    /// <summary>
    /// Delegates to the base class helper for this type, so a raw URL dictionary can be passed
    /// straight to a method that takes Args_Sections.
    /// </summary>
    static public implicit operator Args_Sections(Dictionary url_args)
    {
      return from<Args_Sections>(url_args);
    }
  }

  public class Args_PublicationAccount : bend.Args
  {
    public string procedure_id;
    public string date_time;
    public string message;
    public string publish_newspaper_num;
    public string publish_advertisment_num;

    /// <summary>
    /// URL keys and field names differ here: publish_date fills date_time and content fills
    /// message.
    /// </summary>
    public override void fill_from(Dictionary url_args)
    {
      url_args.TryGetValue("procedure", out procedure_id);
      url_args.TryGetValue("publish_date", out date_time);
      url_args.TryGetValue("publish_np_num", out publish_newspaper_num);
      url_args.TryGetValue("publish_ad_num", out publish_advertisment_num);
      url_args.TryGetValue("content", out message);
    }

    static public implicit operator Args_PublicationAccount(Dictionary url_args)
    {
      return from<Args_PublicationAccount>(url_args);
    }
  }

  public class Args_Publication : bend.Args
  {
    public string procedure_id;
    public string section;
    public string ptype;

    public override void fill_from(Dictionary url_args)
    {
      url_args.TryGetValue("procedure", out procedure_id);
      url_args.TryGetValue("section", out section);
      url_args.TryGetValue("ptype", out ptype);
    }

    static public implicit operator Args_Publication(Dictionary url_args)
    {
      return from<Args_Publication>(url_args);
    }
  }

  public class Args_ИНН : bend.Args
  {
    public string ИНН;

    public override void fill_from(Dictionary url_args)
    {
      url_args.TryGetValue("inn", out ИНН);
    }

    static public implicit operator Args_ИНН(Dictionary url_args)
    {
      return from<Args_ИНН>(url_args);
    }
  }

  public class Args_Manager_ИНН : bend.Args
  {
    public string ИНН;

    public override void fill_from(Dictionary url_args)
    {
      // Reads manager_inn into a field named ИНН, so this class and Args_ИНН share a field name
      // but read different URL keys.
      url_args.TryGetValue("manager_inn", out ИНН);
    }

    static public implicit operator Args_Manager_ИНН(Dictionary url_args)
    {
      return from<Args_Manager_ИНН>(url_args);
    }
  }

  public class Args_Procedures: bend.Args
  {
    public string Запрос;
    public string manager_inn;

    public override void fill_from(Dictionary url_args)
    {
      url_args.TryGetValue("q", out Запрос);
      url_args.TryGetValue("manager_inn", out manager_inn);
    }

    static public implicit operator Args_Procedures(Dictionary url_args)
    {
      return from<Args_Procedures>(url_args);
    }
  }

  public class Args_ИНН_должника_ИНН_АУ : bend.Args
  {
    public string ИНН_должника;
    public string ИНН_АУ;

    public override void fill_from(Dictionary url_args)
    {
      url_args.TryGetValue("debtor", out ИНН_должника);
      url_args.TryGetValue("manager", out ИНН_АУ);
    }

    static public implicit operator Args_ИНН_должника_ИНН_АУ(Dictionary url_args)
    {
      return from<Args_ИНН_должника_ИНН_АУ>(url_args);
    }
  }

  public class Args_document
  {
    public string filename;
    public string file_body_html;

    /// <summary>
    /// One serializer instance, held in this static field, is shared by every call.
    /// </summary>
    static JavaScriptSerializer js_serializer = new JavaScriptSerializer();

    static public Args_document from(string post_data)
    {
      // JSON properties are matched to the public fields by name, so a body with filename and
      // file_body_html fills both, and an absent property leaves its field null.
      return js_serializer.Deserialize<Args_document>(post_data);
    }

    static public implicit operator Args_document(string post_data)
    {
      return Args_document.from(post_data);
    }

  }
}
