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
        /// commersant, so a mistyped code yields a bank request rather than an error.
        /// </summary>
        public static RequestTypeEnum GetRequestTypeEnum(this string type)
        {
            switch (type)
            {
                case "commersant":
                    return RequestTypeEnum.commersant;
                case "ifns":
                    return RequestTypeEnum.ifns;
                case "gibdd":
                    return RequestTypeEnum.gibdd;
                case "ssp":
                    return RequestTypeEnum.ssp;
                case "gims":
                    return RequestTypeEnum.gims;
                case "gostehnadzor":
                    return RequestTypeEnum.gostehnadzor;
                case "rosimuschestvo":
                    return RequestTypeEnum.rosimuschestvo;
                case "leader":
                    return RequestTypeEnum.leader;
                case "rosreestr":
                    return RequestTypeEnum.rosreestr;
                case "debtor":
                    return RequestTypeEnum.debtor;
                case "egrn":
                    return RequestTypeEnum.egrn;
                case "egrn_full":
                    return RequestTypeEnum.egrn_full;
                case "zags":
                    return RequestTypeEnum.zags;
                case "bti":
                    return RequestTypeEnum.bti;
                case "rospatent":
                    return RequestTypeEnum.rospatent;
                case "lombard":
                    return RequestTypeEnum.lombard;
                case "szn":
                    return RequestTypeEnum.szn;
                case "admin":
                    return RequestTypeEnum.admin;
                case "employer":
                    return RequestTypeEnum.employer;
                case "rostehnadzor":
                    return RequestTypeEnum.rostehnadzor;
                case "rosavia":
                    return RequestTypeEnum.rosavia;
                case "bki":
                    return RequestTypeEnum.bki;
                case "nsis":
                    return RequestTypeEnum.nsis;
                case "rosgvardia":
                    return RequestTypeEnum.rosgvardia;
                case "uvm":
                    return RequestTypeEnum.uvm;
                case "depositary":
                    return RequestTypeEnum.depositary;
                case "securities":
                    return RequestTypeEnum.securities;
                case "ckki":
                    return RequestTypeEnum.ckki;
                case "sfr":
                    return RequestTypeEnum.sfr;
                case "unknownAccounts":
                    return RequestTypeEnum.unknownAccounts;
            }
            // egrp has no string code here, so it can never come out of this method even though
            // the org map lists it.
            return RequestTypeEnum.commersant;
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
            PersonTypeFolder types = PersonTypeFolder.Empty;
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
                    return ProcedureTypeFolder.Firing;
                case "реструктуризация долгов":
                    return ProcedureTypeFolder.Restructuring;
                case "умерший должник":
                    return ProcedureTypeFolder.Dead;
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
                    return BankRequestType.ToUnknownAccounts;
                default:
                    return BankRequestType.None;
            }
        }

        /// <summary>
        /// Unlisted kinds fall back to RegulationOrgType.None in GetRegulationOrgType. Because of
        /// the commersant default in GetRequestTypeEnum, an unknown string maps to Bank, not None.
        /// </summary>
        private static readonly IDictionary<RequestTypeEnum, RegulationOrgType> s_requestToOrgMapDictionary =
            new Dictionary<RequestTypeEnum, RegulationOrgType>
            {
                [RequestTypeEnum.commersant] = RegulationOrgType.Bank,
                [RequestTypeEnum.ifns] = RegulationOrgType.Tax,
                [RequestTypeEnum.gibdd] = RegulationOrgType.Vehicle,
                [RequestTypeEnum.egrp] = RegulationOrgType.Rosreestr,
                [RequestTypeEnum.ssp] = RegulationOrgType.Soul,
                [RequestTypeEnum.gims] = RegulationOrgType.Gims,
                [RequestTypeEnum.gostehnadzor] = RegulationOrgType.Gostekhnadzor,
                [RequestTypeEnum.rosimuschestvo] = RegulationOrgType.Rosimushestvo,
                [RequestTypeEnum.rosreestr] = RegulationOrgType.Rosreestr,
                [RequestTypeEnum.debtor] = RegulationOrgType.Foms,
                [RequestTypeEnum.egrn] = RegulationOrgType.Egrn,
                [RequestTypeEnum.egrn_full] = RegulationOrgType.EgrnFull,
                [RequestTypeEnum.zags] = RegulationOrgType.Zags,
                [RequestTypeEnum.bti] = RegulationOrgType.Bti,
                [RequestTypeEnum.rospatent] = RegulationOrgType.Rospatent,
                [RequestTypeEnum.lombard] = RegulationOrgType.Lombard,
                [RequestTypeEnum.szn] = RegulationOrgType.Szn,
                [RequestTypeEnum.admin] = RegulationOrgType.Admin,
                [RequestTypeEnum.employer] = RegulationOrgType.Employer,
                [RequestTypeEnum.rosavia] = RegulationOrgType.RosAvia,
                [RequestTypeEnum.bki] = RegulationOrgType.Bki,
                [RequestTypeEnum.nsis] = RegulationOrgType.Nsis,
                [RequestTypeEnum.rosgvardia] = RegulationOrgType.Rosgvardia,
                [RequestTypeEnum.uvm] = RegulationOrgType.Uvm,
                [RequestTypeEnum.depositary] = RegulationOrgType.Depositary,
                [RequestTypeEnum.securities] = RegulationOrgType.Securities,
                [RequestTypeEnum.ckki] = RegulationOrgType.Ckki,
                [RequestTypeEnum.sfr] = RegulationOrgType.Sfr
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
