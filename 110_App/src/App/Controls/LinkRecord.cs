/*
 * Holds email, phone and fax. Phone is read-only and is written only through the write-only Rel,
 * while Email and Fax read and write directly.
 */
using App.Binding;

namespace App.Controls
{
  public class LinkRecord : IContactDetails
  {
    string email;
    string phone;
    string fax;

    public string Email
    {
      get
      {
        return this.email;
      }
      set
      {
        this.email = value;
      }
    }

    public string Phone
    {
      get
      {
        return this.phone;
      }
    }

    public string Rel
    {
      set
      {
        this.phone = value;
      }
    }

    public string Fax
    {
      get
      {
        return this.fax;
      }
      set
      {
        this.fax = value;
      }
    }
  }
}
