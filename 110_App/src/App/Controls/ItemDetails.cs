/*
 * Person record whose surname, given name and middle name start at the value StringTable.ao()
 * returns.
 */
using System;
using App.Binding;
using App.Resources;

namespace App.Controls
{
  public class ItemDetails : IPersonRecord
  {
    string surname = StringTable.ao();
    string givenName = StringTable.ao();
    /// <summary>
    /// Starts as DateTime.MinValue wrapped in a nullable, so BirthDate.HasValue is true on a new
    /// record. Only an explicit null clears it.
    /// </summary>
    DateTime? birthDate = new DateTime?(DateTime.MinValue);
    string middleName = StringTable.ao();

    public string Surname
    {
      get
      {
        return this.surname;
      }
      set
      {
        this.surname = value;
      }
    }

    public string GivenName
    {
      get
      {
        return this.givenName;
      }
      set
      {
        this.givenName = value;
      }
    }

    public DateTime? BirthDate
    {
      get
      {
        return this.birthDate;
      }
      set
      {
        this.birthDate = value;
      }
    }

    public string MiddleName
    {
      get
      {
        return this.middleName;
      }
      set
      {
        this.middleName = value;
      }
    }
  }
}
