using System.Collections.Generic;
using GARTARO.Documents.Domain;
using OBVEVO.Domain.PacketRequest;
using GARTARO.PacketRequest.Core.UnionPacketRequest;

namespace GARTARO.PacketRequest.Core
{
    /// <summary>
    /// Расширения для <see cref="RequestTypeEnum"/>
    /// </summary>
    public static class RequestTypeHelper
    {
        /// <summary>
        /// Maps an exact, case-sensitive code to the enum. Unknown codes and null silently become
        /// Other (the code of the Kommersant request), so a mistyped code yields that rather than an error.
        /// </summary>
        public static RequestTypeEnum GetRequestTypeEnum(this string type)
        {
            switch (type)
            {
                case "commersant":
                    return RequestTypeEnum.Other;
                case "ifns":
                    return RequestTypeEnum.Account;
                case "gibdd":
                    return RequestTypeEnum.Transport;
                case "ssp":
                    return RequestTypeEnum.Bailiffs;
                case "gims":
                    return RequestTypeEnum.GIMS;
                case "gostehnadzor":
                    return RequestTypeEnum.Gostekhnadzor;
                case "rosimuschestvo":
                    return RequestTypeEnum.Rosimushchestvo;
                case "leader":
                    return RequestTypeEnum.Director;
                case "rosreestr":
                    return RequestTypeEnum.NotificationInFederalRegistrationService;
                case "debtor":
                    return RequestTypeEnum.Debtor;
                case "egrn":
                    return RequestTypeEnum.EGRN;
                case "egrn_full":
                    return RequestTypeEnum.EGRN_FULL;
                case "zags":
                    return RequestTypeEnum.RegistryOffice;
                case "bti":
                    return RequestTypeEnum.BTI;
                case "rospatent":
                    return RequestTypeEnum.Rospatent;
                case "lombard":
                    return RequestTypeEnum.Pawnshop;
                case "szn":
                    return RequestTypeEnum.EmploymentService;
                case "admin":
                    return RequestTypeEnum.Administration;
                case "employer":
                    return RequestTypeEnum.Employer;
                case "rostehnadzor":
                    return RequestTypeEnum.Rostechnadzor;
                case "rosavia":
                    return RequestTypeEnum.Aviation;
                case "bki":
                    return RequestTypeEnum.BKI;
                case "nsis":
                    return RequestTypeEnum.NSIS;
                case "rosgvardia":
                    return RequestTypeEnum.Regardie;
                case "uvm":
                    return RequestTypeEnum.UVM;
                case "depositary":
                    return RequestTypeEnum.Depositary;
                case "securities":
                    return RequestTypeEnum.SecuritiesRegistrar;
                case "ckki":
                    return RequestTypeEnum.CKKI;
                case "sfr":
                    return RequestTypeEnum.SFR;
                case "unknownAccounts":
                    return RequestTypeEnum.BankRequest;
            }
            // RealEstate (egrp) has no string code here, so it can never come out of this method even
            // though the org map lists it.
            return RequestTypeEnum.Other;
        }

        /// <summary>
        /// Требуется ли указывать в строке реквизитов адрес ответчика
        /// </summary>
        /// <param name="type">Тип запроса.</param>
        /// <returns><c>true</c> - требуется; <c>false</c> - не требуется.</returns>
        public static bool IsNeedShowInReport(this string type)
        {
            // Only these codes return true; any other code, including null, returns false.
            switch (type)
            {
                case "employer":
                case "debtor":
                case "rosreestr":
                case "rosimuschestvo":
                case "ifns":
                case "gostehnadzor":
                case "gims":
                case "gibdd":
                case "rosavia":
                case "rospatent":
                case "rosgvardia":
                case "bti":
                case "szn":
                case "lombard":
                case "depositary":
                case "admin":
                case "securities":
                case "egrn":
                case "egrn_full":
                    return true;
                default:
                    return false;
            }
        }
    }

    /// <summary>
    /// расширения для шаблона
    /// </summary>
    internal static class TemplateConditionHelper
    {
        /// <summary>
        /// Получение списка типов из <see cref="RequestInfo"/>
        /// </summary>
        /// <param name="requestInfo"><see cref="RequestInfo"/></param>
        /// <returns>список типов</returns>
        internal static PersonTypeFolder GetPersonTypeByRequest(this RequestInfo requestInfo) =>
            GetPersonTypeByPerson(AboutWhoRequestHelper.GetAboutWhoRequest(requestInfo));

        /// <summary>
        /// Получение списка типов из <see cref="PersonInfo"/>
        /// </summary>
        /// <param name="person"><see cref="PersonInfo"/></param>
        /// <returns>список типов</returns>
        internal static PersonTypeFolder GetPersonTypeByPerson(this PersonInfo person) =>
            GetPersonTypeByPerson(AboutWhoRequestHelper.GetAboutWhoRequest(new[] { person }));

