/*
 * Address contracts: a base holding zip code, address line and city, extended either with a
 * free-text province or with a province held as an IProvince object.
 */
namespace OBVEVO.Common.CS.USettings
{
  public interface IAddressWithCustomProvince : IAddressWithoutProvince
  {
    string Province
    {
      get;
      set;
    }
  }

  public interface IAddressWithoutProvince
  {
    string ZipCode
    {
      get;
      set;
    }

    string AddressLine
    {
      get;
      set;
    }

    string City
    {
      get;
      set;
    }
  }

  public interface IAddressWithFixedProvince : IAddressWithoutProvince
  {
    IProvince ProvinceForEdit
    {
      get;
      set;
    }
  }
}
