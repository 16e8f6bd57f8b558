/*
 * Typed operations for editing a relative: the person editor takes a web form path and a model,
 * with address editing and subdivision search beside it.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices.ComTypes;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.PassportDocument;
using GARTARO.Debtor.Seed.Model;

namespace GARTARO.Debtor.Seed.Interfaces
{
    public interface IRelativePropsController
    {
        RelativePersonModel EditRelativePerson(string webFormsPath, RelativePersonModel model, Action<RelativePersonModel> successCallback = null);
        Address EditAddress(Address model);
        IEnumerable<SubdivisionInfo> GetSubdivisionByQuery(string query, string code = null);
        string GetSearchOptions();
    }
}
