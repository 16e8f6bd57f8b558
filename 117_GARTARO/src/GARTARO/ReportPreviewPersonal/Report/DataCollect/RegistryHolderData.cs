/*
 * Collects the registry-holder block of a report: names, post, address, contract and insurance
 * details. When the manager procedure has no owner contact, the manager's own data fill the block.
 * Otherwise the owner contact fills it, and contract and insurance text come from the JSON in
 * owner_info. The two Collect overloads differ only in their source: one loads manager and contact
 * rows through the BO classes, while the other reads them from a preloaded report data buffer and
 * opens its own connection for name declension.
 */
namespace GARTARO.ReportPreviewPersonal.Report.DataCollect
{
    using GARTARO.DBHelpers;
    using GARTARO.NameDeclension.Core;
    using GARTARO.ReportPreviewPersonal.Models;
    using GARTARO.ReportPreviewPersonal.Report.Models;

    using Interop.Datamart;

    using Newtonsoft.Json;

    using OBVEVO.Common;
    using OBVEVO.Data;
    using OBVEVO.Data.BO;
    using static OBVEVO.Data.ContactDS;
    using OBVEVO.Domain.Procedures;

    using System;
    using System.Collections.Generic;
    using System.Data;
    /// <summary>
    /// Holds no state; every value is local to a single Collect call.
    /// </summary>
    public class RegistryHolderData
    {
        /// <summary>
        /// Builds the block from a procedure row, querying manager or contact data only for the
        /// branch that applies.
        /// </summary>
        public static Реестродержатель Collect(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            string registryHolderFullNameImenit;
            string registryHolderName;
            string registryHolderFullName;
            // The post stays empty unless the manager branch sets it. The contract fields stay
            // null unless owner_info is read.
            string registryHolderPost = string.Empty;
            string registryHolderAddress;
            string registryHolderContract = null;
            string contractNumber = null;
            string contractDate = null;
            // An insurance object is always returned, and it stays empty when no owner_info
            // applies.
            Страхование страхование = new Страхование();
            if (manProcRow.Isowner_contact_idNull())
            {
                // Takes the first manager row for manager_id. An empty result would throw on index
                // 0.
                ManagerDS.ManagerRow manRow = ManagerBO.GetById(manProcRow.manager_id).Manager[0];
                var managerDeclendedName = ManagerDeclension.GetNameDeclension(manRow);


                registryHolderFullName = StringUtils.FullName(manRow.firstname, manRow.middlename, manRow.lastname);
                registryHolderName = StringUtils.ShortName(
                    manRow.firstname,
                    manRow.middlename,
                    manRow.lastname);
                // Наименование receives the manager's full name declined into the ablative case,
                // while the short and full names stay undeclined.
                registryHolderFullNameImenit = managerDeclendedName
                    .GetFullName(OBVEVO.Domain.Declension.Padezh.Ablative);
                // The post is filled only when is_iomanager is false. It is the procedure's
                // manager type text, lowercased and declined into the ablative.
                if (!manProcRow.is_iomanager)
                {
                    registryHolderPost = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(DBCommon.GetManagerTypeText(manProcRow.procedure_id).ToLower(), OBVEVO.Domain.Declension.Padezh.Ablative);
                }

                // default_post_address picks the address source: 0 uses the a_ fields, 1 the h_
                // fields, 2 the ready c_address string, and any other value gives an empty
                // address.
                switch (manRow.default_post_address)
                {
                    case 0:
                        {
                            registryHolderAddress = StringUtils.Address(manRow.a_index,
                                manRow.a_region,
                                manRow.a_city,
                                manRow.a_address);
                            break;
                        }
                    case 1:
                        {
                            registryHolderAddress = StringUtils.Address(manRow.h_index,
                                manRow.h_region,
                                manRow.h_city,
                                manRow.h_address);
                            break;
                        }
                    case 2:
                        {
                            registryHolderAddress = manRow.c_address;
                            break;
                        }
                    default:
                        {
                            registryHolderAddress = string.Empty;
                            break;
                        }
                }
            }
            else
            {
                // Takes the first contact row for owner_contact_id. An empty result would throw on
                // index 0.
                ContactRow conRow = ContactBO.GetById(
                    manProcRow.owner_contact_id).Contact[0];

                registryHolderFullName = StringUtils.FullName(
                    conRow.firstname,
                    conRow.middlename,
                    conRow.lastname);
                registryHolderName = StringUtils.ShortName(
                    conRow.firstname,
                    conRow.middlename,
                    conRow.lastname);
                // Only person-type contacts get a declined full name. The last argument passes the
                // negated sex flag to the declension call.
                if (conRow.type_id == DBCommon.GetGuid(DBCommon.ContactType.Person))
                {
                    registryHolderFullNameImenit =
                    GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName
                    .GetFIOToPadezh(conRow.lastname, conRow.firstname, conRow.middlename, OBVEVO.Domain.Declension.Padezh.Ablative, !conRow.sex);
                }
                else
                {
                    // Other contacts use the short name, falling back to the full name when the
                    // short one is null or empty.
                    registryHolderFullNameImenit = (string.IsNullOrEmpty(registryHolderName)) ? registryHolderFullName : registryHolderName;
                }
                // A contact's address always comes from its post_index, region1, city and
                // a_address fields, regardless of contact type.
                registryHolderAddress = StringUtils.Address(conRow.post_index,
                    conRow.region1,
                    conRow.city,
                    conRow.a_address);
            }
            // Contract and insurance data apply only when there is an owner contact and owner_info
            // is not null. Without them those fields stay null.
            if (!manProcRow.Isowner_contact_idNull() && !manProcRow.Isowner_infoNull())
            {
                RegistryOwner regHolder = JsonConvert.DeserializeObject<RegistryOwner>(manProcRow.owner_info);
                registryHolderContract = regHolder.OwnerContractName;
                contractNumber = regHolder.OwnerContractNumber;
                // Dates use ToShortDateString, so their format follows the current culture.
                contractDate = regHolder.OwnerContractDate.HasValue ? regHolder.OwnerContractDate.Value.ToShortDateString() : null;
                // The insurance text joins whichever of the name, number and date parts are
                // present with spaces and ends with a period. Example: name Полис and number 7
                // with no date give "Полис № 7.", and no parts at all give null.
                List<string> insurance = new List<string>();
                if (!string.IsNullOrEmpty(regHolder.InsuranceContractName))
                {
                    insurance.Add(regHolder.InsuranceContractName);
                }
                if (!string.IsNullOrEmpty(regHolder.InsuranceContractNumber))
                {
                    insurance.Add($"№ {regHolder.InsuranceContractNumber}");
                }
                if (regHolder.InsuranceContractDate.HasValue)
                {
                    insurance.Add($"от {regHolder.InsuranceContractDate.Value.ToShortDateString()} г");
                }
                страхование.Договор = insurance.Count > 0 ? $"{string.Join(" ", insurance)}." : null;
                // The insurer name is copied as is and may be null.
                страхование.Страховщик = regHolder.InsuranceСompanyName;
            }
            return new Реестродержатель()
            {
                Наименование = registryHolderFullNameImenit,
                Сокр_наименование = registryHolderName,
                Полное_наименование = registryHolderFullName,
                Должность = registryHolderPost,
                Адрес = registryHolderAddress,
                Наименование_договора = registryHolderContract,
                Номер_договора = contractNumber,
                Дата_договора = contractDate,
                Страхование = страхование
            };
        }
        /// <summary>
        /// Produces the same block as the first overload, but takes the manager, procedure and
        /// contact rows from the buffer instead of BO queries.
        /// </summary>
        public static Реестродержатель Collect(GARTARO.ReportPreviewPersonal.Models.ManagerReportPreviewDataBuffer dataBuffer)
        {
            string registryHolderFullNameImenit;
            string registryHolderName;
            string registryHolderFullName;
            string registryHolderPost = string.Empty;
            string registryHolderAddress;
            string registryHolderContract = null;
            string contractNumber = null;
            string contractDate = null;
            Страхование страхование = new Страхование();
            if (dataBuffer.ManagerProcedureRow.Isowner_contact_idNull())
            {
                ManagerDS.ManagerRow manRow = dataBuffer.ManagerRow;
                OBVEVO.Domain.Declension.DeclensionFIOInfo managerDeclendedName;
                // A connection is opened from configuration only for the declension lookup and is
                // disposed as soon as that lookup returns.
                using (IDbConnection connection= DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    managerDeclendedName = ManagerDeclension.GetNameDeclension(manRow, connection);
                }
                
                registryHolderFullName = StringUtils.FullName(manRow.firstname, manRow.middlename, manRow.lastname);
                registryHolderName = StringUtils.ShortName(
                    manRow.firstname,
                    manRow.middlename,
                    manRow.lastname);
                registryHolderFullNameImenit = managerDeclendedName
                    .GetFullName(OBVEVO.Domain.Declension.Padezh.Ablative);
                // The same rules as the first overload apply: post only when is_iomanager is
                // false, and the address source chosen by default_post_address.
                if (!dataBuffer.ManagerProcedureRow.is_iomanager)
                {
                    registryHolderPost = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(DBCommon.GetManagerTypeText(dataBuffer.ManagerProcedureRow.procedure_id).ToLower(), OBVEVO.Domain.Declension.Padezh.Ablative);
                }

                switch (manRow.default_post_address)
                {
                    case 0:
                        {
                            registryHolderAddress = StringUtils.Address(manRow.a_index,
                                manRow.a_region,
                                manRow.a_city,
                                manRow.a_address);
                            break;
                        }
                    case 1:
                        {
                            registryHolderAddress = StringUtils.Address(manRow.h_index,
                                manRow.h_region,
                                manRow.h_city,
                                manRow.h_address);
                            break;
                        }
                    case 2:
                        {
                            registryHolderAddress = manRow.c_address;
                            break;
                        }
                    default:
                        {
                            registryHolderAddress = string.Empty;
                            break;
                        }
                }
            }
            else
            {
                // The owner contact row is looked up in the buffer by owner_contact_id.
                ContactRow conRow = dataBuffer.ContactDsGetById(dataBuffer.ManagerProcedureRow.owner_contact_id);

                registryHolderFullName = StringUtils.FullName(
                    conRow.firstname,
                    conRow.middlename,
                    conRow.lastname);
                registryHolderName = StringUtils.ShortName(
                    conRow.firstname,
                    conRow.middlename,
                    conRow.lastname);
                // Person-type contacts are declined into the ablative; other contact types fall
                // back to the short or full name.
                if (conRow.type_id == DBCommon.GetGuid(DBCommon.ContactType.Person))
                {
                    registryHolderFullNameImenit =
                    GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName
                    .GetFIOToPadezh(conRow.lastname, conRow.firstname, conRow.middlename, OBVEVO.Domain.Declension.Padezh.Ablative, !conRow.sex);
                }
                else
                {
                    registryHolderFullNameImenit = (string.IsNullOrEmpty(registryHolderName)) ? registryHolderFullName : registryHolderName;
                }
                registryHolderAddress = StringUtils.Address(conRow.post_index,
                    conRow.region1,
                    conRow.city,
                    conRow.a_address);
            }
            // owner_info is parsed the same way as in the first overload, and only when an owner
            // contact is set.
            if (!dataBuffer.ManagerProcedureRow.Isowner_contact_idNull() && !dataBuffer.ManagerProcedureRow.Isowner_infoNull())
            {
                RegistryOwner regHolder = JsonConvert.DeserializeObject<RegistryOwner>(dataBuffer.ManagerProcedureRow.owner_info);
                registryHolderContract = regHolder.OwnerContractName;
                contractNumber = regHolder.OwnerContractNumber;
                contractDate = regHolder.OwnerContractDate.HasValue ? regHolder.OwnerContractDate.Value.ToShortDateString() : null;
                List<string> insurance = new List<string>();
                if (!string.IsNullOrEmpty(regHolder.InsuranceContractName))
                {
                    insurance.Add(regHolder.InsuranceContractName);
                }
                if (!string.IsNullOrEmpty(regHolder.InsuranceContractNumber))
                {
                    insurance.Add($"№ {regHolder.InsuranceContractNumber}");
                }
                if (regHolder.InsuranceContractDate.HasValue)
                {
                    insurance.Add($"от {regHolder.InsuranceContractDate.Value.ToShortDateString()} г");
                }
                // Null rather than an empty string when no insurance parts are present.
                страхование.Договор = insurance.Count > 0 ? $"{string.Join(" ", insurance)}." : null;
                страхование.Страховщик = regHolder.InsuranceСompanyName;
            }
            return new Реестродержатель()
            {
                Наименование = registryHolderFullNameImenit,
                Сокр_наименование = registryHolderName,
                Полное_наименование = registryHolderFullName,
                Должность = registryHolderPost,
                Адрес = registryHolderAddress,
                Наименование_договора = registryHolderContract,
                Номер_договора = contractNumber,
                Дата_договора = contractDate,
                Страхование = страхование
            };
        }
    }


}
