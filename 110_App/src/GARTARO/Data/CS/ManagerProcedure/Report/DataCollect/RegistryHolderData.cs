/*
 * Builds the registry-holder block (Реестродержатель) of the procedure report. Collect takes the
 * name and address either from the debtor record, when Column08 is null, or from a contact loaded
 * by IdentifierValue3, and declines names into the accusative case. It then fills the contract and
 * insurance fields from the row's RegistryOwnerJson when that is present.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using AmaCore;
using App.Data4;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Newtonsoft.Json;
using PersonalPropertyReports;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Procedures;
using System.Collections.Generic;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    class RegistryHolderData
    {
        public static Реестродержатель Collect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
        {
            string договор_наименование = null;
            string договор_Номер = null;
            string договор_Дата = null;
            // The insurance object is always returned non-null; its fields stay unset when there
            // is no registry-owner JSON.
            Страхование страхование = new Страхование();

            string fio;
            string address;

            if (manProcRow.IsColumn08Null())
            {
                // Only the first Managers row of the debtor is used, and indexing throws if there
                // is none.
                var citizenDebtorsDebtorRow = DebtorRepository2.LoadByDebtor(manProcRow.DebtorId).Managers[0];
                var citizenDebtorsDebtorFio = FioDeclension.Decline(citizenDebtorsDebtorRow);
                // By default the declined full name is prefixed with the declined lower-case
                // ownership name of the procedure type and ends with a period. OmitProcedureTitle
                // keeps only the declined full name, with no period.
                fio = $"{TextUtils.DeclinePhrase(RecordHelper.GetOwnershipName(manProcRow.ProcedureTypeId).ToLower(), Padezh.Accusative)} " + $"{DeclensionExtensions.DeclineFullName(citizenDebtorsDebtorFio, Padezh.Accusative)}.";
                if (manProcRow.OmitProcedureTitle)
                {
                    fio = DeclensionExtensions.DeclineFullName(citizenDebtorsDebtorFio, Padezh.Accusative);
                }
                // The address fields used depend on the debtor type in Column29; any other type
                // gets an empty address.
                switch (citizenDebtorsDebtorRow.Column29)
                {
                    case (int)DebtorTypeKey.FL:
                        address = TextUtils.JoinParts(citizenDebtorsDebtorRow.Column07, citizenDebtorsDebtorRow.Column06,
                            citizenDebtorsDebtorRow.Column08, citizenDebtorsDebtorRow.Column09, TextUtils.JoinMode.Standard);
                        break;
                    case (int)DebtorTypeKey.SK:
                        address = TextUtils.JoinParts(citizenDebtorsDebtorRow.Column22, citizenDebtorsDebtorRow.Column21,
                            citizenDebtorsDebtorRow.Column23, citizenDebtorsDebtorRow.Column24, TextUtils.JoinMode.Standard);
                        break;
                    case (int)DebtorTypeKey.KF_KKh:
                        address = citizenDebtorsDebtorRow.Column25;
                        break;
                    default:
                        address = string.Empty;
                        break;
                }
            }
            else
            {
                var orgRegistry = AddressRepository.LoadByKey(manProcRow.IdentifierValue3, null, null).Contacts[0];
                // The contact name gets a trailing period. Only contacts of type Person2 are
                // declined, and the gender flag passed is the negation of IsFemale.
                fio = $"{orgRegistry.Name}.";

                if (orgRegistry.TypeId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2))
                {
                    fio = TitleDeclensionFormatter.Decline(fio, Padezh.Accusative, !orgRegistry.IsFemale);
                }

                address = TextUtils.JoinParts(orgRegistry.AddressPart1, orgRegistry.AddressPart2,
                            orgRegistry.AddressPart3, orgRegistry.AddressPart4, TextUtils.JoinMode.Standard);
            }

            if (!manProcRow.IsRegistryOwnerJsonNull())
            {
                var registryOwner = JsonConvert.DeserializeObject<RegistryOwner>(manProcRow.RegistryOwnerJson);

                договор_наименование = registryOwner.OwnerContractName;
                договор_Номер = registryOwner.OwnerContractNumber;
                // The contract date stays null when OwnerContractDate is null.
                договор_Дата = registryOwner.OwnerContractDate?.ToShortDateString();

                // The insurance text joins only the parts that are present, separated by spaces,
                // with a final period. For example, a name, number 7 and a date give "name № 7 от
                // <short date> г."; with no parts the text is null.
                List<string> insureInfo = new List<string>();

                if (!string.IsNullOrEmpty(registryOwner.InsuranceContractName))
                {
                    insureInfo.Add(registryOwner.InsuranceContractName);
                }
                if (!string.IsNullOrEmpty(registryOwner.InsuranceContractNumber))
                {
                    insureInfo.Add($"№ {registryOwner.InsuranceContractNumber}");
                }
                if (registryOwner.InsuranceContractDate != null)
                {
                    insureInfo.Add("от " + registryOwner.InsuranceContractDate?.ToShortDateString() + " г");
                }

                страхование.Договор = insureInfo.Count > 0 ? string.Join(" ", insureInfo) + "." : null;
                страхование.Страховщик = registryOwner.InsuranceСompanyName;
            }

            return new Реестродержатель
            {
                ФИО = fio,
                Адрес = address,
                Наименование_договора = договор_наименование,
                Номер_договора = договор_Номер,
                Дата_договора = договор_Дата,
                Страхование = страхование
            };
        }
    }
}