        /// <summary>
        /// Получение списка типов из <see cref="AboutWhoRequest"/>
        /// </summary>
        /// <param name="aboutWho"><see cref="AboutWhoRequest"/></param>
        /// <returns>список типов</returns>
        internal static PersonTypeFolder GetPersonTypeByPerson(this AboutWhoRequest aboutWho)
        {
            // The flags start empty and each one is set at most once, so the HasFlag guards never
            // change the result. The output is just the OR of the three booleans.
            PersonTypeFolder types = PersonTypeFolder.None;
            if (aboutWho.HasDebtor && !types.HasFlag(PersonTypeFolder.Debtor))
                types |= PersonTypeFolder.Debtor;
            if (aboutWho.HasSpouse && !types.HasFlag(PersonTypeFolder.Spouse))
                types |= PersonTypeFolder.Spouse;
            if (aboutWho.HasChild && !types.HasFlag(PersonTypeFolder.Child))
                types |= PersonTypeFolder.Child;
            return types;
        }

        /// <summary>
        /// Получение типа процедуры по тексту
        /// </summary>
        /// <param name="procType">тип процедуры в виде текста</param>
        /// <returns>тип процедуры из <see cref="ProcedureTypeFolder"/></returns>
        internal static ProcedureTypeFolder GetProcTypeFolder(this string procType)
        {
            switch (procType)
            {
                case "реализация имущества":
                    return ProcedureTypeFolder.RI;
                case "реструктуризация долгов":
                    return ProcedureTypeFolder.RD;
                case "умерший должник":
                    return ProcedureTypeFolder.UD;
                default:
                    return ProcedureTypeFolder.None;
            }
        }

        /// <summary>
        /// Получение подтипа запроса для банка по тексту
        /// </summary>
        /// <param name="bankRequestType">подтип запроса для банка в виде текста</param>
        /// <returns>подтип запроса для банка из <see cref="BankRequestType"/></returns>
        internal static BankRequestType GetBankRequestType(this string bankRequestType)
        {
            switch (bankRequestType)
            {
                case "unknownAccounts":
                    return BankRequestType.UnknownAccounts;
                default:
                    return BankRequestType.None;
            }
        }

        /// <summary>
        /// Unlisted kinds fall back to RegulationOrgType.None in GetRegulationOrgType. Because of
        /// the Other default in GetRequestTypeEnum, an unknown string maps to Commersant, not None.
        /// </summary>
        private static readonly IDictionary<RequestTypeEnum, RegulationOrgType> s_requestToOrgMapDictionary =
            new Dictionary<RequestTypeEnum, RegulationOrgType>
            {
                [RequestTypeEnum.Other] = RegulationOrgType.Commersant,
                [RequestTypeEnum.Account] = RegulationOrgType.IFNS,
                [RequestTypeEnum.Transport] = RegulationOrgType.GIBDD,
                [RequestTypeEnum.RealEstate] = RegulationOrgType.Rosreestr,
                [RequestTypeEnum.Bailiffs] = RegulationOrgType.SSP,
                [RequestTypeEnum.GIMS] = RegulationOrgType.GIMS,
                [RequestTypeEnum.Gostekhnadzor] = RegulationOrgType.Gostehnadzor,
                [RequestTypeEnum.Rosimushchestvo] = RegulationOrgType.Rosimuschestvo,
                [RequestTypeEnum.NotificationInFederalRegistrationService] = RegulationOrgType.Rosreestr,
                [RequestTypeEnum.Debtor] = RegulationOrgType.Debtor,
                [RequestTypeEnum.EGRN] = RegulationOrgType.EGRN,
                [RequestTypeEnum.EGRN_FULL] = RegulationOrgType.EGRN_FULL,
                [RequestTypeEnum.RegistryOffice] = RegulationOrgType.ZAGS,
                [RequestTypeEnum.BTI] = RegulationOrgType.BTI,
                [RequestTypeEnum.Rospatent] = RegulationOrgType.Rospatent,
                [RequestTypeEnum.Pawnshop] = RegulationOrgType.Lombard,
                [RequestTypeEnum.EmploymentService] = RegulationOrgType.SZN,
                [RequestTypeEnum.Administration] = RegulationOrgType.Administration,
                [RequestTypeEnum.Employer] = RegulationOrgType.Employer,
                [RequestTypeEnum.Aviation] = RegulationOrgType.Rosavia,
                [RequestTypeEnum.BKI] = RegulationOrgType.BKI,
                [RequestTypeEnum.NSIS] = RegulationOrgType.NSIS,
                [RequestTypeEnum.Regardie] = RegulationOrgType.Rosgvardia,
                [RequestTypeEnum.UVM] = RegulationOrgType.UVM,
                [RequestTypeEnum.Depositary] = RegulationOrgType.Depositary,
                [RequestTypeEnum.SecuritiesRegistrar] = RegulationOrgType.SecuritiesRegistrator,
                [RequestTypeEnum.CKKI] = RegulationOrgType.CKKI,
                [RequestTypeEnum.SFR] = RegulationOrgType.SFR
            };

        internal static RegulationOrgType GetRegulationOrgType(this string requestType) =>
            GetRegulationOrgType(requestType.GetRequestTypeEnum());

        /// <summary>
        /// TryGetValue stays so that kinds missing from the map return None instead of throwing
        /// KeyNotFoundException.
        /// </summary>
        internal static RegulationOrgType GetRegulationOrgType(this RequestTypeEnum requestType)
        {
            // направленно оставляю проверку непопавших в словарь кейсов, т.к. такие кейсы нужно однозначно обрабатывать
            return s_requestToOrgMapDictionary.TryGetValue(requestType, out var orgType)
                ? orgType
                : RegulationOrgType.None;
        }
    }
}
