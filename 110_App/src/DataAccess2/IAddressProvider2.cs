/*
 * Address contract: normalize an address, report a country string, and search subdivisions by code
 * with an optional name.
 */
using System.Collections.Generic;
using OBVEVO.Domain.PassportDocument;

namespace DataAccess2
{
	public interface IAddressProvider2
	{
		OBVEVO.Domain.Address.Address Normalize(OBVEVO.Domain.Address.Address address);
		string GetCountry();
		IEnumerable<SubdivisionInfo> FindSubdivisions(string code, string name = null);
	}
}
