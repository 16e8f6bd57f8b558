/*
 * Builds Russian-language notice texts about bankruptcy procedures from typed dataset rows for the
 * procedure, the debtor, the arbitration manager and the court contact. Most builders start with
 * GetLongFoundation, which joins the debtor and foundation sentence from GetDebtorFoundation with
 * the appointment sentence from GetManagerAppointmentText, and then add paragraphs specific to the
 * message type. GetMessageTextForEFRSB picks a builder by message type and decree type, while
 * separate public methods produce trade, subsidiary-liability and procedure-finish notices.
 * Wherever a value is missing, the text gets an underscore placeholder, so the result can still be
 * filled in by hand. All members are static and keep no shared state, and court contacts and rows
 * are read through BO lookups, sometimes again inside a builder.
 */
using GARTARO.NameDeclension.Core;
using App.Declension.Extensions;
using Interop.Elrolor.Model;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.ManagerProcedure.Controllers;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Efrsb;
using OBVEVO.Domain.ManagerProcedure;
using OBVEVO.Domain.Procedures;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Interop.Elrolor.Controller
{
    /// <summary>
    /// Has no instance state: every member is static, so callers use the methods and public
    /// constants directly without creating an object.
    /// </summary>
    public class MessageTextGenerationController
    {
        #region Константы
        /// <summary>
        /// Blank date template used by GetTradeMessageForElrolor when the procedure has no start
        /// date.
        /// </summary>
        public const string EMPTY_DATE_TEXT = "«__» _____ 20__ г.";
        /// <summary>
        /// The HRULE constants are runs of underscores whose length matches the number in the name
        /// (2, 4, 8, 12 or 16). They fill the spot of a missing value so a person can write it in
        /// later, and the length roughly fits the expected field width.
        /// </summary>
        public const string HRULE2 = "__";
        public const string HRULE4 = "____";
        public const string HRULE8 = "________";
        public const string HRULE12 = "____________";
        public const string HRULE16 = "________________";

        /// <summary>
        /// These three result texts are compared exactly, with case and whitespace counting,
        /// against SubsidiaryInfo.Результат. The comparison happens in the string switch of
        /// CreateDeterminationSubsidiaryMessage and in the grouping filters of
        /// GetActPersonSubsidiaryMessage. A result that differs by even one character falls into
        /// the default wording and the last group.
        /// </summary>
        private const string AttractResult = "Привлечь к субсидиарной ответственности";
        private const string DeclineResult = "Отказать в привлечении к субсидиарной ответственности";
        private const string PartialAttractResult = "Требование о привлечении к субсидиарной ответственности удовлетворено частично";
        #endregion

        /// <summary>
        /// Получает адрес должника
        /// </summary>
        /// <param name="deptorRow"></param>
        /// <returns></returns>
        private static string GetAdressForEFRSB(DeptorDS.DeptorRow deptorRow)
        {
            // Postal index and region fall back to HRULE12. City falls back to an empty string
            // instead, so that the check below can tell a missing city apart and decide whether a
            // placeholder is needed.
            string indexF =
                ManagerProcedureBO.CheckDBNull(deptorRow, "post_index", HRULE12);

            string region =
                ManagerProcedureBO.CheckDBNull(deptorRow, "region1", HRULE12);

            string city =
                ManagerProcedureBO.CheckDBNull(deptorRow, "city", string.Empty);

            // When the city is empty, the region is resolved through RegionAddressHelper. If that
            // region is a federal city, city stays empty and the address carries only the region.
            // If no region info is found, or the region is not a federal city, HRULE12 marks the
            // city as a blank to fill.
            if (string.IsNullOrEmpty(city))
            {
                var regionInfo = RegionAddressHelper.GetRegionInfo(deptorRow, true);
                if (regionInfo == null || !RegionAddressHelper.IsFederalCity(regionInfo.Name))
                {
                    city = HRULE12;
                }
            }

            // The street part gets a placeholder too. StringUtils.GetFullAddress then joins index,
            // region, city and street into one address string.
            string address =
                ManagerProcedureBO.CheckDBNull(deptorRow, "a_address", HRULE12);


            return
                StringUtils.GetFullAddress(indexF, region, city, address);
        }

        /// <summary>
        /// Получает адрес арбитражного управляющего для корреспонденции
        /// </summary>
        /// <param name="managerRow"></param>
        /// <returns></returns>
        private static string GetAdressForEFRSB(ManagerDS.ManagerRow managerRow)
        {
            // A non-empty correspondence address (c_address) always wins, whatever
            // default_post_address says.
            if (!managerRow.Isc_addressNull() && !string.IsNullOrEmpty(managerRow.c_address))
            {
                return managerRow.c_address;
            }

            // default_post_address chooses the field group: 0 takes the a_* fields and 1 takes the
            // h_* fields. Any other value goes to the default branch. A non-empty c_address has
            // already returned above, so the default branch yields an empty string in both of its
            // paths, and GetDisqualificationArbitrationManager2MessageText then leaves the address
            // out.
            switch (managerRow.default_post_address)
            {
                case 0:
                    return StringUtils.Address(managerRow.a_index,
                                               managerRow.a_region,
                                               managerRow.a_city,
                                               managerRow.a_address);
                case 1:
                    return StringUtils.Address(managerRow.h_index,
                                               managerRow.h_region,
                                               managerRow.h_city,
                                               managerRow.h_address);
                default:
                    if (!managerRow.Isc_addressNull())
                    {
                        return managerRow.c_address;
                    }
                    return string.Empty;
            }
        }

        /// <summary>
        /// Получает актуальную дату судебного акта
        /// </summary>
        /// <param name="procedureContinueDatesJson"></param>
        /// <returns></returns>
        public static string GetActualCourtDocDateString(string procedureContinueDatesJson)
        {
            // Every failure inside, such as malformed JSON or a null deserialization result
            // reaching Where, is swallowed by the empty catch, and the method then returns an
            // empty string.
            try
            {
                if (string.IsNullOrEmpty(procedureContinueDatesJson))
                {
                    return string.Empty;
                }

                // The JSON is expected to be an array of ProcedureContinueInfo objects. Only
                // CourtDocDate is used from them.
                var items = JsonConvert.DeserializeObject<IEnumerable<ProcedureContinueInfo>>(procedureContinueDatesJson);
                // Splits the entries into dated and undated ones. Dated entries are sorted newest
                // first and undated ones come after them, so FirstOrDefault picks the latest court
                // document date. For example, dates 01.03.2020, none and 10.05.2021 give
                // 10.05.2021.
                var noDateEntities = items.Where(item => !item.CourtDocDate.HasValue);
                var anyDateEntities = items.Where(item => item.CourtDocDate.HasValue);
                var actualEntity = anyDateEntities
                    .OrderByDescending(item => item.CourtDocDate)
                    .Concat(noDateEntities)
                    .FirstOrDefault();

                // If every entry is undated, the first item has no date and the method falls
                // through to an empty string. An empty array gives null and the same empty result.
                if (actualEntity != null && actualEntity.CourtDocDate.HasValue)
                {
                    // ToShortDateString follows the current culture. Under ru-RU this gives a form
                    // like 10.05.2021, and GetArbitralDecree29MessageText appends " г." to it.
                    return actualEntity.CourtDocDate.Value.ToShortDateString();
                }
            }
            catch
            {
            }

            return string.Empty;
        }

        #region Генерация сообщения
        /// <summary>
        /// Склоняет наименование суда, если включено склонение
        /// </summary>
        /// <param name="courtName"></param>
        /// <returns></returns>
        private static string GetTextPadezh1(string courtName)
        {
            // Declension to the accusative happens only when Settings.Instance.AUseMorpher is on.
            // Otherwise the court name is returned exactly as stored.
            if (Settings.Instance.AUseMorpher)
            {
                return DeclensionUtils.GetTextToPadezh(courtName, Padezh.Accusative);
            }
            else
			{
                return courtName;
			}
        }

        /// <summary>
        /// Формирует сведения о должнике и основании введения процедуры
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <param name="manProcRow">Строчка записи процедуры</param>
        /// <param name="managerRow">Строчка записи арбитражного управляющего</param>
        /// <param name="debtorRow">Строчка записи должника</param>
        /// <param name="contactRow">Строчка записи суда</param>
        /// <returns></returns>
        private static string GetDebtorFoundation(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow, ContactDS.ContactRow contactRow)
        {
            // Produces the first half of the long foundation: the court act that started the
            // procedure, the case number, the debtor's identifying details and the wording of the
            // procedure that was introduced. Citizens and organizations are laid out differently.
            var messageBuilder = new StringBuilder();

            // separator joins the case number to the debtor part. For observation, external
            // management and debt restructuring it becomes " в отношении ", giving for example "по
            // делу № А40-1 в отношении Name (ОГРН …) введена процедура наблюдения." Other types
            // keep a single space.
            string separator = " ";
            DBCommon.ManagerProcedureType procedureType = ManagerTitleController.GetProcedureType(manProcRow);
            string recognitionText = string.Empty;
            string procedureText = string.Empty;

            // recognitionText is set only for the competitive and absent-debtor types and is
            // placed before procedureText in the organization branch. Observation and external
            // management leave it empty.
            switch (procedureType)
            {
                case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew:
                case DBCommon.ManagerProcedureType.CompetitiveProceedings:
                    procedureText = "открыто конкурсное производство";
                    recognitionText = "признано несостоятельным (банкротом), ";
                    break;
                case DBCommon.ManagerProcedureType.AbsentDebtorNew:
                case DBCommon.ManagerProcedureType.AbsentDebtor:
                    procedureText = "открыто конкурсное производство";
                    recognitionText = "признано несостоятельным (банкротом) по упрощенной процедуре отсутствующего должника, ";
                    break;
                case DBCommon.ManagerProcedureType.ObservationNew:
                case DBCommon.ManagerProcedureType.Observation:
                    procedureText = "введена процедура наблюдения";
                    separator = " в отношении ";
                    break;
                case DBCommon.ManagerProcedureType.ExternalManagementNew:
                case DBCommon.ManagerProcedureType.ExternalManagement:
                    procedureText = "введена процедура внешнего управления";
                    separator = " в отношении ";
                    break;
                case DBCommon.ManagerProcedureType.DebtRestructuring:
                    procedureText = "введена процедура реструктуризации долгов";
                    separator = " в отношении ";
                    break;
                case DBCommon.ManagerProcedureType.PropertyRealization:
                    // The sex flag chooses the grammatical gender: true gives the masculine
                    // "признан" and false gives the feminine "признана".
                    if (debtorRow.sex)
                    {
                        procedureText = "признан несостоятельным (банкротом) и введена процедура реализации имущества гражданина";
                    }
                    else
                    {
                        procedureText = "признана несостоятельной (банкротом) и введена процедура реализации имущества гражданина";
                    }
                    break;
                // DeceasedDebtor and every procedure type not listed above take their wording from
                // ManagerProcedureBO.GetDeceasedFoundation.
                case DBCommon.ManagerProcedureType.DeceasedDebtor:
                default:
                    procedureText = ManagerProcedureBO.GetDeceasedFoundation(manProcRow, debtorRow);
                    break;
            }

            // The opening act text comes from beginFoundation, cast to
            // DocumentOnInproductionProcedure, plus the court name (the contact's lastname, or
            // HRULE12 when it is DB-null) and begin_foundation_court. The final argument is true
            // here, while the appointment sentence passes false.
            string foundationText = ManagerProcedureExtension.GetFoundationTextForEFRSB(
                (DocumentOnInproductionProcedure)manProcRow.beginFoundation,
                contactRow.IslastnameNull() ? HRULE12 : contactRow.lastname,
                manProcRow.begin_foundation_court,
                true);

            // Gives "<act> от <date> г. ", with HRULE12 in place of the date when procedure_start
            // is DB-null.
            messageBuilder.AppendFormat("{0} от {1} г. ", foundationText,
                manProcRow.Isprocedure_startNull() ? HRULE12 : manProcRow.procedure_start.ToShortDateString());

            // The resolution date (резолютивная часть) is added only when proc_start_resolute is
            // set.
            if (!manProcRow.Isproc_start_resoluteNull())
            {
                messageBuilder.AppendFormat("(резолютивная часть объявлена {0} г.) ", manProcRow.proc_start_resolute.ToShortDateString());
            }

            // The case number comes from verdict_def_id, or HRULE12 when it is DB-null, and is
            // followed directly by the separator chosen above.
            messageBuilder.AppendFormat("по делу № {0}{1}",
                manProcRow.Isverdict_def_idNull() ? HRULE12 : manProcRow.verdict_def_id, separator);

            // Debt restructuring, property realization and deceased-debtor procedures describe a
            // citizen by personal data. Every other type describes an organization.
            if (procedureType == DBCommon.ManagerProcedureType.DebtRestructuring ||
                procedureType == DBCommon.ManagerProcedureType.PropertyRealization ||
                procedureType == DBCommon.ManagerProcedureType.DeceasedDebtor)
            {
                // DB-null name parts count as empty, so a citizen with no name parts at all yields
                // an empty fullName.
                string fullName = StringUtils.FullName(debtorRow.Isfirst_nameNull() ? string.Empty : debtorRow.first_name,
                                                       debtorRow.Ismiddle_nameNull() ? string.Empty : debtorRow.middle_name,
                                                       debtorRow.Islast_nameNull() ? string.Empty : debtorRow.last_name);

                string debtorName = string.Empty;
                // Property realization and deceased debtor print the name in the nominative, since
                // it starts a clause. An empty name becomes HRULE12.
                if (procedureType == DBCommon.ManagerProcedureType.PropertyRealization ||
                    procedureType == DBCommon.ManagerProcedureType.DeceasedDebtor)
                {
                    debtorName = fullName == string.Empty ? HRULE12 : fullName;
                }

                // Debt restructuring follows " в отношении ", so the declined accusative form is
                // used. For example, a nominative "Иванов Иван Иванович" becomes "Иванова Ивана
                // Ивановича", built from DebtorDeclension and FormatFioInfoInCase.
                if (procedureType == DBCommon.ManagerProcedureType.DebtRestructuring)
                {
                    if (string.IsNullOrEmpty(fullName))
                    {
                        debtorName = HRULE12;
                    }
                    else
                    {
                        debtorName = DeclensionExtensions.FormatFioInfoInCase(DebtorDeclension.GetNameDeclension(debtorRow), Padezh.Accusative);
                    }
                }

                // The SNILS is formatted through GetSnilsWithMask only when it is present and
                // non-empty. Otherwise HRULE16 takes its place.
                string snils = HRULE16;
                if (!debtorRow.IssnilsNull() && !string.IsNullOrEmpty(debtorRow.snils))
                {
                    snils = ManagerProcedureBO.GetSnilsWithMask(debtorRow.snils);
                }

                messageBuilder.Append(debtorName);
                // Opens the parenthesised details. Date and place of birth fall back to HRULE12.
                messageBuilder.AppendFormat(" (дата рождения: {0} г.", debtorRow.Isdate_birthNull() ? HRULE12 : debtorRow.date_birth.ToShortDateString());
                messageBuilder.AppendFormat(", место рождения: {0}", debtorRow.Isplace_birthNull() ? HRULE12 : debtorRow.place_birth);

                if (procedureType == DBCommon.ManagerProcedureType.DeceasedDebtor)
                {
                    // The date of death appears only for deceased-debtor procedures.
                    messageBuilder.AppendFormat(", дата смерти: {0} г.", debtorRow.Isdate_deathNull() ? HRULE12 : debtorRow.date_death.ToShortDateString());
                }

                messageBuilder.AppendFormat(", СНИЛС {0}", snils);
                messageBuilder.AppendFormat(", ИНН {0}", debtorRow.IsinnNull() ? HRULE12 : debtorRow.inn);

                // The ОГРНИП entry appears only when the citizen has a non-empty ogrn. No
                // placeholder is printed here.
                if (!debtorRow.IsogrnNull() && !string.IsNullOrEmpty(debtorRow.ogrn))
                {
                    messageBuilder.AppendFormat(", ОГРНИП {0}", debtorRow.ogrn);
                }

                string addressText;
                // When all four registration parts are empty, the text switches to the factual
                // place of residence taken from region2. Otherwise it prints the registration
                // address built by StringUtils.Address.
                if (string.IsNullOrEmpty(debtorRow.post_index) &&
                    string.IsNullOrEmpty(debtorRow.region1) &&
                    string.IsNullOrEmpty(debtorRow.city) &&
                    string.IsNullOrEmpty(debtorRow.a_address))
                {
                    addressText = ", фактическое место жительства: " + debtorRow.region2;
                }
                else
                {
                    addressText = ", адрес регистрации по месту жительства: " +
                        StringUtils.Address(debtorRow.post_index, debtorRow.region1, debtorRow.city, debtorRow.a_address);
                }

                // For a deceased debtor marked deregistred, this fixed note replaces whichever
                // address text was chosen above.
                if (procedureType == DBCommon.ManagerProcedureType.DeceasedDebtor && debtorRow.deregistred)
                {
                    addressText = ", адрес регистрации по месту жительства: снят с регистрации в связи со смертью";
                }

                messageBuilder.Append(addressText);

                // Earlier full names, if recorded, are phrased by PreviousFIOFormulation and added
                // inside the parentheses, after the address.
                if (!debtorRow.Isprevious_fio_listNull() && !string.IsNullOrEmpty(debtorRow.previous_fio_list))
                {
                    string previousFIO = OBVEVO.Data.BO.Deptor.PreviousFIOFormulation.GetFullFormulation(debtorRow, true);
                    if (!string.IsNullOrEmpty(previousFIO))
                    {
                        messageBuilder.AppendFormat(", {0}", previousFIO);
                    }
                }

                // Closes the parentheses, then adds procedureText with a trailing period ensured
                // by EnsureTrailingPeriod.
                messageBuilder.Append(")");
                messageBuilder.AppendFormat(" {0}", DeclensionExtensions.EnsureTrailingPeriod(procedureText));
            }
            else
            {
                // Organization layout: "Name (ОГРН x, ИНН y, адрес: z) признано несостоятельным
                // (банкротом), открыто конкурсное производство." OGRN falls back to HRULE16, INN
                // to HRULE12, and the address comes from the debtor overload of GetAdressForEFRSB.
                messageBuilder.Append(debtorRow.name);
                messageBuilder.AppendFormat(" (ОГРН {0}", debtorRow.IsogrnNull() ? HRULE16 : debtorRow.ogrn);
                messageBuilder.AppendFormat(", ИНН {0}", debtorRow.IsinnNull() ? HRULE12 : debtorRow.inn);
                messageBuilder.AppendFormat(", адрес: {0})", GetAdressForEFRSB(debtorRow));
                messageBuilder.AppendFormat(" {0}{1}.", recognitionText, procedureText);
            }

            return messageBuilder.ToString();
        }

        /// <summary>
        /// Формирует сведения об утверждении арбитражного управляющего
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <param name="manProcRow">Строчка записи процедуры</param>
        /// <param name="managerRow">Строчка записи арбитражного управляющего</param>
        /// <param name="contactRow">Строчка записи суда</param>
        /// <param name="addressText">Текст адреса для корреспонденции</param>
        /// <returns></returns>
        private static string GetManagerAppointmentText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, ContactDS.ContactRow contactRow, string addressText)
        {
            // Produces the second half of the long foundation: who was approved as manager and by
            // which act, the manager's details, and the self-regulatory organization (SRO)
            // membership.
            var messageBuilder = new StringBuilder();

            DBCommon.ManagerProcedureType procedureType = ManagerTitleController.GetProcedureType(manProcRow);
            string appointedText = ManagerTitleController.GetTitle(manProcRow, Padezh.Ablative, true, false, true);
            // The title is in the instrumental case ("конкурсным управляющим ... утвержден"). The
            // feminine ending "а" is added when the sex flag is false.
            appointedText += " утвержден";
            if (!managerRow.sex)
            {
                appointedText += "а";
            }

            // When the appointment rests on the same act as the start of the procedure, only the
            // appointed phrase is written. It then continues the sentence left by
            // GetDebtorFoundation. Otherwise the separate appointment act, its date and the case
            // number come first.
            if (ManagerProcedureExtension.IsAppointFondationMatchWithBeginFoundation(manProcRow, procedureType))
            {
                messageBuilder.Append(appointedText);
            }
            else
            {
                string foundationText = ManagerProcedureExtension.GetFoundationTextForEFRSB(
                    (DocumentOnInproductionProcedure)manProcRow.appointFoundation,
                    contactRow.IslastnameNull() ? HRULE12 : contactRow.lastname,
                    manProcRow.appoint_foundation_court,
                    false);

                // The appointment date is read from assigned_manager_date with no DB-null check,
                // so this path expects that field to be set.
                messageBuilder.AppendFormat("{0} от {1} г.", foundationText, manProcRow.assigned_manager_date.ToShortDateString());

                if (!manProcRow.Isassigned_manager_resoluteNull())
                {
                    messageBuilder.AppendFormat(" (резолютивная часть объявлена {0} г.)", manProcRow.assigned_manager_resolute.ToShortDateString());
                }

                // The whole appointed phrase is lowercased because here it continues a sentence
                // after the case number instead of starting one.
                messageBuilder.AppendFormat(" по делу № {0} {1}", manProcRow.verdict_def_id, appointedText.ToLower());
            }

            // The output has the form "<details (…)> - член <SRO> (…)." The manager part comes
            // from GetManagerDetail and the SRO part from GetSroDetail.
            messageBuilder.AppendFormat(" {0}", GetManagerDetail(efrsbMessageSettingsInfo, manProcRow, managerRow, addressText));
            messageBuilder.AppendFormat(" - {0}.", GetSroDetail(managerRow));

            return messageBuilder.ToString();
        }

        /// <summary>
        /// Формирует реквизиты арбитражного управляющего
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <param name="manProcRow">Строчка записи процедуры</param>
        /// <param name="managerRow">Строчка записи арбитражного управляющего</param>
        /// <param name="addressText">Текст адреса для корреспонденции</param>
        /// <returns></returns>
        private static string GetManagerDetail(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, string addressText)
        {
            var sb = new StringBuilder();

            // Builds the manager's full name from parts, with DB-null parts treated as empty. If
            // nothing remains, HRULE12 is used.
            string managerName = StringUtils.FullName(managerRow.IsfirstnameNull() ? string.Empty : managerRow.firstname,
                    managerRow.IsmiddlenameNull() ? string.Empty : managerRow.middlename,
                    managerRow.IslastnameNull() ? string.Empty : managerRow.lastname);
            if (string.IsNullOrEmpty(managerName))
            {
                managerName = HRULE12;
            }

            // Opens the parenthesised block that GetManagerDetail closes at its end.
            sb.AppendFormat("{0} (", managerName);
            sb.AppendFormat("ИНН {0}", managerRow.IsinnNull() ? HRULE12 : managerRow.inn);

            string snils = HRULE16;
            if (!managerRow.IssnilsNull() && !string.IsNullOrEmpty(managerRow.snils))
            {
                snils = ManagerProcedureBO.GetSnilsWithMask(managerRow.snils);
            }

            sb.AppendFormat(", СНИЛС {0}", snils);

            // The null-conditional check means a null settings object hides all four contact
            // items, because null == true is false.
            if (efrsbMessageSettingsInfo?.ShowTelephoneAU == true)
            {
                DeclensionExtensions.AppendSeparated(sb, EfrsbMessageTextHelper.GetTelephoneOrEmptyText(managerRow));
            }

            if (efrsbMessageSettingsInfo?.ShowFaxAU == true)
            {
                DeclensionExtensions.AppendSeparated(sb, EfrsbMessageTextHelper.GetFaxOrEmptyText(managerRow));
            }

            if (efrsbMessageSettingsInfo?.ShowMobilePhoneAU == true)
            {
                DeclensionExtensions.AppendSeparated(sb, EfrsbMessageTextHelper.GetMobilePhoneOrEmptyText(managerRow));
            }

            if (efrsbMessageSettingsInfo?.ShowEMailAU == true)
            {
                DeclensionExtensions.AppendSeparated(sb, EfrsbMessageTextHelper.GetEMailOrEmptyText(managerRow, manProcRow));
            }

            // addressText either is empty or, when built by GetLongFoundation, starts with ", ".
            // That lets it follow the last detail directly, inside the closing parenthesis.
            sb.Append(addressText);
            sb.Append(")");

            return sb.ToString();
        }

        /// <summary>
        /// Формирует сведения о СРО арбитражного управляющего
        /// </summary>
        /// <param name="managerRow">Строчка записи арбитражного управляющего</param>
        /// <returns></returns>
        private static string GetSroDetail(ManagerDS.ManagerRow managerRow)
        {
            var sb = new StringBuilder();

            // The SRO name is declined to the accusative by ManagerBO. A DB-null or empty memberof
            // gives HRULE12.
            sb.AppendFormat("член {0}",
                managerRow.IsmemberofNull() || string.IsNullOrEmpty(managerRow.memberof)
                    ? HRULE12
                    : ManagerBO.GetSroNameToPadezh(managerRow.memberof, Padezh.Accusative));

            // SRO OGRN and INN fall back to the short HRULE4. sro_address is inserted as stored,
            // with no DB-null check.
            sb.AppendFormat(" (ОГРН {0}, ИНН {1}, адрес: {2})",
                managerRow.Issro_ogrnNull() ? HRULE4 : managerRow.sro_ogrn,
                managerRow.Issro_innNull() ? HRULE4 : managerRow.sro_inn,
                managerRow.sro_address);

            return sb.ToString();
        }

        /// <summary>
        /// Возвращает длинную формулировку по идентификаторам записей
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <param name="manproc_id">Идентификатор процедуры</param>
        /// <param name="deptor_id">Идентификатор должника</param>
        /// <param name="manager_id">Идентификатор арбитражного управляющего</param>
        /// <param name="isAddressShowInMessage">Показывать адрес для корреспонденции в сообщении</param>
        /// <returns></returns>
        public static string GetLongFoundation(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, Guid manproc_id, Guid deptor_id, Guid manager_id, bool isAddressShowInMessage = true)
        {
            // Loads each row by id and takes the first match. A missing row arrives as null in the
            // row overload, which reads it without checking.
            var manProcRow = ManagerProcedureBO.GetByManProcId(manproc_id).ManagerProcedure.FirstOrDefault();
            var debtorRow = DeptorBO.GetById(deptor_id).Deptor.FirstOrDefault();
            var managerRow = ManagerBO.GetById(manager_id).Manager.FirstOrDefault();

            return GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, isAddressShowInMessage);
        }

        /// <summary>
        /// Возвращает длинную формулировку
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <param name="manProcRow">Строчка записи процедуры</param>
        /// <param name="debtorRow">Строчка записи должника</param>
        /// <param name="managerRow">Строчка записи арбитражного управляющего</param>
        /// <param name="showAddressInMessage">Показывать адрес для корреспонденции в сообщении</param>
        /// <returns></returns>
        public static string GetLongFoundation(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow, DeptorDS.DeptorRow debtorRow, ManagerDS.ManagerRow managerRow, bool showAddressInMessage = true)
        {
            var messageBuilder = new StringBuilder();

            // Loads the court contact for the procedure and uses its first row. The row overload
            // therefore requires contact_id to resolve to at least one contact.
            ContactDS contactDs = ContactBO.GetById(manProcRow.contact_id);
            var contactForRow = contactDs.Contact[0];

            var personalAddress = String.Empty;

            // The correspondence address sentence is built only when requested. Without it, the
            // manager details close right after the SNILS and contact items.
            if (showAddressInMessage)
            {
                // Формируем адрес для направления корреспонденции
                string message;
                // The manager title is put in the dative case, which fits the phrase "адрес для
                // направления корреспонденции <кому>".
                message = ManagerTitleController.GetTitle(manProcRow, Padezh.Dative, false, false, true);

                string manAdress = ManagerProcedureBO.CheckDBNull(managerRow, "c_address", string.Empty);

                // Fallback chain for the address: a non-empty c_address first, then the a_* parts
                // joined by StringUtils.Address, then HRULE12.
                if (string.IsNullOrEmpty(manAdress))
                {
                    manAdress =
                        StringUtils.Address(managerRow.a_index,
                                            managerRow.a_region,
                                            managerRow.a_city,
                                            managerRow.a_address);
                }

                if (string.IsNullOrEmpty(manAdress))
                {
                    manAdress = HRULE12;
                }

                personalAddress += $@", адрес для направления корреспонденции {message}: {manAdress}";
            }

            // The debtor foundation and the appointment sentence are joined by one space. Both
            // halves read the same contact row.
            messageBuilder.AppendFormat("{0} {1}",
                GetDebtorFoundation(efrsbMessageSettingsInfo, manProcRow, managerRow, debtorRow, contactForRow),
                GetManagerAppointmentText(efrsbMessageSettingsInfo, manProcRow, managerRow, contactForRow, personalAddress));

            return messageBuilder.ToString();
        }

        /// <summary>
        /// Выводит сообщение для ЕФРСБ по типу сообщения
        /// </summary>
        /// <param name="messageType">Тип сообщения</param>
        /// <param name="arbitralDecreeType">Тип арбитражного сообщения</param>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <param name="manProcRow">Строчка записи процедуры</param>
        /// <param name="managerRow">Строчка записи арбитражного управляющего</param>
        /// <param name="debtorRow">Строчка записи должника</param>
        /// <returns></returns>
        public static string GetMessageTextForEFRSB(MessageType messageType,
                                                    ArbitralDecreeType arbitralDecreeType,
                                                    EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
                                                    ManagerProcedureDS.ManagerProcedureRow manProcRow,
                                                    ManagerDS.ManagerRow managerRow,
                                                    DeptorDS.DeptorRow debtorRow)
        {
            // Sends each supported message or decree type to its builder. Decree types that are
            // not listed, and the ArbitralDecree message type with an unlisted decree, leave the
            // switch through break.
            switch (messageType)
            {
                case MessageType.ArbitralDecree:
                    switch (arbitralDecreeType)
                    {
                        case ArbitralDecreeType.ArbitralDecree1:
                        case ArbitralDecreeType.ArbitralDecree7:
                        case ArbitralDecreeType.ArbitralDecree11:
                        case ArbitralDecreeType.ArbitralDecree18:
                        case ArbitralDecreeType.ArbitralDecree19:
                            return GetArbitralDecree1MessageText(efrsbMessageSettingsInfo, manProcRow, managerRow, debtorRow);
                        case ArbitralDecreeType.ArbitralDecree21:
                        case ArbitralDecreeType.ArbitralDecree25:
                        case ArbitralDecreeType.ArbitralDecree28:
                            return GetArbitralDecree21MessageText(efrsbMessageSettingsInfo, manProcRow, managerRow, debtorRow);
                        case ArbitralDecreeType.ArbitralDecree8:
                            return GetArbitralDecree8MessageText(efrsbMessageSettingsInfo, manProcRow, managerRow, debtorRow);
                        case ArbitralDecreeType.ArbitralDecree17:
                            return GetArbitralDecree17MessageText(efrsbMessageSettingsInfo, manProcRow, managerRow, debtorRow);
                        case ArbitralDecreeType.ArbitralDecree22:
                            return GetArbitralDecree22MessageText(efrsbMessageSettingsInfo, manProcRow, managerRow, debtorRow);
                        case ArbitralDecreeType.ArbitralDecree23:
                            return GetArbitralDecree23MessageText(efrsbMessageSettingsInfo, manProcRow, managerRow, debtorRow);
                        case ArbitralDecreeType.ArbitralDecree24:
                            return GetArbitralDecree24MessageText(efrsbMessageSettingsInfo, manProcRow, managerRow, debtorRow);
                        case ArbitralDecreeType.ArbitralDecree26:
                            return GetArbitralDecree26MessageText(efrsbMessageSettingsInfo, manProcRow, debtorRow);
                        case ArbitralDecreeType.ArbitralDecree29:
                            return GetArbitralDecree29MessageText(efrsbMessageSettingsInfo, manProcRow, managerRow, debtorRow);
                    }
                    break;
                case MessageType.DisqualificationArbitrationManager2:
                    return GetDisqualificationArbitrationManager2MessageText(efrsbMessageSettingsInfo, manProcRow, managerRow);
                case MessageType.DeliberateBankruptcy:
                    return GetDeliberateBankruptcyMessageText(efrsbMessageSettingsInfo, manProcRow, managerRow, debtorRow);
                case MessageType.PropertyInventoryResult:
                    return GetPropertyInventoryResultMessageText(efrsbMessageSettingsInfo, manProcRow, managerRow, debtorRow);
                case MessageType.AssessmentReport:
                    return GetAssessmentReportMessageText(efrsbMessageSettingsInfo, manProcRow, managerRow, debtorRow);
            }

            // Fallback for every case not handled above: the plain long foundation, with a
            // court-hearing note added by AppendCourtHearingIfEnabled according to the settings.
            // No contact row is passed.
            return DeclensionExtensions.AppendCourtHearingIfEnabled(
                GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, true),
                efrsbMessageSettingsInfo, manProcRow, null);
        }

        /// <summary>
        /// Получает текст сообщения о судебном акте о введении процедуры (1, 7, 11, 18, 19)
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <param name="manProcRow">Строчка записи процедуры</param>
        /// <param name="managerRow">Строчка записи арбитражного управляющего</param>
        /// <param name="debtorRow">Строчка записи должника</param>
        /// <returns></returns>
        private static string GetArbitralDecree1MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow)
        {
            // Notice of a court act introducing a procedure (decree types 1, 7, 11, 18, 19). The
            // long foundation is followed by paragraphs that depend on the procedure type.
            StringBuilder stringBuilder = new StringBuilder();

            stringBuilder.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, true));

            ContactDS contactDs = ContactBO.GetById(manProcRow.contact_id);
            // The court address leaves out the postal index and uses the first contact row.
            string courtAddress = StringUtils.Address(string.Empty,
                                                      contactDs.Contact[0].region1,
                                                      contactDs.Contact[0].city,
                                                      contactDs.Contact[0].a_address);

            // Default hearing parts are blanks. A hearing time of exactly 00:00 is treated as "no
            // time", so hour and minute stay as HRULE2.
            string sessionDate = "__.__.____ г.";
            string sessionHour = HRULE2;
            string sessionMinute = HRULE2;
            if (!manProcRow.Isnext_session_dateNull())
            {
                sessionDate = manProcRow.next_session_date.ToShortDateString() + " г.";
                // Only the minute is padded to two digits. For example, 14:05 gives "14 ч. 05
                // мин." and 9:30 gives "9 ч. 30 мин.".
                if (manProcRow.next_session_date.Hour > 0 || manProcRow.next_session_date.Minute > 0)
                {
                    sessionHour = manProcRow.next_session_date.Hour.ToString();
                    sessionMinute = manProcRow.next_session_date.Minute.ToString();
                    if (sessionMinute.Length == 1)
                    {
                        sessionMinute = "0" + sessionMinute;
                    }
                }
            }

            string courtHearingText = string.Format("{0} в {1} ч. {2} мин. в помещении суда по адресу: {3}",
                sessionDate, sessionHour, sessionMinute, courtAddress);

            // The registry close date gets " г." appended, or stays as a blank date template when
            // it is DB-null.
            string registryCloseDate = "__.__.____ г.";
            if (!manProcRow.Isregistryclose_dateNull())
            {
                registryCloseDate = manProcRow.registryclose_date.ToShortDateString() + " г.";
            }

            DBCommon.ManagerProcedureType procedureType = DBCommon.GetProcedureType(manProcRow.procedure_id);
            string managerTitle = ManagerTitleController.GetTitle(manProcRow, Padezh.Dative, false, true, true);
            // If c_address is not DB-null it is used even when empty. Otherwise the a_* parts are
            // joined by GetFullAddress.
            string managerAddress = managerRow.Isc_addressNull()
                ? StringUtils.GetFullAddress(managerRow.a_index, managerRow.a_region, managerRow.a_city, managerRow.a_address)
                : managerRow.c_address;
            string addressText = string.Format("Адрес для заявления кредиторами требований и направления корреспонденции {0}: {1}.",
                managerTitle, managerAddress);

            // Each procedure family adds its own paragraph. Types not listed here add nothing
            // after the foundation.
            switch (procedureType)
            {
                case DBCommon.ManagerProcedureType.ObservationNew:
                case DBCommon.ManagerProcedureType.Observation:
                    // Observation: creditors' claims deadline for the first meeting, the address
                    // for claims, then the hearing date and place built above.
                    stringBuilder.AppendLine();
                    stringBuilder.Append("Для целей участия в первом собрании кредиторов требования принимаются в течение тридцати календарных дней с даты опубликования сообщения о введении в отношении " +
                        debtorRow.name + " наблюдения в газете «Коммерсантъ». " + addressText).AppendLine();
                    stringBuilder.AppendFormat("Судебное заседание по рассмотрению дела о банкротстве назначено на {0}.", courtHearingText);
                    break;
                case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew:
                case DBCommon.ManagerProcedureType.AbsentDebtorNew:
                case DBCommon.ManagerProcedureType.CompetitiveProceedings:
                case DBCommon.ManagerProcedureType.AbsentDebtor:
                    stringBuilder.AppendLine();
                    // Competitive and absent-debtor procedures state the registry closing date and
                    // the address for claims. Here the organization name is declined to the
                    // accusative directly through DeclensionUtils.
                    stringBuilder.Append("Реестр требований кредиторов подлежит закрытию " + registryCloseDate +
                        " (по истечении двух месяцев с даты опубликования сообщения об открытии конкурсного производства в отношении " +
                        DeclensionUtils.GetTextToPadezh(debtorRow.name, Padezh.Accusative) + " в газете «Коммерсантъ»). " + addressText);
                    // The next hearing is added only when ShowDateNextCourtHearing is on. Unlike
                    // observation, this uses AppendCourtHearingText with the contact row.
                    if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
                    {
                        DeclensionExtensions.AppendCourtHearingText(stringBuilder, manProcRow, contactDs.Contact[0]);
                    }
                    break;
                case DBCommon.ManagerProcedureType.ExternalManagementNew:
                case DBCommon.ManagerProcedureType.ExternalManagement:
                    // External management adds nothing except the optional hearing note.
                    if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
                    {
                        DeclensionExtensions.AppendCourtHearingText(stringBuilder, manProcRow, contactDs.Contact[0]);
                    }
                    break;
                case DBCommon.ManagerProcedureType.DebtRestructuring:
                    // Debt restructuring names the citizen in the accusative and always adds the
                    // hearing sentence, even when it holds only blanks.
                    DeclensionFIOInfo restructuringDebtorDeclension = DebtorDeclension.GetNameDeclension(debtorRow);
                    stringBuilder.AppendLine();
                    stringBuilder.Append("Для целей включения в реестр требований кредиторов и участия в первом собрании кредиторов требования принимаются в течение двух месяцев с даты опубликования сообщения о введении в отношении " +
                        DeclensionExtensions.FormatFioInfoInCase(restructuringDebtorDeclension, Padezh.Accusative) +
                        " реструктуризации долгов в газете «Коммерсантъ». " + addressText).AppendLine();
                    stringBuilder.AppendFormat("Судебное заседание по рассмотрению дела о банкротстве назначено на {0}.", courtHearingText);
                    break;
                case DBCommon.ManagerProcedureType.PropertyRealization:
                case DBCommon.ManagerProcedureType.DeceasedDebtor:
                    DeclensionFIOInfo realizationDebtorDeclension = DebtorDeclension.GetNameDeclension(debtorRow);
                    stringBuilder.AppendLine();
                    stringBuilder.Append("Реестр требований кредиторов подлежит закрытию " + registryCloseDate +
                        " (по истечении двух месяцев с даты опубликования сообщения о введении реализации имущества " +
                        DeclensionExtensions.FormatFioInfoInCase(realizationDebtorDeclension, Padezh.Accusative) +
                        " в газете «Коммерсантъ»). " + addressText);
                    // For property realization and deceased debtor, the hearing sentence appears
                    // only when a next session date is recorded.
                    if (!manProcRow.Isnext_session_dateNull())
                    {
                        stringBuilder.AppendLine();
                        stringBuilder.AppendFormat("Судебное заседание по результатам процедуры реализации имущества назначено на {0}.", courtHearingText);
                    }
                    break;
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Выводит сообщение для судебного акта об отстранении (освобождении) арбитражного управляющего (6)
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <param name="manProcRow">Строчка записи процедуры</param>
        /// <param name="managerRow">Строчка записи арбитражного управляющего</param>
        /// <param name="debtorRow">Строчка записи должника</param>
        /// <param name="isAboutDismissal"></param>
        /// <returns></returns>
        public static string GetArbitralDecree6MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow, bool isAboutDismissal = false)
        {
            // Notice that a manager was removed or released (decree type 6). The court act date is
            // always left blank.
            StringBuilder stringBuilder = new StringBuilder();

            stringBuilder.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, true));
            stringBuilder.AppendLine().AppendLine();

            // The debtor name is always formatted through the citizen name declension to the
            // accusative, whatever the debtor type is.
            var debtorName = DeclensionExtensions.FormatFioInfoInCase(DebtorDeclension.GetNameDeclension(debtorRow), Padezh.Accusative).Trim();
            string determinationType = HRULE12;
            ContactDS contactDs = ContactBO.GetById(manProcRow.contact_id);
            // With no contact row, the court stays as HRULE12.
            if (contactDs.Contact.Count > 0)
            {
                determinationType = DeclensionUtils.GetTextToPadezh(contactDs.Contact[0].lastname, Padezh.Accusative);
            }

            // Uses verdict_id as the case number and the manager name from
            // ManagerBO.GetManagerName.
            stringBuilder.AppendFormat("Определением {0} от __.__.____ г. по делу № {1} {2} ", determinationType,
                manProcRow.verdict_id,
                ManagerBO.GetManagerName(managerRow, false));

            // isAboutDismissal chooses between "отстранен" (removed) and "освобожден" (released).
            // A false sex flag adds the feminine ending "а".
            if (isAboutDismissal)
            {
                if (!managerRow.sex)
                {
                    stringBuilder.Append("отстранена ");
                }
                else
                {
                    stringBuilder.Append("отстранен ");
                }
            }
            else
            {
                if (!managerRow.sex)
                {
                    stringBuilder.Append("освобождена ");
                }
                else
                {
                    stringBuilder.Append("освобожден ");
                }
            }

            // The title is built from procedure_id and is_iomanager in the accusative. With it the
            // sentence reads "…от исполнения обязанностей <title> <debtor>."
            var procedureName = ManagerTitleController.GetTitle(manProcRow.procedure_id, manProcRow.is_iomanager, Padezh.Accusative, false, true);
            stringBuilder.AppendFormat("от исполнения обязанностей {0} {1}.", procedureName, debtorName);

            // The next-hearing paragraph, separated by a blank line, is added only when the
            // setting is on, using the first contact row or null.
            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                stringBuilder.AppendLine().AppendLine();
                stringBuilder.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, contactDs.Contact.FirstOrDefault()));
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Получает текст сообщения о прекращении производства по делу о банкротстве (8)
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <param name="manProcRow">Строчка записи процедуры</param>
        /// <param name="managerRow">Строчка записи арбитражного управляющего</param>
        /// <param name="debtorRow">Строчка записи должника</param>
        /// <param name="procedureFinish">Сведения о завершении процедуры</param>
        /// <returns></returns>
        private static string GetArbitralDecree8MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow,
            ManagerProcedureFinishModel procedureFinish = null)
        {
            // Notice that bankruptcy proceedings were terminated (decree type 8). procedureFinish
            // is null when this is reached through GetMessageTextForEFRSB.
            StringBuilder stringBuilder = new StringBuilder();
            bool isPhysical = DeptorBO.IsPhysical(debtorRow);

            stringBuilder.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, true));
            stringBuilder.AppendLine().AppendLine();

            string debtorName = DeclensionExtensions.FormatFioInfoInCase(DebtorDeclension.GetNameDeclension(debtorRow), Padezh.Accusative).Trim();
            ContactDS contactDs = ContactBO.GetById(manProcRow.contact_id);

            // These three helpers supply the act word ("определением" or "постановлением"), the
            // date text and the declined court name. Each takes its values from procedureFinish
            // when one is given, and otherwise falls back to defaults or to the contact row.
            string courtActName = CourtActDeterminationType(procedureFinish);
            string date = CourtActDate(procedureFinish);
            string determinationType = CourtActDeterminationType(contactDs, procedureFinish);

            stringBuilder.AppendFormat("Настоящим сообщаю, что {0} {1} от {2} по делу № {3} ",
                courtActName, determinationType, date, manProcRow.verdict_id);

            // A citizen is named by the declined accusative form, and an organization by its
            // stored name.
            if (isPhysical)
            {
                stringBuilder.AppendFormat("производство по делу о банкротстве {0} прекращено.", debtorName);
            }
            else
            {
                stringBuilder.AppendFormat("производство по делу о банкротстве {0} прекращено.", debtorRow.name);
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Выводит сообщение для определения об удовлетворении заявления о намерении погасить требования кредиторов (17)
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <param name="manProcRow">Строчка записи процедуры</param>
        /// <param name="managerRow">Строчка записи арбитражного управляющего</param>
        /// <param name="debtorRow">Строчка записи должника</param>
        /// <returns></returns>
        private static string GetArbitralDecree17MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow)
        {
            // Notice that a declaration of intent to pay creditors' claims was granted (decree
            // type 17). The debtor name is put in the dative to fit "требования кредиторов к
            // <кому>".
            bool isPhysical = DeptorBO.IsPhysical(debtorRow);

            var sb = new StringBuilder();

            string debtorName = DeclensionExtensions.FormatFioInfoInCase(DebtorDeclension.GetNameDeclension(debtorRow), Padezh.Dative).Trim();
            string determinationType = HRULE12;
            string courtAddress = HRULE12;

            ContactDS contactDs = ContactBO.GetById(manProcRow.contact_id);
            if (contactDs.Contact.Count > 0)
            {
                determinationType = DeclensionUtils.GetTextToPadezh(contactDs.Contact[0].lastname, Padezh.Accusative);
                // The court address here includes the postal index, unlike the decree 1 and 29
                // builders.
                courtAddress = StringUtils.Address(contactDs.Contact[0].post_index,
                                                   contactDs.Contact[0].region1,
                                                   contactDs.Contact[0].city,
                                                   contactDs.Contact[0].a_address);
            }

            // AppendLine plus AppendLine gives the foundation a line break and then an empty line.
            sb.AppendLine(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, true));
            sb.AppendLine();

            // The applicant, the act date and the payment method are left as blanks for manual
            // filling.
            sb.AppendFormat("Настоящим сообщаю, что определением {0} от __.__.____ г. по делу № {1} удовлетворено заявление ___________ о намерении погасить в полном объеме требования кредиторов к {2}",
                determinationType, manProcRow.verdict_id, isPhysical ? debtorName : debtorRow.name);
            sb.AppendLine();
            sb.AppendLine("Требования кредиторов подлежат погашению путем ____________ (перечисления денежных средств на реквизиты, указанные в судебном акте либо перечисления денежных средств в депозит нотариуса) в срок до __.__.____ г.");
            sb.AppendFormat("Судебное заседание по итогам погашения требований кредиторов к {0} назначено на __.__.____ г. в __ час. __ мин. в помещении {1} по адресу: {2}.",
                isPhysical ? debtorName : debtorRow.name, determinationType, courtAddress);

            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                sb.AppendLine().AppendLine();
                sb.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, contactDs.Contact.FirstOrDefault()));
            }

            return sb.ToString();
        }

        /// <summary>
        /// Выводит сообщение для определения об удовлетворении жалобы на действия (бездействие) арбитражного управляющего (22)
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <param name="manProcRow">Строчка записи процедуры</param>
        /// <param name="managerRow">Строчка записи арбитражного управляющего</param>
        /// <param name="debtorRow">Строчка записи должника</param>
        /// <returns></returns>
        private static string GetArbitralDecree22MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow)
        {
            // Notice that a complaint against the manager was upheld (decree type 22).
            bool isPhysical = DeptorBO.IsPhysical(debtorRow);

            string debtorName = DeclensionExtensions.FormatFioInfoInCase(DebtorDeclension.GetNameDeclension(debtorRow), Padezh.Accusative).Trim();
            string manager = DeclensionExtensions.FormatFioInfoInCase(ManagerDeclension.GetNameDeclension(managerRow), Padezh.Accusative);
            string procedureName = ManagerTitleController.GetTitle(manProcRow, Padezh.Accusative, false, true, true);
            string io = ManagerTitleController.GetIO(manProcRow, Padezh.Accusative, true, true);
            string determinationType = HRULE12;

            ContactDS contactDs = ContactBO.GetById(manProcRow.contact_id);
            if (contactDs.Contact.Count > 0)
            {
                determinationType = DeclensionUtils.GetTextToPadezh(contactDs.Contact[0].lastname, Padezh.Accusative);
            }

            StringBuilder stringBuilder = new StringBuilder();

            stringBuilder.AppendLine(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, true));
            stringBuilder.AppendLine();

            // The format arguments are out of order: {4} is the acting-manager prefix from GetIO,
            // placed directly before "арбитражного управляющего", and {5} is the procedure title
            // before the debtor name.
            stringBuilder.AppendFormat("Определением {0} от __.__.____ г.  по делу № {1} удовлетворена жалоба ___________ на действия {4}арбитражного управляющего {2}, признаны незаконными действия {5} {3}, выразившиеся в _____________.",
                determinationType, manProcRow.verdict_id, manager, isPhysical ? debtorName : debtorRow.name, io, procedureName);

            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                stringBuilder.AppendLine().AppendLine();
                stringBuilder.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, contactDs.Contact.FirstOrDefault()));
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Выводит сообщение для определения об удовлетворении заявления о взыскании убытков (23)
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <param name="manProcRow">Строчка записи процедуры</param>
        /// <param name="managerRow">Строчка записи арбитражного управляющего</param>
        /// <param name="debtorRow">Строчка записи должника</param>
        /// <returns></returns>
        private static string GetArbitralDecree23MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow)
        {
            // Notice that damages were recovered from the manager (decree type 23).
            bool isDeptorPhysical = DeptorBO.IsPhysical(debtorRow);
            string debtorName = DeclensionExtensions.FormatFioInfoInCase(DebtorDeclension.GetNameDeclension(debtorRow), Padezh.Accusative).Trim();
            string managerName = DeclensionExtensions.FormatFioInfoInCase(ManagerDeclension.GetNameDeclension(managerRow), Padezh.Accusative);
            string determinationType = HRULE12;

            ContactDS contactDs = ContactBO.GetById(manProcRow.contact_id);
            if (contactDs.Contact.Count > 0)
            {
                determinationType = DeclensionUtils.GetTextToPadezh(contactDs.Contact[0].lastname, Padezh.Accusative);
            }
            string io = ManagerTitleController.GetIO(manProcRow, Padezh.Accusative, true, true);
            // When GetIO returns a non-empty prefix, it is put in front of the phrase. An empty
            // result leaves plain "арбитражного управляющего".
            string ar = "арбитражного управляющего";
            if (!string.IsNullOrEmpty(io))
            {
                ar = io + ar;
            }

            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.AppendLine(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, true));
            stringBuilder.AppendLine();

            // {4} {2} (title and manager name) and {3} (debtor) each appear twice, in the claim
            // sentence and in the recovery sentence. The amount is left blank.
            stringBuilder.AppendFormat("Определением {0} от __.__.____ г.  по делу № {1} удовлетворено заявление ___________ о взыскании с {4} {2} убытков в связи с неисполнением или ненадлежащим исполнением обязанностей в деле о банкротстве {3}. С {4} {2} в конкурсную массу {3} взысканы убытки в размере ______ руб.",
                determinationType, manProcRow.verdict_id, managerName, isDeptorPhysical ? debtorName : debtorRow.name, ar);

            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                stringBuilder.AppendLine().AppendLine();
                stringBuilder.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, contactDs.Contact.FirstOrDefault()));
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Выводит сообщение о завершении реализации имущества без освобождения от исполнения обязательств (24)
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <param name="manProcRow">Строчка записи процедуры</param>
        /// <param name="managerRow">Строчка записи арбитражного управляющего</param>
        /// <param name="debtorRow">Строчка записи должника</param>
        /// <param name="procedureFinish">Сведения о завершении процедуры</param>
        /// <returns></returns>
        private static string GetArbitralDecree24MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow, ManagerProcedureFinishModel procedureFinish = null)
        {
            // Notice that property realization ended without release from obligations (decree type
            // 24).
            StringBuilder stringBuilder = new StringBuilder();

            stringBuilder.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, true));
            stringBuilder.AppendLine().AppendLine();

            string debtorName = DeclensionExtensions.FormatFioInfoInCase(DebtorDeclension.GetNameDeclension(debtorRow), Padezh.Accusative).Trim();
            string determinationType = HRULE12;
            // Defaults: "определением", a blank date and the court from the contact row. These are
            // used unless the condition below holds.
            string courtActName = "определением";
            string date = "__.__.____ г.";

            ContactDS contactDs = ContactBO.GetById(manProcRow.contact_id);
            if (contactDs.Contact.Count > 0)
            {
                determinationType = DeclensionUtils.GetTextToPadezh(contactDs.Contact[0].lastname, Padezh.Accusative);
            }
            DBCommon.ManagerProcedureType procedureId = DBCommon.GetProcedureType(manProcRow.procedure_id);
            List<DBCommon.ManagerProcedureType> exeptionProcedures = new List<DBCommon.ManagerProcedureType>
            {
                DBCommon.ManagerProcedureType.PropertyRealization,
                DBCommon.ManagerProcedureType.DeceasedDebtor
            };

            // Court act data from procedureFinish replaces the defaults only when the procedure is
            // property realization or deceased debtor, a finish model is given, and its
            // ReleaseType is NotAccepted.
            if (exeptionProcedures.Contains(procedureId) &&
                procedureFinish != null &&
                procedureFinish.ReleaseType == ReleaseType.NotAccepted)
            {
                courtActName = CourtActDeterminationType(procedureFinish);

                date = CourtActDate(procedureFinish);

                determinationType = CourtActDeterminationType(contactDs, procedureFinish);
            }

            stringBuilder.AppendFormat("Настоящим сообщаю, что {0} {1} от {2} по делу № {3} ",
                courtActName, determinationType, date, manProcRow.verdict_id);

            // The declined debtor name fills both {0} slots in this sentence.
            stringBuilder.AppendFormat("завершена процедура реализации имущества {0}, в отношении {0} правила об освобождении от дальнейшего исполнения обязательств не применены.",
                debtorName);

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Получает текст сообщения о применении правил банкротства застройщиков (26)
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <param name="manProcRow">Строчка записи процедуры</param>
        /// <param name="debtorRow">Строчка записи должника</param>
        /// <returns></returns>
        private static string GetArbitralDecree26MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow, DeptorDS.DeptorRow debtorRow)
        {
            // A null procedure row gives an empty string before any lookup happens.
            if (manProcRow == null)
            {
                return string.Empty;
            }

            var messageBuilder = new StringBuilder();

            // Uses the id overload, so the procedure, debtor and manager rows are loaded again by
            // their ids instead of reusing the rows passed in.
            messageBuilder.AppendLine(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow.manproc_id, manProcRow.deptor_id, manProcRow.manager_id, true));

            messageBuilder.AppendLine();

            string determinationType = HRULE12;
            // The contact is read with FirstOrDefault and checked for null and an empty lastname.
            // If either check fails, HRULE12 stays.
            var contact = ContactBO.GetById(manProcRow.contact_id).Contact.FirstOrDefault();
            if (contact != null &&
                !contact.IslastnameNull() &&
                !string.IsNullOrEmpty(contact.lastname))
            {
                determinationType = DeclensionUtils.GetTextToPadezh(contact.lastname, Padezh.Accusative);
            }

            messageBuilder.AppendFormat("Определением {0} от __.__._____г.", determinationType);

            string verdictId = manProcRow.Isverdict_idNull() ? HRULE12 : manProcRow.verdict_id;
            // The case number comes from verdict_id, or HRULE12 when it is DB-null. The
            // organization name is used as stored.
            messageBuilder.AppendFormat(" по делу № {0} при банкротстве {1}", verdictId, debtorRow.name);

            messageBuilder.Append(" применены правила параграфа 7 «Банкротство застройщиков» главы IX Федерального закона от 26.10.2002 г. № 127-ФЗ «О несостоятельности (банкротстве)».");

            // Unlike most builders, the hearing text is added through AppendCourtHearingText with
            // the contact row, and no blank line is inserted first.
            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                DeclensionExtensions.AppendCourtHearingText(messageBuilder, manProcRow, contact);
            }

            return messageBuilder.ToString();
        }

        /// <summary>
        /// Выводит сообщение о завершении процедуры (21, 25, 28)
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <param name="manProcRow">Строчка записи процедуры</param>
        /// <param name="managerRow">Строчка записи арбитражного управляющего</param>
        /// <param name="debtorRow">Строчка записи должника</param>
        /// <param name="procedureFinish">Сведения о завершении процедуры</param>
        /// <returns></returns>
        private static string GetArbitralDecree21MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow,
            ManagerDS.ManagerRow managerRow,
            DeptorDS.DeptorRow debtorRow,
            ManagerProcedureFinishModel procedureFinish = null)
        {
            // Notice that a procedure was completed (decree types 21, 25, 28, and the public
            // procedure-finish wrapper). procedureFinish controls the act data and, for citizen
            // property realization, the wording about release from obligations.
            StringBuilder stringBuilder = new StringBuilder();
            DBCommon.ManagerProcedureType procedureType = DBCommon.GetProcedureType(manProcRow.procedure_id);
            stringBuilder.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, true));
            stringBuilder.AppendLine().AppendLine();

            // The nominative name without declension is the subject of "освобождается". Missing
            // parts are read as empty.
            string debtorNameNP = StringUtils.FullName(debtorRow.Isfirst_nameNull() ? string.Empty : debtorRow.first_name,
                                                       debtorRow.Ismiddle_nameNull() ? string.Empty : debtorRow.middle_name,
                                                       debtorRow.Islast_nameNull() ? string.Empty : debtorRow.last_name);
            DeclensionFIOInfo debtorDeclension = DebtorDeclension.GetNameDeclension(debtorRow);
            DeclensionFIOInfo managerDeclension = ManagerDeclension.GetNameDeclension(managerRow);
            var debtorName = DeclensionExtensions.FormatFioInfoInCase(debtorDeclension, Padezh.Accusative).Trim();
            var managerName = DeclensionExtensions.FormatFioInfoInCase(managerDeclension, Padezh.Accusative).Trim();
            ContactDS contactDs = ContactBO.GetById(manProcRow.contact_id);

            // The act word, the date and the declined court name come from procedureFinish when it
            // is given, or from the defaults and the contact row otherwise.
            var determinationType = CourtActDeterminationType(procedureFinish);

            var date = CourtActDate(procedureFinish);

            var determinationLastName = CourtActDeterminationType(contactDs, procedureFinish);

            // Default release wording, used unchanged when no finish model is given.
            string releaseIndefinalsMessage = string.Format("{0} освобождается от дальнейшего исполнения требований кредиторов, в том числе требований кредиторов, не заявленных при введении реализации имущества гражданина.", debtorNameNP);
            // The release text is rebuilt only for property realization or deceased debtor with a
            // finish model. Other procedure types never print releaseIndefinalsMessage.
            if (procedureFinish != null)
            {
                if (procedureType == DBCommon.ManagerProcedureType.PropertyRealization ||
                    procedureType == DBCommon.ManagerProcedureType.DeceasedDebtor)
                {
                    var sbfinalsMessageSB = new StringBuilder();
                    // For an accepted release, a non-blank ReleaseText is added after "за
                    // исключением". For example, ReleaseText "требований по алиментам" ends the
                    // sentence "…, за исключением требований по алиментам". A blank ReleaseText
                    // keeps the default sentence.
                    if (procedureFinish.ReleaseType == ReleaseType.Accepted)
                    {
                        if (string.IsNullOrWhiteSpace(procedureFinish.ReleaseText))
                        {
                            sbfinalsMessageSB.Append(releaseIndefinalsMessage);
                        }
                        else
                        {
                            sbfinalsMessageSB.AppendFormat("{0} освобождается от дальнейшего исполнения требований кредиторов, в том числе требований кредиторов," +
                                " не заявленных при введении реализации имущества гражданина, за исключением {1}", debtorNameNP, procedureFinish.ReleaseText);
                        }
                        sbfinalsMessageSB.AppendLine().AppendLine();
                    }
                    else
                    {
                        // Any ReleaseType other than Accepted produces the sentence saying the
                        // release rules were not applied.
                        sbfinalsMessageSB.AppendFormat("В отношении {0} не применены правила об освобождении от дальнейшего исполнения требований кредиторов.", debtorName);
                        sbfinalsMessageSB.AppendLine().AppendLine();
                    }
                    // Every rebuilt release message ends by stating that the financial manager's
                    // powers have ended.
                    sbfinalsMessageSB.AppendFormat("Полномочия финансового управляющего {0} прекращены.", managerName);
                    releaseIndefinalsMessage = sbfinalsMessageSB.ToString();
                }
            }

            // Procedure types not listed, such as observation or external management, produce only
            // the foundation and the blank lines after it.
            switch (procedureType)
            {
                case DBCommon.ManagerProcedureType.DebtRestructuring:
                    stringBuilder.AppendFormat("Настоящим сообщаю, что {0} {1} от {2} по делу № {3} ",
                        determinationType, determinationLastName, date, manProcRow.verdict_id);
                    stringBuilder.AppendFormat("завершена процедура реструктуризации долгов {0}.", debtorName);
                    break;

                case DBCommon.ManagerProcedureType.PropertyRealization:
                    stringBuilder.AppendFormat("Настоящим сообщаю, что {0} {1} от {2} по делу № {3} ",
                        determinationType, determinationLastName, date, manProcRow.verdict_id);
                    stringBuilder.AppendFormat("завершена процедура реализации имущества {0}.", debtorName);
                    stringBuilder.AppendLine().AppendLine();
                    stringBuilder.Append(releaseIndefinalsMessage);
                    break;

                case DBCommon.ManagerProcedureType.DeceasedDebtor:
                    stringBuilder.AppendFormat("Настоящим сообщаю, что {0} {1} от {2} по делу № {3} ",
                        determinationType, determinationLastName, date, manProcRow.verdict_id);
                    stringBuilder.AppendFormat("завершена процедура реализации имущества {0}.", debtorName);
                    stringBuilder.AppendLine().AppendLine();
                    stringBuilder.Append(releaseIndefinalsMessage);
                    break;

                // The competitive and absent-debtor wording always uses "Определением" with a
                // blank date. Only the court name is taken from the helper result.
                case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew:
                case DBCommon.ManagerProcedureType.AbsentDebtorNew:
                case DBCommon.ManagerProcedureType.CompetitiveProceedings:
                case DBCommon.ManagerProcedureType.AbsentDebtor:
                    stringBuilder.AppendFormat("Определением {0} от __.__.____ г. по делу № {1} ",
                        determinationLastName, manProcRow.verdict_id);

                    stringBuilder.AppendFormat("процедура конкурсного производства в отношении  {0} завершена.", debtorRow.name);
                    break;
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Выводит сообщение о продлении процедуры (29)
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <param name="manProcRow">Строчка записи процедуры</param>
        /// <param name="managerRow">Строчка записи арбитражного управляющего</param>
        /// <param name="debtorRow">Строчка записи должника</param>
        /// <returns></returns>
        private static string GetArbitralDecree29MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow)
        {
            // Notice that a procedure term was extended (decree type 29). The court details appear
            // only when the extension history has a dated court document.
            var messageBuilder = new StringBuilder();

            string longFoundation = GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, true);
            messageBuilder.AppendLine(longFoundation);

            string actualContinueDate = string.Empty;
            // The newest court document date in the extension history JSON decides between two
            // sentence openings. An empty result means no dated extension act is known.
            if (!manProcRow.Isprocedure_continue_history_jsonNull())
            {
                actualContinueDate = GetActualCourtDocDateString(manProcRow.procedure_continue_history_json);
            }

            string managerTitle = ManagerTitleController.GetTitle(manProcRow, Padezh.Nominative, true, true, true);
            DBCommon.ManagerProcedureType procedureType = DBCommon.GetProcedureType(manProcRow.procedure_id);
            string courtName = HRULE12;
            string courtAddress = HRULE12;

            // Without a dated act, the text reads "Настоящим <title in lowercase> сообщает, что
            // …". In that case courtName and courtAddress stay as HRULE12 for the hearing place at
            // the end.
            if (string.IsNullOrWhiteSpace(actualContinueDate))
            {
                messageBuilder.Append("Настоящим ");
                messageBuilder.Append(managerTitle.ToLower());
                messageBuilder.Append(" сообщает, что ");
            }
            else
            {
                messageBuilder.Append(managerTitle);
                messageBuilder.Append(" сообщает, что ");
                messageBuilder.Append("определением ");

                // With a dated act, the court is looked up here, and its address (without postal
                // index) and accusative name are reused in the closing hearing sentence.
                ContactDS contactDs = ContactBO.GetById(manProcRow.contact_id);
                if (contactDs.Contact.Count > 0)
                {
                    courtAddress = StringUtils.Address(string.Empty,
                                                       contactDs.Contact[0].region1,
                                                       contactDs.Contact[0].city,
                                                       contactDs.Contact[0].a_address);
                    courtName = DeclensionUtils.GetTextToPadezh(contactDs.Contact[0].lastname, Padezh.Accusative);
                }

                messageBuilder.Append(courtName);
                messageBuilder.Append(" от ");
                messageBuilder.AppendFormat("{0} г. ", actualContinueDate);
                messageBuilder.Append("по делу ");
                // The "№" sign is added only when verdict_def_id does not already contain one. The
                // number that follows is taken from verdict_id.
                if (manProcRow.verdict_def_id.IndexOf("№") == -1)
                {
                    messageBuilder.Append("№ ");
                }
                messageBuilder.Append(manProcRow.verdict_id);
                messageBuilder.Append(" ");
            }

            string procedureName = string.Empty;
            // Each branch ends its text with "до" so that the extension date can follow.
            switch (procedureType)
            {
                case DBCommon.ManagerProcedureType.ExternalManagementNew:
                case DBCommon.ManagerProcedureType.ExternalManagement:
                    procedureName = "внешнего управления";
                    messageBuilder.Append("процедура ").Append(procedureName).Append(", введенная в отношении ");
                    messageBuilder.Append(debtorRow.name).Append(", продлена до ");
                    break;
                case DBCommon.ManagerProcedureType.PropertyRealization:
                case DBCommon.ManagerProcedureType.DeceasedDebtor:
                    // Word order depends on the opening. Without a date the text reads "срок
                    // процедуры реализации имущества X продлен до …", and with a date it reads
                    // "продлен срок процедуры реализации имущества X до …".
                    procedureName = "процедуры реализации имущества ";
                    if (string.IsNullOrWhiteSpace(actualContinueDate))
                    {
                        messageBuilder.Append("срок ");
                    }
                    else
                    {
                        messageBuilder.Append("продлен срок ");
                    }
                    messageBuilder.Append(procedureName);

                    // Name parts go through CheckDBNull. When all of them are empty, HRULE12
                    // replaces the declined name.
                    string fullName = StringUtils.FullName(ManagerProcedureBO.CheckDBNull(debtorRow, "first_name", string.Empty),
                                                           ManagerProcedureBO.CheckDBNull(debtorRow, "middle_name", string.Empty),
                                                           ManagerProcedureBO.CheckDBNull(debtorRow, "last_name", string.Empty));
                    string debtorName = HRULE12;
                    if (!string.IsNullOrEmpty(fullName))
                    {
                        debtorName = DeclensionExtensions.FormatFioInfoInCase(DebtorDeclension.GetNameDeclension(debtorRow), Padezh.Accusative);
                    }
                    messageBuilder.Append(debtorName);

                    if (string.IsNullOrWhiteSpace(actualContinueDate))
                    {
                        messageBuilder.Append(" продлен до ");
                    }
                    else
                    {
                        messageBuilder.Append(" до ");
                    }
                    break;
                case DBCommon.ManagerProcedureType.AbsentDebtorNew:
                case DBCommon.ManagerProcedureType.AbsentDebtor:
                    procedureName = "конкурсного производства";
                    messageBuilder.Append("процедура ").Append(procedureName);
                    messageBuilder.Append(", открытая по упрощенной процедуре отсутствующего должника в отношении ");
                    messageBuilder.Append(debtorRow.name).Append(", продлена до ");
                    break;
                // Every other procedure type gets the competitive-proceedings wording.
                default:
                    procedureName = "конкурсного производства";
                    messageBuilder.Append("процедура ").Append(procedureName).Append(", открытая в отношении ");
                    messageBuilder.Append(debtorRow.name).Append(", продлена до ");
                    break;
            }

            // The extension end date, or a blank date template when procedure_continue is DB-null.
            if (manProcRow.Isprocedure_continueNull())
            {
                messageBuilder.Append("__.__.____");
            }
            else
            {
                messageBuilder.Append(manProcRow.procedure_continue.ToShortDateString());
            }

            messageBuilder.Append(" г. Судебное заседание по рассмотрению отчета ");
            // The hearing on the report names the manager title in the accusative, followed by the
            // procedureName chosen in the switch.
            messageBuilder.Append(ManagerTitleController.GetTitle(manProcRow, Padezh.Accusative, false, false, false));
            messageBuilder.Append(" о результатах проведения ").Append(procedureName).Append(" назначено на ");

            // ToShortTimeString follows the current culture, for example 14:05 under ru-RU. With
            // no session date, both date and time are blanks.
            if (manProcRow.Isnext_session_dateNull())
            {
                messageBuilder.Append("__.__.____ г. в ").Append("__:__");
            }
            else
            {
                messageBuilder.Append(manProcRow.next_session_date.Date.ToShortDateString())
                    .Append(" г. в ")
                    .Append(manProcRow.next_session_date.ToShortTimeString());
            }

            messageBuilder.Append(" в помещении ").Append(courtName).Append(" по адресу: ");
            messageBuilder.Append(courtAddress);

            return messageBuilder.ToString();
        }
        #endregion

        /// <summary>
        /// Выводит сообщение промежуточного ЕФРСБ(Дисквалификация арбитражного управляющего в связи с процедурой банкротства №2)
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <param name="manProcRow">Строчка записи процедуры</param>
        /// <param name="managerRow">Строчка записи арбитражного управляющего</param>
        /// <returns></returns>
        private static string GetDisqualificationArbitrationManager2MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow)
        {
            // Without a procedure row or a manager row, the disqualification text is empty.
            if (manProcRow == null || managerRow == null)
            {
                return string.Empty;
            }

            var sb = new StringBuilder();

            string determinationType = string.Empty;
            // The court is read only when contact_id is set and the contact has a non-empty
            // lastname. Every other case ends up as HRULE12.
            if (!manProcRow.Iscontact_idNull())
            {
                ContactDS contactDs = ContactBO.GetById(manProcRow.contact_id);
                if (contactDs.Contact.Any())
                {
                    var contact = contactDs.Contact[0];
                    if (!string.IsNullOrEmpty(contact.lastname))
                    {
                        determinationType = DeclensionUtils.GetTextToPadezh(contact.lastname, Padezh.Accusative);
                    }
                }
            }

            if (string.IsNullOrEmpty(determinationType))
            {
                determinationType = HRULE12;
            }

            sb.AppendFormat("Решением {0} от __.__._____г. ", determinationType);

            string managerName = StringUtils.FullName(managerRow.IsfirstnameNull() ? string.Empty : managerRow.firstname,
                    managerRow.IsmiddlenameNull() ? string.Empty : managerRow.middlename,
                    managerRow.IslastnameNull() ? string.Empty : managerRow.lastname);
            if (string.IsNullOrEmpty(managerName))
            {
                managerName = HRULE12;
            }

            sb.AppendFormat("по делу № ______ арбитражный управляющий {0} ", managerName);

            // The details are collected separately so that the opening parenthesis goes with
            // whichever item comes first. With no INN but with a SNILS, the block starts "(СНИЛС
            // …". When nothing is added, no parentheses appear.
            var sbDetail = new StringBuilder();

            if (!managerRow.IsinnNull() && !string.IsNullOrEmpty(managerRow.inn))
            {
                sbDetail.AppendFormat("(ИНН {0}", managerRow.inn);
            }

            if (!managerRow.IssnilsNull() && !string.IsNullOrEmpty(managerRow.snils))
            {
                sbDetail.Append(sbDetail.Length == 0 ? "(" : ", ");
                sbDetail.AppendFormat("СНИЛС {0}", managerRow.snils);
            }

            // These flags are read without a null check, so this builder expects a non-null
            // settings object, unlike GetManagerDetail.
            if (efrsbMessageSettingsInfo.ShowTelephoneAU)
            {
                DeclensionExtensions.AppendSeparated(sbDetail, EfrsbMessageTextHelper.GetTelephoneOrEmptyText(managerRow));
            }

            if (efrsbMessageSettingsInfo.ShowFaxAU)
            {
                DeclensionExtensions.AppendSeparated(sbDetail, EfrsbMessageTextHelper.GetFaxOrEmptyText(managerRow));
            }

            if (efrsbMessageSettingsInfo.ShowMobilePhoneAU)
            {
                DeclensionExtensions.AppendSeparated(sbDetail, EfrsbMessageTextHelper.GetMobilePhoneOrEmptyText(managerRow));
            }

            if (efrsbMessageSettingsInfo.ShowEMailAU)
            {
                DeclensionExtensions.AppendSeparated(sbDetail, EfrsbMessageTextHelper.GetEMailOrEmptyText(managerRow, manProcRow));
            }

            // The manager overload of GetAdressForEFRSB returns an empty string when no address is
            // found, and the address entry is then skipped.
            var address = GetAdressForEFRSB(managerRow);

            if (!string.IsNullOrEmpty(address))
            {
                sbDetail.Append(sbDetail.Length == 0 ? "(" : ", ");
                sbDetail.AppendFormat("адрес для корреспонденции {0}", address);
            }

            // The closing parenthesis is added only when at least one detail was written.
            if (sbDetail.Length > 0)
            {
                sbDetail.Append(")");
                sb.Append(sbDetail);
            }

            sb.Append(" привлечен к административной ответственности, предусмотренной частью 3.1 статьи 14.13 Кодекса Российской Федерации об административных правонарушениях, ");
            sb.Append("арбитражному управляющему назначено наказание в виде дисквалификации сроком на ______.");

            return sb.ToString();
        }

        /// <summary>
        /// Выводит сообщение ЕФРСБ по умышленному банкротству
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <param name="manProcRow">Строчка записи процедуры</param>
        /// <param name="managerRow">Строчка записи арбитражного управляющего</param>
        /// <param name="debtorRow">Строчка записи должника</param>
        /// <returns></returns>
        private static string GetDeliberateBankruptcyMessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow)
        {
            // Deliberate-bankruptcy notice: the long foundation, then the conclusions of the check
            // for citizen procedures, then the optional next hearing.
            StringBuilder stringBuilder = new StringBuilder();

            stringBuilder.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, true));

            //Если процедура для физического лица
            if (DBCommon.ProcedureForPhysical(manProcRow.procedure_id))
            {
                // The conclusions are built only when ProcedureForPhysical accepts the
                // procedure_id. For other procedures only the foundation and the optional hearing
                // remain.
                stringBuilder.AppendLine().AppendLine();

                string debtorName = DeclensionExtensions.FormatFioInfoInCase(DebtorDeclension.GetNameDeclension(debtorRow), Padezh.Accusative).Trim();

                stringBuilder.AppendFormat("Настоящим сообщаю, что на основании проведенной проверки наличия признаков фиктивного и преднамеренного банкротства должника – {0} были сделаны следующие выводы:", debtorName);
                stringBuilder.AppendLine().AppendFormat("- об отсутствии признаков преднамеренного банкротства {0};", debtorName);

                // When neither a declarant id nor a declarant name is recorded, the text states
                // that no signs of fictitious bankruptcy were found. Otherwise it states that
                // there were no grounds to check for such signs.
                if (manProcRow.Isdeclarant_idNull() && manProcRow.Isdeclarant_nameNull())
                {
                    stringBuilder.AppendLine().AppendFormat("- об отсутствии признаков фиктивного банкротства {0}.", debtorName);
                }
                else
                {
                    stringBuilder.AppendLine().AppendFormat("- основания для проведения проверки признаков фиктивного банкротства {0} отсутствуют.", debtorName);
                }
            }

            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                stringBuilder.AppendLine().AppendLine();
                // No contact row is passed to the hearing helper here.
                stringBuilder.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, null));
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Получает сообщение торгов для ЕФИР
        /// </summary>
        /// <param name="manProcRow">Строчка записи процедуры</param>
        /// <param name="lotInfo">Формулировка лота</param>
        /// <param name="isKommersant">Это публикация в Коммерсанте</param>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <returns></returns>
        public static string GetTradeMessageForElrolor(ManagerProcedureDS.ManagerProcedureRow manProcRow, string lotInfo, bool isKommersant = false, EfrsbMessageSettingsInfo efrsbMessageSettingsInfo = null)
        {
            // Builds the trade notice: who organizes the sale, on what court basis, the manager
            // and SRO details, a fixed auction phrase, and then the caller's lot text.
            StringBuilder sb = new StringBuilder();
            //собираем данные
            DBCommon.ManagerProcedureType procType = DBCommon.GetProcedureType(manProcRow.procedure_id);
            ContactDS.ContactRow contactRow = null;
            // An empty contact_id or deptor_id leaves that row null, and the method then returns
            // an empty string. A non-empty id is expected to resolve to at least one row.
            if (manProcRow.contact_id != Guid.Empty)
            {
                contactRow = ContactBO.GetById(manProcRow.contact_id).Contact[0];
            }
            DeptorDS.DeptorRow debtorRow = null;
            if (manProcRow.deptor_id != Guid.Empty)
            {
                debtorRow = DeptorBO.GetById(manProcRow.deptor_id).Deptor[0];
            }
            if (debtorRow == null || contactRow == null)
            {
                return sb.ToString();
            }

            // Citizen procedures use the accusative declined name, and other debtors use the
            // stored name. A DB-null name leaves HRULE16 in either case.
            string name = HRULE16;
            if (procType == DBCommon.ManagerProcedureType.PropertyRealization ||
                procType == DBCommon.ManagerProcedureType.DeceasedDebtor ||
                procType == DBCommon.ManagerProcedureType.DebtRestructuring) //если процедура реализации имущества гражданина или умершего или реструктуризация долгов
            {
                if (!debtorRow.IsnameNull())
                {
                    name = DeclensionExtensions.FormatFioInfoInCase(DebtorDeclension.GetNameDeclension(debtorRow), Padezh.Accusative);
                }
            }
            else if (!debtorRow.IsnameNull())
            {
                name = debtorRow.name;
            }
            string ogrn = HRULE12;
            if (!debtorRow.IsogrnNull())
            {
                ogrn = debtorRow.ogrn;
            }
            string inn = HRULE12;
            if (!debtorRow.IsinnNull())
            {
                inn = debtorRow.inn;
            }
            string place = HRULE16;
            if (!debtorRow.Isplace_birthNull())
            {
                place = debtorRow.place_birth;
            }
            string birthday = HRULE16;
            if (!debtorRow.Isdate_birthNull())
            {
                birthday = debtorRow.date_birth.ToShortDateString();
            }
            string death = HRULE16;
            if (!debtorRow.Isdate_deathNull())
            {
                death = debtorRow.date_death.ToShortDateString();
            }
            // The debtor's SNILS is printed as stored, without the mask applied to managers'
            // SNILS.
            string snils = HRULE16;
            if (!debtorRow.IssnilsNull())
            {
                snils = debtorRow.snils;
            }
            string deptorPostAdress = HRULE12;
            // The postal address is built only when all four parts are non-null. If any single
            // part is DB-null, the whole address becomes HRULE12.
            if (!debtorRow.Ispost_indexNull() &&
                !debtorRow.Isregion1Null() &&
                !debtorRow.IscityNull() &&
                !debtorRow.Isa_addressNull())
            {
                deptorPostAdress = StringUtils.Address(debtorRow.post_index,
                                                       debtorRow.region1,
                                                       debtorRow.city,
                                                       debtorRow.a_address);
            }
            // если процедура реализации имущества умершего гражданина
            // и должник снят с регистрации, вместо адреса выводится отметка о снятии с регистрации
            if (procType == DBCommon.ManagerProcedureType.DeceasedDebtor)
            {
                if (debtorRow.deregistred == true)
                {
                    deptorPostAdress = @"снят с регистрации в связи со смертью";
                }
            }

            // GetTextPadezh1 declines the court name to the accusative only when AUseMorpher is
            // on. A DB-null lastname leaves HRULE12.
            string arbMan = HRULE12;
            //склоняем имя суда в родительный и возвращаем его
            if (!contactRow.IslastnameNull())
            {
                arbMan = GetTextPadezh1(contactRow.lastname);
            }
            string deterVer = HRULE16;
            if (!manProcRow.Isverdict_idNull())
            {
                deterVer = manProcRow.verdict_id;
            }
            // isKommersant chooses ToShortDateString, for example 10.05.2021, over
            // ToLongDateString, which in ru-RU spells the month out. Both follow the current
            // culture.
            string proceedingsDate = EMPTY_DATE_TEXT;
            if (!manProcRow.Isprocedure_startNull())
            {
                if (isKommersant)
                {
                    proceedingsDate = manProcRow.procedure_start.ToShortDateString();
                }
                else
                {
                    proceedingsDate = manProcRow.procedure_start.ToLongDateString();
                }
            }


            string procedureName = string.Empty;
            string procedureDesc = string.Empty;
            // The procedure title and the description in the case used by the procedure-type
            // lookup are set only when a procedure row exists. Otherwise both stay empty. Deceased
            // debtor uses a fixed description.
            ProcedureDS proceduresDs = ProcedureBO.GetById(manProcRow.procedure_id);
            if (proceduresDs.Procedure.Count > 0)
            {
                procedureName = ManagerTitleController.GetTitle(manProcRow, Padezh.Nominative, false, false, true);

                if (procType == DBCommon.ManagerProcedureType.DeceasedDebtor) // реализация имущества умершего
                {
                    procedureDesc = "реализации имущества";
                }
                else
                {
                    procedureDesc = proceduresDs.Procedure[0].padezh_name;
                }
            }

            if (debtorRow != null && contactRow != null && manProcRow != null) //если данные заполнены
            {
                var sbPersonalDetail = new StringBuilder();
                // The personal detail block has three layouts: birth data and SNILS for property
                // realization and deceased debtor, ОГРНИП/ИНН/address for restructuring, and
                // ОГРН/ИНН/address for everyone else.
                if (procType == DBCommon.ManagerProcedureType.PropertyRealization ||
                    procType == DBCommon.ManagerProcedureType.DeceasedDebtor) //если процедура реализации имущества гражданина и умершего
                {
                    var previousFIO = string.Empty;
                    if (!debtorRow.Isprevious_fio_listNull() && !string.IsNullOrEmpty(debtorRow.previous_fio_list))
                    {
                        previousFIO = OBVEVO.Data.BO.Deptor.PreviousFIOFormulation.GetFullFormulation(debtorRow, true);
                        if (!string.IsNullOrEmpty(previousFIO))
                        {
                            previousFIO = ", " + previousFIO;
                        }
                    }

                    if (procType == DBCommon.ManagerProcedureType.DeceasedDebtor)
                    {
                        sbPersonalDetail.AppendFormat("дата рождения: {0}, место рождения: {1}, дата смерти: {2}, СНИЛС: {3}, ИНН {4}",
                            birthday,
                            place,
                            death,
                            snils,
                            inn);
                    }
                    else
                    {
                        sbPersonalDetail.AppendFormat("дата рождения: {0}, место рождения: {1}, СНИЛС: {2}, ИНН {3}",
                            birthday,
                            place,
                            snils,
                            inn);
                    }

                    if (!debtorRow.IsogrnNull() && !string.IsNullOrEmpty(debtorRow.ogrn))
                    {
                        sbPersonalDetail.AppendFormat(", ОГРНИП {0}", debtorRow.ogrn);
                    }

                    sbPersonalDetail.AppendFormat(", регистрация по месту жительства: {0}{1}", deptorPostAdress, previousFIO);
                }
                else if (procType == DBCommon.ManagerProcedureType.DebtRestructuring)
                {
                    // ОГРНИП is omitted when ogrn still holds the HRULE12 placeholder, which means
                    // the debtor's ogrn was DB-null.
                    if (ogrn == HRULE12)
                    {
                        sbPersonalDetail.AppendFormat("ИНН {0}, адрес {1}",
                            inn,
                            deptorPostAdress);
                    }
                    else
                    {
                        sbPersonalDetail.AppendFormat("ОГРНИП {0}, ИНН {1}, адрес {2}",
                            ogrn,
                            inn,
                            deptorPostAdress);
                    }
                }
                else
                {
                    sbPersonalDetail.AppendFormat("ОГРН {0}, ИНН {1}, адрес {2}",
                        ogrn,
                        inn,
                        deptorPostAdress);
                }

                sb.AppendFormat("Организатор торгов - {0} {1} ", procedureName, name);
                sb.AppendFormat("({0}, ", sbPersonalDetail);
                // The act word follows beginFoundation. Definition gives "определением <court>"
                // and Resolution gives "постановлением <begin_foundation_court in the
                // accusative>". Any other value gives "решением <court>".
                switch ((DocumentOnInproductionProcedure)manProcRow.beginFoundation)
                {
                    case OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Definition:
                        sb.AppendFormat("определением {0}", arbMan);
                        break;
                    case OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Resolution:
                        sb.AppendFormat("постановлением {0}", DeclensionUtils.GetTextToPadezh(manProcRow.begin_foundation_court, Padezh.Accusative));
                        break;
                    default:
                        sb.AppendFormat("решением {0}", arbMan);
                        break; 
                }

                sb.AppendFormat(" от {0} по делу № {1} введена процедура {2}) – ", proceedingsDate, deterVer, procedureDesc);

                // The manager row is loaded by manager_id, and its first row is read.
                ManagerDS.ManagerRow managerRow = ManagerBO.GetById(manProcRow.manager_id).Manager[0];

                //собираем данные
                string managerName = string.Empty;
                // The manager's name is printed only when first, middle and last name are all
                // non-null. Otherwise the slot stays empty, with no placeholder.
                if (!managerRow.IsfirstnameNull() &&
                   !managerRow.IsmiddlenameNull() && !managerRow.IslastnameNull())
                {
                    managerName = StringUtils.FullName(managerRow.firstname, managerRow.middlename, managerRow.lastname);
                }

                string adress = HRULE8;
                if (!managerRow.Isc_addressNull() && !string.IsNullOrEmpty(managerRow.c_address))
                {
                    adress = managerRow.c_address;
                }

                string inn1 = HRULE12;
                if (!managerRow.IsinnNull())
                {
                    inn1 = managerRow.inn;
                }

                string snils1 = HRULE8;
                if (!managerRow.IssnilsNull())
                {
                    snils1 = ManagerProcedureBO.GetSnilsWithMask(managerRow.snils);
                }

                string phone = HRULE12;
                if (!managerRow.IsphoneNull())
                {
                    phone = managerRow.phone;
                }

                string sroName = HRULE12;
                if (!managerRow.IsmemberofNull() && !string.IsNullOrEmpty(managerRow.memberof))
                {
                    sroName = ManagerBO.GetSroNameToPadezh(managerRow.memberof, Padezh.Accusative);
                }

                string sroOgrn = HRULE12;
                if (!managerRow.Issro_ogrnNull())
                {
                    sroOgrn = managerRow.sro_ogrn;
                }

                string sroInn = HRULE12;
                if (!managerRow.Issro_innNull())
                {
                    sroInn = managerRow.sro_inn;
                }

                string sroAdress = HRULE8;
                if (!managerRow.Issro_addressNull())
                {
                    sroAdress = managerRow.sro_address;
                }

                // The e-mail set on the procedure takes precedence over the manager's own e-mail,
                // and HRULE12 is used when neither exists.
                var email = HRULE12;
                if (!string.IsNullOrEmpty(manProcRow.manager_email))
                {
                    email = manProcRow.manager_email;
                }
                else if (!managerRow.IsemailNull())
                {
                    email = managerRow.email;
                }

                // The phone is always printed, falling back to HRULE12. Fax and mobile appear only
                // when the settings are given and enabled.
                sb.AppendFormat("{0} (ИНН {1}, СНИЛС {2}, почтовый адрес: {3}, адрес электронной почты: {4}, контактный номер {5}",
                           managerName,
                           inn1,
                           snils1,
                           adress,
                           email,
                           phone);

                if (efrsbMessageSettingsInfo != null)
                {
                    if (efrsbMessageSettingsInfo.ShowFaxAU)
                    {
                        DeclensionExtensions.AppendSeparated(sb, EfrsbMessageTextHelper.GetFaxOrEmptyText(managerRow));
                    }

                    if (efrsbMessageSettingsInfo.ShowMobilePhoneAU)
                    {
                        DeclensionExtensions.AppendSeparated(sb, EfrsbMessageTextHelper.GetMobilePhoneOrEmptyText(managerRow));
                    }
                }

                sb.AppendFormat(") - член {0} (ОГРН {1}, ИНН {2}, адрес: {3}), сообщает о продаже имущества {4} ",
                                sroName,
                                sroOgrn,
                                sroInn,
                                sroAdress,
                                name);

                //Символьная формулировка торгов
                sb.Append("на электронных торгах в форме открытого аукциона с открытой формой представления предложений о цене. ");
                // The lot text from the caller is appended exactly as given.
                sb.Append(lotInfo);


                if (efrsbMessageSettingsInfo != null && efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
                {
                    sb.AppendLine().AppendLine();
                    sb.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, null));
                }
            }

            return sb.ToString();
        }

        /// <summary>
        /// Формирует сообщение ЕФРСБ по инвентаризации
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <param name="manProcRow">Строчка записи процедуры</param>
        /// <param name="managerRow">Строчка записи арбитражного управляющего</param>
        /// <param name="debtorRow">Строчка записи должника</param>
        /// <returns></returns>
        private static string GetPropertyInventoryResultMessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow)
        {
            // Inventory notice: the foundation, then a fixed statement that the results are in
            // attached files, and then the optional hearing.
            StringBuilder stringBuilder = new StringBuilder();

            stringBuilder.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, true));
            stringBuilder.AppendLine().AppendLine();

            stringBuilder.AppendFormat("Настоящим сообщаю о проведении инвентаризации имущества {0}. ", debtorRow.name);
            stringBuilder.Append("Сведения о результатах проведенной инвентаризации содержатся в прикрепленных файлах.");

            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                stringBuilder.AppendLine().AppendLine();
                stringBuilder.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, null));
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Формирует сообщение ЕФРСБ об оценке имущества
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Настройки ЕФРСБ</param>
        /// <param name="manProcRow">Строчка записи процедуры</param>
        /// <param name="managerRow">Строчка записи арбитражного управляющего</param>
        /// <param name="debtorRow">Строчка записи должника</param>
        /// <returns></returns>
        private static string GetAssessmentReportMessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow)
        {
            // Assessment notice: the same structure as the inventory notice, but referring to the
            // valuation report file.
            StringBuilder stringBuilder = new StringBuilder();

            stringBuilder.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, true));
            stringBuilder.AppendLine().AppendLine();

            stringBuilder.AppendFormat("Настоящим сообщаю о проведении оценки имущества {0}. ", debtorRow.name);
            stringBuilder.Append("Отчет об оценке имущества должника содержится в прикрепленном файле.");

            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                stringBuilder.AppendLine().AppendLine();
                stringBuilder.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, null));
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// One paragraph per subsidiary-liability claim filed by the manager. It gives the filing
        /// date, the persons held liable, whether they are liable jointly, and the amount or a note
        /// that it cannot be determined.
        /// </summary>
        private static string CreateSubsidiaryMessage(SubsidiaryInfo subsidiaryDetails,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, string courtName, string deptorFullname)
        {
            var message = new StringBuilder();

            message.AppendFormat("Настоящим сообщаю, что {0} г. ",
                !subsidiaryDetails.ДатаТребований.HasValue ? "__.__.____" : subsidiaryDetails.ДатаТребований.Value.ToShortDateString());

            var procedureName = ManagerTitleController.GetTitle(manProcRow, Padezh.Nominative, false, false, true);
            message.AppendFormat("{0} обратился в {1} ", procedureName, courtName);
            message.AppendFormat("с заявлением о привлечении {0} ", subsidiaryDetails.ПривлечённыеЛица);

            // When НесколькоПривлекаемыхЛиц is set, the liability is marked as joint
            // ("солидарно").
            var solidarily = subsidiaryDetails.НесколькоПривлекаемыхЛиц ? " солидарно" : string.Empty;
            message.AppendFormat("к субсидиарной ответственности{0} по обязательствам {1}. ", solidarily, deptorFullname);
            if (subsidiaryDetails.СуммаТребований.HasValue == false)
            {
                message.Append("Определить размер ответственности на дату подачи заявления невозможно.");
            }
            else
            {
                // The format "#,0.00" groups thousands and keeps two decimals using the current
                // culture. For example, 1234567.5 becomes 1,234,567.50 under the invariant culture
                // and 1 234 567,50 under ru-RU.
                message.AppendFormat("Размер ответственности: {0:#,0.00} руб.", subsidiaryDetails.СуммаТребований.Value);
            }

            return message.ToString();
        }

        /// <summary>
        /// One paragraph per court decision on a subsidiary claim. The wording depends on
        /// Результат: granted, refused, partly granted, or any other text.
        /// </summary>
        private static string CreateDeterminationSubsidiaryMessage(SubsidiaryInfo subsidiaryDetails,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, string courtName)
        {
            var message = new StringBuilder();

            var contactFullname = ManagerTitleController.GetTitle(manProcRow, Padezh.Genitive, false, false, true);
            var claimDate = subsidiaryDetails.ДатаТребований.HasValue
                ? subsidiaryDetails.ДатаТребований.Value.ToShortDateString()
                : "__.__.____";
            // The amount sentence is empty when no amount is given. It ends in " солидарно." for
            // several liable persons, so in that case the full stop comes after that word.
            var amountText = subsidiaryDetails.СуммаТребований.HasValue
                ? string.Format("Размер ответственности составил {0} руб.{1}",
                    string.Format("{0:#,0.00}", subsidiaryDetails.СуммаТребований),
                    subsidiaryDetails.НесколькоПривлекаемыхЛиц ? " солидарно." : string.Empty)
                : string.Empty;

            // A string switch on Результат: exact matches of the three constants get their fixed
            // wording. A null or other value goes to the default branch.
            switch (subsidiaryDetails.Результат)
            {
                case AttractResult:
                    message.AppendFormat("Настоящим сообщаю, что определением {0} ", courtName);
                    message.AppendFormat("от {0} г. ", claimDate);
                    message.AppendFormat("по делу №{0} ", manProcRow.verdict_def_id);
                    message.AppendFormat("заявление {0} о привлечении {1} ", contactFullname, subsidiaryDetails.ПривлечённыеЛица);
                    message.Append("к субсидиарной ответственности удовлетворено. ");
                    message.Append(amountText);
                    break;
                case DeclineResult:
                    message.AppendFormat("Настоящим сообщаю, что определением {0} ", courtName);
                    message.AppendFormat("от {0} г. ", claimDate);
                    message.AppendFormat("по делу №{0} ", manProcRow.verdict_def_id);
                    message.AppendFormat("в удовлетворении заявления {0} о привлечении  {1} ", contactFullname, subsidiaryDetails.ПривлечённыеЛица);
                    message.Append("к субсидиарной ответственности отказано.");
                    break;
                case PartialAttractResult:
                    message.AppendFormat("Настоящим сообщаю, что определением {0} ", courtName);
                    message.AppendFormat("от {0} г. ", claimDate);
                    message.AppendFormat("по делу №{0} ", manProcRow.verdict_def_id);
                    message.AppendFormat("заявление {0} о привлечении {1} ", contactFullname, subsidiaryDetails.ПривлечённыеЛица);
                    message.Append("к субсидиарной ответственности удовлетворено частично. ");
                    message.Append(amountText);
                    break;
                // The default branch starts with "Определением" instead of "Настоящим сообщаю". It
                // adds the raw Результат text, when non-empty, after "к субсидиарной
                // ответственности".
                default:
                    message.AppendFormat("Определением {0} ", courtName);
                    message.AppendFormat("от {0} г. ", claimDate);
                    message.AppendFormat("по делу №{0} ", manProcRow.verdict_def_id);
                    message.AppendFormat("заявление {0} о привлечении {1} ", contactFullname, subsidiaryDetails.ПривлечённыеЛица);
                    message.AppendFormat("к субсидиарной ответственности{0}. ",
                        string.IsNullOrEmpty(subsidiaryDetails.Результат) ? string.Empty : " " + subsidiaryDetails.Результат);
                    message.Append(amountText);
                    break;
            }

            return message.ToString();
        }

        /// <summary>
        /// Paragraph for a subsidiary claim after the procedure has ended, stating that the grounds
        /// for liability were proven. The amount sentence is added only when an amount is known.
        /// </summary>
        private static string CreateSubsidiaryMessageForProcedureComplete(SubsidiaryInfo subsidiaryDetails, 
            ManagerProcedureDS.ManagerProcedureRow manProcRow, string courtName, string deptorFullname)
        {
            var message = new StringBuilder();

            message.AppendFormat("Определением {0} ", courtName);
            message.AppendFormat("от {0} г. ",
                subsidiaryDetails.ДатаТребований.HasValue ? subsidiaryDetails.ДатаТребований.Value.ToShortDateString() : "__.__.____");
            message.AppendFormat("по делу №{0} ", manProcRow.verdict_def_id);
            message.AppendFormat("доказано наличие оснований для привлечения  {0} ", subsidiaryDetails.ПривлечённыеЛица);
            message.AppendFormat("к субсидиарной ответственности по обязательствам {0}. ", deptorFullname);

            if (subsidiaryDetails.СуммаТребований.HasValue == true)
            {
                message.AppendFormat("Размер ответственности составил {0} руб.{1}",
                    string.Format("{0:#,0.00}", subsidiaryDetails.СуммаТребований),
                    subsidiaryDetails.НесколькоПривлекаемыхЛиц ? " солидарно." : string.Empty);
            }

            return message.ToString();
        }

        /// <summary>
        /// Notice that subsidiary-liability claims were filed. The long foundation is followed by
        /// one paragraph per claim, or by a blank template when the list is empty.
        /// </summary>
        public static string GetDeclarationPersonSusidiaryMessage(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow,
            List<SubsidiaryInfo> subsidiaryList)
        {
            bool isPhysical = DeptorBO.IsPhysical(debtorRow);

            string managerName = ManagerTitleController.GetTitle(manProcRow, Padezh.PrepositionalNoPreposition, false, false, true);
            // The court name is used as stored, without declension, after "в". The first contact
            // row must exist.
            string arbitralName = ContactBO.GetById(manProcRow.contact_id).Contact[0].lastname;

            var stringBuilder = new StringBuilder();
            stringBuilder.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, true));
            if (subsidiaryList.Any())
            {
                // A citizen debtor is named by the nominative full name from its parts, and an
                // organization by its stored name.
                var debtorFullname = isPhysical
                    ? StringUtils.FullName(debtorRow.Isfirst_nameNull() ? string.Empty : debtorRow.first_name,
                                           debtorRow.Ismiddle_nameNull() ? string.Empty : debtorRow.middle_name,
                                           debtorRow.Islast_nameNull() ? string.Empty : debtorRow.last_name)
                    : debtorRow.name;
                foreach (var subsidiary in subsidiaryList)
                {
                    stringBuilder.AppendLine().AppendLine();
                    stringBuilder.Append(CreateSubsidiaryMessage(subsidiary, manProcRow, arbitralName, debtorFullname));
                }
            }
            else
            {
                // An empty list produces a template with blank date, persons and amount, preceded
                // by a single line break instead of a blank line.
                stringBuilder.AppendLine();
                stringBuilder.AppendFormat("__.__.____ г. {0} подано в {1} заявление о привлечении контролирующих должника лиц к субсидиарной ответственности. Привлекаемые к ответственности лица: _______. Размер ответственности: _____ руб.",
                    managerName, arbitralName);
            }

            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                stringBuilder.AppendLine().AppendLine();
                stringBuilder.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, null));
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Notice of court decisions on subsidiary claims. The decisions are grouped in a fixed
        /// order whatever their order in the list.
        /// </summary>
        public static string GetActPersonSubsidiaryMessage(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, 
            ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, 
            DeptorDS.DeptorRow debtorRow, List<SubsidiaryInfo> subsidiaryList)
        {
            StringBuilder stringBuilder = new StringBuilder();

            stringBuilder.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, true));

            string determinationType = ContactBO.GetById(manProcRow.contact_id).Contact[0].lastname;
            string determinationTypeVin = DeclensionUtils.GetTextToPadezh(determinationType, Padezh.Accusative);

            // Granted decisions come first, then refused ones, then partly granted ones, and
            // finally all others, including a null Результат. Each decision gets its own paragraph
            // after a blank line.
            foreach (SubsidiaryInfo subsidiaryDetails in subsidiaryList.Where(p => p.Результат == AttractResult))
            {
                stringBuilder.AppendLine().AppendLine();
                stringBuilder.AppendFormat(CreateDeterminationSubsidiaryMessage(subsidiaryDetails,
                    manProcRow, determinationTypeVin));
            }
            foreach (SubsidiaryInfo subsidiaryDetails in subsidiaryList.Where(p => p.Результат == DeclineResult))
            {
                stringBuilder.AppendLine().AppendLine();
                stringBuilder.AppendFormat(CreateDeterminationSubsidiaryMessage(subsidiaryDetails,
                    manProcRow, determinationTypeVin));
            }
            foreach (SubsidiaryInfo subsidiaryDetails in subsidiaryList.Where(p => p.Результат == PartialAttractResult))
            {
                stringBuilder.AppendLine().AppendLine();
                stringBuilder.AppendFormat(CreateDeterminationSubsidiaryMessage(subsidiaryDetails,
                    manProcRow, determinationTypeVin));
            }
            foreach (SubsidiaryInfo subsidiaryDetails in subsidiaryList.Where(p =>
                p.Результат != AttractResult &&
                p.Результат != DeclineResult &&
                p.Результат != PartialAttractResult))
            {
                stringBuilder.AppendLine().AppendLine();
                stringBuilder.AppendFormat(CreateDeterminationSubsidiaryMessage(subsidiaryDetails,
                    manProcRow, determinationTypeVin));
            }


            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                stringBuilder.AppendLine().AppendLine();
                stringBuilder.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, null));
            }

            return stringBuilder.ToString();
        }


        /// <summary>
        /// Notice to creditors about their right to choose how to dispose of the subsidiary claim.
        /// It has the proven claims, the fixed legal text with the three options and deadlines, and
        /// the manager's address for replies.
        /// </summary>
        public static string GetCreditorChoiceRightSubsidiaryMessage(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, 
            DeptorDS.DeptorRow debtorRow, List<SubsidiaryInfo> subsidiaryList)
        {
            StringBuilder stringBuilder = new StringBuilder();

            bool isPhysical = DeptorBO.IsPhysical(debtorRow);

            string managerName = ManagerTitleController.GetTitle(manProcRow, Padezh.Nominative, false, false, true);

            stringBuilder.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, true));
            // The court name, from the first contact row in the accusative, is shared by every
            // paragraph below.
            string determinationType = DeclensionUtils.GetTextToPadezh(ContactBO.GetById(manProcRow.contact_id).Contact[0].lastname, Padezh.Accusative);

            if (subsidiaryList.Any())
            {
                string debtorName = string.Empty;
                if (isPhysical)
                {
                    debtorName = StringUtils.FullName(debtorRow.Isfirst_nameNull() ? string.Empty : debtorRow.first_name,
                                                      debtorRow.Ismiddle_nameNull() ? string.Empty : debtorRow.middle_name,
                                                      debtorRow.Islast_nameNull() ? string.Empty : debtorRow.last_name);
                }
                else
                {
                    debtorName = debtorRow.name;
                }

                // Each claim is phrased by CreateSubsidiaryMessageForProcedureComplete with the
                // same court and debtor name.
                foreach (SubsidiaryInfo subsidiaryDetails in subsidiaryList)
                {
                    stringBuilder.AppendLine().AppendLine();
                    stringBuilder.Append(CreateSubsidiaryMessageForProcedureComplete(subsidiaryDetails, manProcRow, determinationType, debtorName));
                }
            }
            else
            {
                // Without any claims, a template with blank persons and amount is written instead.
                // It uses verdict_def_id without an added "№".
                stringBuilder.AppendFormat("Определением {0}  от __.__.____ г.  по делу {1}  " +
                    "доказано наличие оснований для привлечения __________  к субсидиарной ответственности " +
                    "по обязательствам {2}. Размер ответственности составил ____  руб.",
                    determinationType, manProcRow.verdict_def_id, debtorRow.name);
            }

            // Everything from here on is fixed legal wording. Only the debtor name and the manager
            // title are inserted.
            stringBuilder.AppendLine().AppendLine();
            stringBuilder.AppendFormat("В соответствии со статьей 61.17 Федерального закона от 26.10.2002 № 127-ФЗ «О несостоятельности (банкротстве)» " +
                "сообщаю кредиторам {0} о праве выбрать способ распоряжения правом требования о привлечении к субсидиарной ответственности.",
                debtorRow.name);
            stringBuilder.AppendLine().AppendLine();

            stringBuilder.Append("В течение десяти рабочих дней со дня направления настоящего сообщения, " +
                "каждый кредитор, в интересах которого лицо привлекается к субсидиарной ответственности," +
                " вправе направить арбитражному управляющему заявление о выборе одного из следующих" +
                " способов распоряжения правом требования о привлечении к субсидиарной ответственности:");
            stringBuilder.AppendLine().AppendLine();

            stringBuilder.Append("1) взыскание задолженности по этому требованию в рамках " +
                "процедуры, применяемой в деле о банкротстве;");
            stringBuilder.AppendLine().AppendLine();

            stringBuilder.Append("2) продажа этого требования по правилам пункта 2 статьи 140" +
                " Федерального закона от 26.10.2002 N 127-ФЗ «О несостоятельности (банкротстве)»;");
            stringBuilder.AppendLine().AppendLine();

            stringBuilder.Append("3) уступка кредитору части этого требования в размере требования кредитора.");
            stringBuilder.AppendLine().AppendLine();

            stringBuilder.AppendFormat("По истечении двадцати рабочих дней со дня направления настоящего сообщения {0} " +
                "составит и направит в арбитражный суд отчет о результатах выбора кредиторами способа распоряжения правом требования " +
                "о привлечении к ответственности, в котором будут указаны сведения о выборе, сделанном каждым кредитором, размере и об очередности " +
                "погашения его требования.", managerName);
            stringBuilder.AppendLine().AppendLine();

            stringBuilder.Append("Кредитор, от которого к указанному сроку не будет получено заявление, " +
                "считается выбравшим способ, предусматривающий продажу требования о привлечении к " +
                "субсидиарной ответственности по правилам пункта 2 статьи 140 Федерального закона от " +
                "26.10.2002 N 127-ФЗ «О несостоятельности (банкротстве)».");

            stringBuilder.AppendLine().AppendLine();

            // Fallback chain for the address: a non-empty c_address, then the a_* parts, then a
            // line of fifteen underscores.
            var adress = managerRow.Isc_addressNull() ? string.Empty : managerRow.c_address;
            if (string.IsNullOrEmpty(adress))
                adress = StringUtils.Address(managerRow.a_index, managerRow.a_region, managerRow.a_city, managerRow.a_address);

            if (string.IsNullOrEmpty(adress))
                adress = "_______________";

            stringBuilder.AppendFormat("Адрес для направления кредитором заявления о выборе одного из " +
                "способов распоряжения правом требования о привлечении к субсидиарной " +
                "ответственности: {0}.", adress);

            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                stringBuilder.AppendLine().AppendLine();
                stringBuilder.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, null));
            }

            return stringBuilder.ToString();
        }
        #region ProcedureCompleteMessage
        /// <summary>
        /// Формирует сообщение о завершении процедуры с учетом сведений о завершении
        /// </summary>
        /// <param name="efrsbSettings"></param>
        /// <param name="manProcRow"></param>
        /// <param name="managerRow"></param>
        /// <param name="deptorRow"></param>
        /// <param name="managerProcedureFinish"></param>
        /// <returns></returns>
        public static string GetProcedureCompleteMessageWithProcedureFinish(EfrsbMessageSettingsInfo efrsbSettings,
            ManagerProcedureDS.ManagerProcedureRow manProcRow,
            ManagerDS.ManagerRow managerRow,
            DeptorDS.DeptorRow deptorRow,
            ManagerProcedureFinishModel managerProcedureFinish)
        {
            // Public entry for completion notices. It passes the finish model on to the decree 21
            // builder, which uses it for act data and release wording.
            return GetArbitralDecree21MessageText(efrsbSettings,
                manProcRow,
                managerRow,
                deptorRow,
                managerProcedureFinish);
        }
        #endregion            

        public static string GetProcedureProductionFinishMessageWithProcedureFinish(EfrsbMessageSettingsInfo efrsbSettings,
            ManagerProcedureDS.ManagerProcedureRow manProcRow,
            ManagerDS.ManagerRow managerRow,
            DeptorDS.DeptorRow deptorRow,
            ManagerProcedureFinishModel procedureFinish)
        {
            // Public entry for termination notices. It passes the finish model on to the decree 8
            // builder.
            return GetArbitralDecree8MessageText(efrsbSettings,
                manProcRow,
                managerRow,
                deptorRow,
                procedureFinish);
        }

        public static string GetProcedureNotReleaseMessageWithProcedureFinish(EfrsbMessageSettingsInfo efrsbSettings,
            ManagerProcedureDS.ManagerProcedureRow manProcRow,
            ManagerDS.ManagerRow managerRow,
            DeptorDS.DeptorRow deptorRow,
            ManagerProcedureFinishModel procedureFinish)
        {
            // Public entry for completion without release. The decree 24 builder uses the finish
            // model only for property realization or deceased debtor with ReleaseType NotAccepted.
            return GetArbitralDecree24MessageText(efrsbSettings,
                manProcRow,
                managerRow,
                deptorRow,
                procedureFinish);
        }

        #region Supporting method

        /// <summary>
        /// Returns "постановлением" only when the finish model names a Resolution. A null model or
        /// any other act gives "определением".
        /// </summary>
        private static string CourtActDeterminationType(ManagerProcedureFinishModel procedureFinish)
        {
            string determinationType = "определением";
            if (procedureFinish != null && procedureFinish.CourtAct == CourtAct.Resolution)
            {
                determinationType = "постановлением";
            }

            return determinationType;
        }

        /// <summary>
        /// Builds the act date text from the finish model, where DateTime.MinValue means "not set".
        /// With both dates set it gives "12.03.2024 (резолютивная часть объявлена 05.03.2024)".
        /// Only CourtDate gives "12.03.2024". Only ResolutionDate gives "__.__.____ г.
        /// (резолютивная часть объявлена 05.03.2024)". No model or no dates gives the blank
        /// "__.__.____ г.".
        /// </summary>
        private static string CourtActDate(ManagerProcedureFinishModel procedureFinish)
        {
            string date = "__.__.____ г.";

            if (procedureFinish != null)
            {
                // The dates are formatted with an explicit "dd.MM.yyyy" pattern, so the digit
                // order is fixed and the culture does not change it.
                if (procedureFinish.CourtDate != DateTime.MinValue && procedureFinish.ResolutionDate != DateTime.MinValue)
                {
                    date = string.Format("{0} (резолютивная часть объявлена {1})",
                        procedureFinish.CourtDate.ToString("dd.MM.yyyy"),
                        procedureFinish.ResolutionDate.ToString("dd.MM.yyyy"));
                }

                else if (procedureFinish.CourtDate != DateTime.MinValue)
                {
                    date = procedureFinish.CourtDate.ToString("dd.MM.yyyy");
                }

                else if (procedureFinish.ResolutionDate != DateTime.MinValue)
                {
                    date = string.Format("__.__.____ г. (резолютивная часть объявлена {0})",
                        procedureFinish.ResolutionDate.ToString("dd.MM.yyyy"));
                }

            }

            return date;
        }

        private static string CourtActDeterminationType(ContactDS contact, ManagerProcedureFinishModel procedureFinish)
        {
            string determinationType = HRULE12;
            // With no finish model and at least one contact row, the contact's lastname is
            // declined. When a finish model is given, its CourtName is declined instead, so the
            // finish model's court takes precedence over the stored contact.
            if (procedureFinish == null && contact.Contact.Count > 0)
            {
                determinationType = DeclensionUtils.GetTextToPadezh(contact.Contact[0].lastname, Padezh.Accusative);
            }
            else
            {
                determinationType = DeclensionUtils.GetTextToPadezh(procedureFinish.CourtName, Padezh.Accusative);
            }

            return determinationType;
        }

        #endregion

    }
}
