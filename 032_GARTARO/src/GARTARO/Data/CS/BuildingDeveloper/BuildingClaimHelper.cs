/*
 * Turns a creditor claim row into the claim objects used for an extract, formatting sums as text
 * with a fixed ruble unit. The building-claim path reads premise details from JSON stored in the
 * row. It adds the building's address when a building row is given and picks the claim kind from
 * the premise type.
 */
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Domain.RegistryBuilding.ExtractFund;
using OBVEVO.Domain.RegistryBuilding.Premise;

using Newtonsoft.Json;

namespace GARTARO.Data.CS.BuildingDeveloper
{
    public static class BuildingClaimHelper
    {
        public static ExtractFundBuildingClaim ToExtractFundBuildingClaim(this CreditorRegistryDS.CreditorClaimRow claimRow, BuildingDS.BuildingRow buildingRow)
        {
            const string currencyUnit = "руб.";

            var claim = new ExtractFundPremiseData();
            if (!claimRow.Isbuilding_premise_infoNull())
            {
                // Deserialising replaces the default object; a JSON literal null keeps the default.
                claim = JsonConvert.DeserializeObject<ExtractFundPremiseData>(claimRow.building_premise_info) ?? new ExtractFundPremiseData();
            }
            claim.CurrencyUnit = currencyUnit;
            if (buildingRow != null)
            {
                // Without a building row, the address is whatever the JSON supplied, or the
                // default.
                claim.BuildingAddress = StringUtils.GetFullAddress(buildingRow.post_index, buildingRow.province, buildingRow.city, buildingRow.address);
            }

            string kind = string.Empty;
            // Non-residential premises and storerooms share one kind, and parking spaces get their
            // own. Any other value, including an unset type, falls to the residential text.
            switch (claim.PremiseType)
            {
                case PremiseTypeEnum.NonResidential:
                case PremiseTypeEnum.Storeroom:
                    kind = "Требование о передаче нежилого помещения";
                    break;
                case PremiseTypeEnum.ParkingSpace:
                    kind = "Требование о передаче машино-места";
                    break;
                default:
                    kind = "Требование о передаче жилого помещения";
                    break;
            }


            // N2 gives two decimals with the current culture's separators, so 1234.5 becomes
            // 1,234.50 under an invariant-style culture before the unit is appended.
            return new ExtractFundBuildingClaim
            {
                Kind = kind,
                Sum = claimRow.building_sum.ToString("N2") + " " + currencyUnit,
                Rest = claimRow.building_rest.ToString("N2") + " " + currencyUnit,
                Reason = claimRow.claim,
                PremiseData = claim
            };
        }

        /// <summary>
        /// Simpler form for claims not tied to a building: the commitment text becomes the kind,
        /// and claim_sum is formatted the same way.
        /// </summary>
        public static ExtractFundClaim ToExtractFundClaim(this CreditorRegistryDS.CreditorClaimRow claimRow)
        {
            return new ExtractFundClaim
            {
                Kind = claimRow.commitment,
                Sum = claimRow.claim_sum.ToString("N2") + " руб."
            };
        }

    }
}
