/*
 * Fills the registry-holder block of a procedure report: a name in the prepositional case, a
 * postal address, contract fields and insurance data. If the procedure row has no owner contact,
 * the holder is the arbitration manager, read through ManagerBO and declined with
 * ManagerDeclension. Otherwise the holder is the owner contact, and optional contract and
 * insurance details come from the row's owner_info JSON. The contract fields stay null and the
 * insurance object stays empty unless that JSON is present.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using GARTARO.NameDeclension.Core;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Procedures;
using System;
using System.Collections.Generic;
using static OBVEVO.Common.StringUtils;
using static OBVEVO.Data.DBCommon;

namespace App.Contacts
{
    /// <summary>
    /// Свойства реестродержателя
    /// </summary>
    internal class RegistryHolderBuilder
    {
        public static GARTARO.Data.CS.ManagerProcedure.Report.Models.Реестродержатель BuildRegistryHolder(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            string FIO, Address;

            string contractName = null;
            string contractNumber = null;
            string contractDate = null;
            var insuranceInfo = new Страхование();

            // A null owner_contact_id is what makes the manager the registry holder.
            if (manProcRow.Isowner_contact_idNull())
            {
                //реестродержатель -АУ
                var manager = ManagerBO.GetById(manProcRow.manager_id).Manager[0];
                var declension = ManagerDeclension.GetNameDeclension(manager);
                // The text is built from the manager-type text for the procedure, lowercased and
                // declined, then the declined full name, then a trailing period.
                FIO = $"{DeclensionUtils.GetTextToPadezh(DBCommon.GetManagerTypeText(manProcRow.procedure_id).ToLower(), Padezh.PrepositionalNoPreposition)} {declension.GetFullName(Padezh.PrepositionalNoPreposition)}.";
                // When is_iomanager is set, the type prefix and the period are dropped and only
                // the declined name remains.
                if (manProcRow.is_iomanager)
                {
                    FIO = declension.GetFullName(Padezh.PrepositionalNoPreposition);
                }

                // default_post_address selects the address source. Value 0 uses the a_ fields and
                // 1 uses the h_ fields, both formatted in full form. Value 2 uses c_address as
                // stored, and any other value gives an empty address.
                switch (manager.default_post_address)
                {
                    case 0:
                        Address = StringUtils.Address(manager.a_index, manager.a_region, manager.a_city, manager.a_address, AddressForm.Full);
                        break;
                    case 1:
                        Address = StringUtils.Address(manager.h_index, manager.h_region, manager.h_city, manager.h_address, AddressForm.Full);
                        break;
                    case 2:
                        Address = manager.c_address;
                        break;
                    default:
                        Address = string.Empty;
                        break;
                }
            }
            else
            {
                //реестродержатель-реестрНО
                var ownerRow = ContactBO.GetById(manProcRow.owner_contact_id).Contact[0];

                // The period is added before declension, so GetFIOToPadezh receives the name with
                // it.
                FIO = $"{ownerRow.ContactFullName}.";
                // Only contacts of type Person are declined, and the sex flag is passed negated.
                // Names of all other contact types keep their stored form.
                if (ownerRow.type_id == DBCommon.GetGuid(ContactType.Person))
                {
                    FIO = GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(FIO, Padezh.PrepositionalNoPreposition, !ownerRow.sex);
                }

                Address = StringUtils.Address(ownerRow.post_index, ownerRow.region1, ownerRow.city, ownerRow.a_address, AddressForm.Full);

                //доп инфо
                if (!manProcRow.Isowner_infoNull())
                {
                    var owner_info = JsonConvert.DeserializeObject<RegistryOwner>(manProcRow.owner_info);//безопасно, если поля не указаны, то атрибуты не инициализ

                    contractName = owner_info.OwnerContractName;
                    contractNumber = owner_info.OwnerContractNumber;
                    // The date is formatted with ToShortDateString, so the output follows the
                    // current culture.
                    contractDate = owner_info.OwnerContractDate == null ? null : owner_info.OwnerContractDate.Value.ToShortDateString();

                    // The insurance contract text joins only the parts that are present. For
                    // example, name "X" and number 12 with no date give "X № 12.", and no parts at
                    // all give null.
                    var contractList = new List<string>();
                    if (!string.IsNullOrEmpty(owner_info.InsuranceContractName))
                        contractList.Add(owner_info.InsuranceContractName);

                    if (!string.IsNullOrEmpty(owner_info.InsuranceContractNumber))
                        contractList.Add("№ " + owner_info.InsuranceContractNumber);

                    if (owner_info.InsuranceContractDate != null)
                        contractList.Add("от " + owner_info.InsuranceContractDate.Value.ToShortDateString() + " г");

                    insuranceInfo.Договор = contractList.Count > 0 ? string.Join(" ", contractList) + "." : null;
                    insuranceInfo.Страховщик = owner_info.InsuranceСompanyName;
                }
            }
            return new GARTARO.Data.CS.ManagerProcedure.Report.Models.Реестродержатель()
            {
                ФИО = FIO,
                Адрес = Address,
                Наименование_договора = contractName,
                Номер_договора = contractNumber,
                Дата_договора = contractDate,
                Страхование = insuranceInfo,
            };
        }
    }
}
