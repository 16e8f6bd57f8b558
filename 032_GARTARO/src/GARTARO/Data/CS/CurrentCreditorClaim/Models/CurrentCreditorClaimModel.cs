/*
 * Groups a creditor registry data set, an account data set and a list of selection entries into
 * one container with settable properties and no logic.
 */
using System.Collections.Generic;
using GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty;
using OBVEVO.Data;

namespace GARTARO.Data.CS.CurrentCreditorClaim.Models
{
    public class CurrentCreditorClaimModel
    {
        public CreditorRegistryDS RegistryDS { get; set; }
        public AccountDS AccDS { get; set; }
        public List<SelectionInfo> SelectionList { get; set; }
    }
}
