/*
 * Resolves text into a family member, optionally calling back with the result. It also declares
 * the same normalize, subdivision search and country members as IAddressProvider2.
 */
using System;
using System.Collections.Generic;
using OBVEVO.Domain.PassportDocument;

namespace DataAccess2
{
	public interface IAddressResolver
	{
		FamilyMember Resolve(string text, FamilyMember member, Action<FamilyMember> onResolved = null);
		OBVEVO.Domain.Address.Address Normalize(OBVEVO.Domain.Address.Address address);
		IEnumerable<SubdivisionInfo> FindSubdivisions(string code, string name = null);
		string GetCountry();
	}
}
