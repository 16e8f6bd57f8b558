/*
 * Holds the optional search filters for a contact listing request as ten independent string
 * properties, each a plain get/set over its own backing field with no validation, so any of them
 * may be left null or empty. ContactService2.GetContacts reads every field, URL-escapes it and
 * turns a null into an empty value, so callers set only the filters they need.
 */
namespace Api
{
  /// <summary>
  /// Параметры запроса контактов
  /// </summary>
  public sealed class ContactQuery
  {
    /// <summary>
    /// Backing fields start as null; nothing here trims or checks format, so values such as Inn or
    /// Ogrn reach the query exactly as assigned.
    /// </summary>
    private string _name;
    private string _email;
    private string _phone;
    private string _company;
    private string _inn;
    private string _ogrn;
    private string _okpo;
    private string _region;
    private string _site;
    private string _comment;

    public string Name
    {
      get { return _name; }
      set { _name = value; }
    }

    public string Email
    {
      get { return _email; }
      set { _email = value; }
    }

    public string Phone
    {
      get { return _phone; }
      set { _phone = value; }
    }

    public string Company
    {
      get { return _company; }
      set { _company = value; }
    }

    /// <summary>
    /// ИНН
    /// </summary>
    public string Inn
    {
      get { return _inn; }
      set { _inn = value; }
    }

    /// <summary>
    /// ОГРН
    /// </summary>
    public string Ogrn
    {
      get { return _ogrn; }
      set { _ogrn = value; }
    }

    /// <summary>
    /// ОКПО
    /// </summary>
    public string Okpo
    {
      get { return _okpo; }
      set { _okpo = value; }
    }

    public string Region
    {
      get { return _region; }
      set { _region = value; }
    }

    public string Site
    {
      get { return _site; }
      set { _site = value; }
    }

    public string Comment
    {
      get { return _comment; }
      set { _comment = value; }
    }
  }
}
