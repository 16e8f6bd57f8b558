/*
 * Extension methods that turn a creditor registry row into claim objects for a fund extract. The
 * building claim reads premise details from JSON stored on the row, labels the claim by premise
 * type, and formats the amounts as text with a currency unit appended.
 */
using AmaCore;
using App.Resources;
using CreditorRegistry;
using Newtonsoft.Json;
using OBVEVO.Domain.RegistryBuilding.ExtractFund;
using OBVEVO.Domain.RegistryBuilding.Premise;

namespace Accounts
{
    /// <summary>
    /// Преобразование записей реестра в требования для выписки
    /// </summary>
    public static class ExtractFundMapping
    {
        public static ExtractFundBuildingClaim ToBuildingClaim(this CreditorRegistryDataSet.CreditorRegistryRow entry, ClaimLedger.BuildingLocation location)
        {
            // One currency string is used both inside the premise data and as the suffix of both
            // formatted amounts, so they always agree.
            string currency = StringTable.nH();
            var premiseData = new ExtractFundPremiseData();
            // JSON holding null text leaves the default premise data in place.
            if (!entry.IsField10Null())
            {
                premiseData = JsonConvert.DeserializeObject<ExtractFundPremiseData>(entry.PostalCode2) ?? new ExtractFundPremiseData();
            }
            // Set after deserialization so the stored JSON cannot override the currency unit.
            premiseData.CurrencyUnit = currency;
            if (location != null)
            {
                // With a null location the address from the JSON, or the default, is kept.
                premiseData.BuildingAddress = TextUtils.JoinWithSeparators(location.Region, location.City, location.Street, location.House);
            }

            string kind = string.Empty;
            // NonResidential and Storeroom share one label, ParkingSpace has its own, and every
            // other type, including an unset one, gets the default label.
            switch (premiseData.PremiseType)
            {
                case PremiseTypeEnum.NonResidential:
                case PremiseTypeEnum.Storeroom:
                    kind = StringTable.cej();
                    break;
                case PremiseTypeEnum.ParkingSpace:
                    kind = StringTable.ceK();
                    break;
                default:
                    kind = StringTable.cek();
                    break;
            }

            // Sum is built from Balance2 and Rest from Total, each formatted with the same format
            // string, then a separator and the currency.
            return new ExtractFundBuildingClaim
            {
                Kind = kind,
                Sum = entry.Balance2.ToString(StringTable.sq()) + StringTable.d() + currency,
                Rest = entry.Total.ToString(StringTable.sq()) + StringTable.d() + currency,
                Reason = entry.Address,
                PremiseData = premiseData
            };
        }

        public static ExtractFundClaim ToClaim(this CreditorRegistryDataSet.CreditorRegistryRow entry)
        {
            // The plain claim carries no premise data, and its amount gets a fixed suffix instead
            // of the currency string.
            return new ExtractFundClaim
            {
                Kind = entry.Title2,
                Sum = entry.Fee2.ToString(StringTable.sq()) + StringTable.aGh()
            };
        }
    }
}
