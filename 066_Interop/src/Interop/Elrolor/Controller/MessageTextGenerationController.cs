/*
 * Builds Russian-language texts for bankruptcy register (EFRSB) messages from typed data-set rows
 * that describe a managed procedure, its debtor, the arbitration manager and the court contact.
 * Most public entry points first call GetLongFoundation, which joins GetLongStart (court act, case
 * number, debtor details) and GetManagerDetailInfo (manager details). They then add paragraphs
 * chosen by message type, court act type or procedure type. A field that is missing is written as
 * a run of underscores (the HRULE constants or literal "__.__.____" dates) so the user can fill it
 * in by hand. Many builders end with the next court hearing text when the settings object's
 * ShowDateNextCourtHearing flag is set. All members are static and share only the constants below,
 * so no call order is required.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.BO.Deptor;
using OBVEVO.Data.ManagerProcedure.Controllers;
using OBVEVO.Domain.Efrsb;
using OBVEVO.Domain.Procedures;
using OBVEVO.Domain.Declension;
using Interop.Elrolor.Model;
using Declension.Helpers;
using static OBVEVO.Data.DBCommon;

namespace Interop.Elrolor.Controller
{
    /// <summary>
    /// Контроллер для осуществления работы с шаблонами сообщений
    /// </summary>
    public class MessageTextGenerationController
    {
        /// <summary>
        /// Date placeholder with blank day, month and year digits. GetTradeMessageForElrolor uses
        /// it when the procedure start date is null.
        /// </summary>
        public const string EMPTY_DATE_TEXT = "«__» _____ 20__ г.";
        /// <summary>
        /// Underscore blanks of 2, 4, 8, 12 and 16 characters, chosen per field. For example,
        /// HRULE2 fills the session hour and minute, HRULE4 fills SRO OGRN and INN, and HRULE16
        /// fills SNILS and, in some places, OGRN.
        /// </summary>
        public const string HRULE2 = "__";
        public const string HRULE4 = "____";
        public const string HRULE8 = "________";
        public const string HRULE12 = "____________";
        public const string HRULE16 = "________________";

        /// <summary>
        /// The three known court outcomes for a subsidiary liability claim are matched by exact
        /// string equality against SubsidiaryInfo.Результат, both in the switch in
        /// GetActSubsidiarySentence and in the Where filters in GetActPersonSubsidiaryMessage. Any
        /// other value, including null or a differently spelled text, goes to the default branch
        /// and the last loop.
        /// </summary>
        private const string SubsidiaryResultHoldLiable = "Привлечь к субсидиарной ответственности";
        private const string SubsidiaryResultRefuse = "Отказать в привлечении к субсидиарной ответственности";
        private const string SubsidiaryResultPartial = "Требование о привлечении к субсидиарной ответственности удовлетворено частично";

        /// <summary>
        /// Получить расширенную информацию об адресе должника для макета сообщения
        /// </summary>
        private static string GetExtendedAddressOfDebtor(DeptorDS.DeptorRow debtorRow)
        {
            // CheckDBNull returns the given fallback for a null column. Index, region and street
            // get the HRULE12 blank at once, but city falls back to an empty string so the next
            // check can tell that the city is missing.
            var index = BO.ManagerProcedureBO.CheckDBNull(debtorRow, "post_index", HRULE12);
            var region = BO.ManagerProcedureBO.CheckDBNull(debtorRow, "region1", HRULE12);
            var city = BO.ManagerProcedureBO.CheckDBNull(debtorRow, "city", string.Empty);
            var address = BO.ManagerProcedureBO.CheckDBNull(debtorRow, "a_address", HRULE12);

            // A missing city is blanked only when the region is not recognised as a federal city.
            // When GetRegionInfo finds the region and IsFederalCity confirms it, the city stays
            // empty and the address gets no extra blank, because the region already names the
            // city.
            if (string.IsNullOrEmpty(city))
            {
                var regionInfo = RegionAddressHelper.GetRegionInfo(debtorRow, true);

                if (regionInfo == null || !RegionAddressHelper.IsFederalCity(regionInfo.Name))
                    city = HRULE12;
            }

            // Joins index, region, city and street into one address string in that order.
            return StringUtils.GetFullAddress(index, region, city, address);
        }

        /// <summary>
        /// Получить расширенную информацию об адресе управляющего для макета сообщения
        /// </summary>
        private static string GetExtendedAddressOfManager(ManagerDS.ManagerRow managerRow)
        {
            // The explicit correspondence address c_address is used first whenever it is non-null
            // and non-empty. Otherwise default_post_address selects the source: 0 gives the short
            // address from the a_* columns, and 1 gives the short address from the h_* columns.
            if (!managerRow.Isc_addressNull() && !string.IsNullOrEmpty(managerRow.c_address))
            {
                return managerRow.c_address;
            }
            if (managerRow.default_post_address == 0)
            {
                return StringUtils.Address(managerRow.a_index, managerRow.a_region, managerRow.a_city,
                    managerRow.a_address, StringUtils.AddressForm.Short);
            }
            if (managerRow.default_post_address == 1)
            {
                return StringUtils.Address(managerRow.h_index, managerRow.h_region, managerRow.h_city,
                    managerRow.h_address, StringUtils.AddressForm.Short);
            }
            // This line is reached only when c_address is null or empty and default_post_address
            // is neither 0 nor 1, so the result is an empty string in either case.
            return managerRow.Isc_addressNull() ? string.Empty : managerRow.c_address;
        }


        /// <summary>
        /// Returns the latest court document date from a JSON array of ProcedureContinueInfo, as a
        /// short date string, or an empty string. Null or empty input, input that cannot be parsed,
        /// and a list in which no entry has a CourtDocDate all give an empty string.
        /// GetArbitralDecree29MessageText uses the result to choose between its two wordings.
        /// </summary>
        public static string GetActualCourtDocDateString(string procedureContinueDatesJson)
        {
            try
            {
                if (string.IsNullOrEmpty(procedureContinueDatesJson))
                    return string.Empty;

                // If the JSON is the literal null, deserialization gives null and the Where call
                // below throws. The empty catch turns that, like any parse error, into the empty
                // result.
                var dates = JsonConvert.DeserializeObject<IEnumerable<ProcedureContinueInfo>>(procedureContinueDatesJson);

                var tempList = dates.Where(d => !d.CourtDocDate.HasValue);

                // Dated entries are sorted newest first, and undated entries are placed after
                // them. FirstOrDefault therefore picks an undated entry only when no entry has a
                // date, and the HasValue check then gives an empty result. Example: entries dated
                // D1 < D2 plus one undated entry give D2.
                var lastActualContinue = dates.Where(d => d.CourtDocDate.HasValue).OrderByDescending(d => d.CourtDocDate).Concat(tempList).FirstOrDefault();
                if (lastActualContinue != null && lastActualContinue.CourtDocDate.HasValue)
                {
                    return lastActualContinue.CourtDocDate.Value.ToShortDateString();
                }
            }
            catch
            {
            }

            return string.Empty;
        }

        /// <summary>
        /// Выбирает по формату отчества либо падеж, либо оригинал
        /// </summary>
        /// <param name="oldText">Исходный текст</param>
        /// <returns>Строка, приведенная к родительному падежу, если падеж включен в настройках системы</returns>
        private static string GetCorrectPadezh(string oldText)
        {
            // The AUseMorpher setting decides whether the text is declined to the genitive through
            // StringUtils. When it is off, the text is returned unchanged. The trade notice uses
            // this for the contact's last name.
            return Settings.Instance.AUseMorpher ? StringUtils.GetTextToPadezh(oldText, Padezh.Родительный) : oldText;
        }

        #region Вспомогательные функции, используемые для подстановки текстовки

        /// <summary>
        /// Получить длинный зачин для типовых сообщений в ЕФРСБ
        /// </summary>
        /// <param name="messageSettingsInfo">Информация о макетах сообщений для ЕФРСБ</param>
        /// <param name="managerRow">Строка, содержащая информацию об арбитражном управляющем</param>
        /// <param name="debtorRow">Строка, содержащая информацию о должнике</param>
        /// <param name="contactRow">Строка контрагента, ответственного за проведение конкурсного производства</param>
        /// <param name="manProcRow">Строка, представляющая картотеку ведущихся процедур</param>
        private static string GetLongStart(EfrsbMessageSettingsInfo messageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, DeptorDS.DeptorRow debtorRow, ManagerDS.ManagerRow managerRow,
            ContactDS.ContactRow contactRow)
        {
            // Builds the opening sentence of the message: the court act and its date, the optional
            // resolution-part date, the case number, the debtor's details in parentheses, and the
            // phrase for the procedure that was opened. Citizens and legal entities get different
            // detail blocks. The result becomes the first half of GetLongFoundation.
            var sb = new StringBuilder();
            // Defaults to a single space. Observation, external management and restructuring
            // replace it with " в отношении " so the debtor's name is read as the object of the
            // procedure, for example "по делу № N в отношении <debtor>".
            var inRespectOfText = " ";
            var procedureType = ManagerTitleController.GetProcedureType(manProcRow);
            // Holds the "declared insolvent (bankrupt)" phrase, placed before beginProcedureText
            // for competitive and absent-debtor proceedings. For all other types it stays empty,
            // so nothing is inserted before the procedure phrase.
            string theCaseAbstractNumber = string.Empty;
            string beginProcedureText;


            // Each procedure type and its "New" variant map to the same phrase. DeceasedDebtor and
            // any type not listed take their text from GetDeceasedFoundation.
            switch (procedureType)
            {
                case ManagerProcedureType.CompetitiveProceedingsNew:
                case ManagerProcedureType.CompetitiveProceedings:
                    beginProcedureText = "открыто конкурсное производство";
                    theCaseAbstractNumber = "признано несостоятельным (банкротом), ";
                    break;
                case ManagerProcedureType.AbsentDebtorNew:
                case ManagerProcedureType.AbsentDebtor:
                    beginProcedureText = "открыто конкурсное производство";
                    theCaseAbstractNumber = "признано несостоятельным (банкротом) по упрощенной процедуре отсутствующего должника, ";
                    break;
                case ManagerProcedureType.ObservationNew:
                case ManagerProcedureType.Observation:
                    beginProcedureText = "введена процедура наблюдения";
                    inRespectOfText = " в отношении ";
                    break;
                case ManagerProcedureType.ExternalManagementNew:
                case ManagerProcedureType.ExternalManagement:
                    beginProcedureText = "введена процедура внешнего управления";
                    inRespectOfText = " в отношении ";
                    break;
                case ManagerProcedureType.DebtRestructuring:
                    beginProcedureText = "введена процедура реструктуризации долгов";
                    inRespectOfText = " в отношении ";
                    break;
                case ManagerProcedureType.PropertyRealization:
                    // debtorRow.sex true selects the masculine form of "declared bankrupt", and
                    // false selects the feminine form. The verb has to agree with the citizen
                    // debtor named just before it.
                    beginProcedureText = debtorRow.sex ? "признан несостоятельным (банкротом) и введена процедура реализации имущества гражданина" : "признана несостоятельной (банкротом) и введена процедура реализации имущества гражданина";
                    break;
                case ManagerProcedureType.DeceasedDebtor:
                    beginProcedureText = BO.ManagerProcedureBO.GetDeceasedFoundation(manProcRow, debtorRow);
                    break;
                default:
                    beginProcedureText = BO.ManagerProcedureBO.GetDeceasedFoundation(manProcRow, debtorRow);
                    break;
            }

            // Describes the court act that started the procedure. beginFoundation is cast to
            // DocumentOnInproductionProcedure to pick the kind of act, and the contact's last name
            // (or a blank) names the issuer. The last argument is true here and false in the
            // appointment variant below.
            var foundalion =
                ManagerProcedureExtension.GetFoundationTextForEFRSB((DocumentOnInproductionProcedure)manProcRow.beginFoundation,
                    contactRow.IslastnameNull() ? HRULE12 : contactRow.lastname,
                    manProcRow.begin_foundation_court, true
                    );

            // The start date uses the current culture's short date format. A null start date gives
            // a blank. The text reads "<act> от <date> г. ".
            sb.AppendFormat("{0} от {1} г. ",
                foundalion,
                manProcRow.Isprocedure_startNull() ? HRULE12 : manProcRow.procedure_start.ToShortDateString());

            // The resolution-part announcement is added only when its date is stored. Otherwise
            // nothing is written, not even a blank.
            if (!manProcRow.Isproc_start_resoluteNull())
                sb.AppendFormat("(резолютивная часть объявлена {0} г.) ", manProcRow.proc_start_resolute.ToShortDateString());

            // The case number comes from verdict_def_id, or a blank. inRespectOfText supplies the
            // space, or the " в отношении " phrase, before the debtor's name.
            sb.AppendFormat("по делу № {0}{1}",
                manProcRow.Isverdict_def_idNull() ? HRULE12 : manProcRow.verdict_def_id, inRespectOfText);

            //отделяем стоку для целей реализации имущества и реструктуризации долгов для коррректного формирования текстового макета
            if (procedureType == ManagerProcedureType.DebtRestructuring ||
                procedureType == ManagerProcedureType.PropertyRealization ||
                procedureType == ManagerProcedureType.DeceasedDebtor) //для всех физиков
            {
                // This branch covers citizen debtors (restructuring, property realization,
                // deceased). Their name is built from the first, middle and last names, with a
                // null part treated as empty, so an all-null name gives an empty string.
                var manName = StringUtils.FullName(
                    debtorRow.Isfirst_nameNull() ? string.Empty : debtorRow.first_name,
                    debtorRow.Ismiddle_nameNull() ? string.Empty : debtorRow.middle_name,
                    debtorRow.Islast_nameNull() ? string.Empty : debtorRow.last_name);

                string name = string.Empty;
                // For property realization and deceased debtors the name stays in the form
                // FullName produces. An empty name becomes the HRULE12 blank.
                if (procedureType == ManagerProcedureType.PropertyRealization || procedureType == ManagerProcedureType.DeceasedDebtor) name = manName == string.Empty ? HRULE12 : manName;

                // Restructuring uses the genitive form from DebtorDeclension, because the sentence
                // reads "в отношении <debtor in genitive>". If no name parts are stored, it uses
                // the blank.
                if (procedureType == ManagerProcedureType.DebtRestructuring)
                {
                    if (string.IsNullOrEmpty(manName))
                    {
                        name = HRULE12;
                    }
                    else
                    {
                        name = TextExtensions.FormatByCase(DebtorDeclension.GetNameDeclension(debtorRow), Padezh.Родительный);
                    }
                }

                // A stored SNILS is formatted by GetSnilsWithMask. A null or empty SNILS keeps the
                // 16-character blank.
                string snils = HRULE16;

                if (!debtorRow.IssnilsNull() && !string.IsNullOrEmpty(debtorRow.snils))
                    snils = BO.ManagerProcedureBO.GetSnilsWithMask(debtorRow.snils);

                sb.Append(name);
                // Opens the parenthesised detail block, which is closed further down. A null birth
                // date or birth place is shown as a blank.
                sb.AppendFormat(" (дата рождения: {0} г.",
                    debtorRow.Isdate_birthNull() ? HRULE12 : debtorRow.date_birth.ToShortDateString()
                    );
                sb.AppendFormat(", место рождения: {0}", debtorRow.Isplace_birthNull() ? HRULE12 : debtorRow.place_birth);

                // The death date is written only for deceased debtors. For them a null date gives
                // a blank.
                if (procedureType == ManagerProcedureType.DeceasedDebtor)
                    sb.AppendFormat(", дата смерти: {0} г.",
                        debtorRow.Isdate_deathNull() ? HRULE12 : debtorRow.date_death.ToShortDateString()
                        );

                sb.AppendFormat(", СНИЛС {0}", snils);
                // INN always appears, with a blank when it is null. OGRNIP, by contrast, is left
                // out entirely unless it is stored and non-empty.
                sb.AppendFormat(", ИНН {0}", debtorRow.IsinnNull() ? HRULE12 : debtorRow.inn);

                if (!debtorRow.IsogrnNull() && !string.IsNullOrEmpty(debtorRow.ogrn))
                    sb.AppendFormat(", ОГРНИП {0}", debtorRow.ogrn);

                string address;

                // When all four registration address parts are empty, region2 is written under the
                // label for actual place of residence. Otherwise the short registration address is
                // built from post_index, region1, city and a_address.
                if (string.IsNullOrEmpty(debtorRow.post_index) && string.IsNullOrEmpty(debtorRow.region1) &&
                    string.IsNullOrEmpty(debtorRow.city) && string.IsNullOrEmpty(debtorRow.a_address))
                    address = ", фактическое место жительства: " + debtorRow.region2;
                else
                    address = ", адрес регистрации по месту жительства: " +
                              StringUtils.Address(debtorRow.post_index, debtorRow.region1, debtorRow.city, debtorRow.a_address, StringUtils.AddressForm.Short);

                // For a deceased debtor flagged as deregistered, the registration address is
                // replaced with a fixed text saying the registration was cancelled because of
                // death. This holds even if an address is stored.
                if (procedureType == ManagerProcedureType.DeceasedDebtor && debtorRow.deregistred)
                    address = ", адрес регистрации по месту жительства: снят с регистрации в связи со смертью";

                sb.Append(address);

                // Earlier names are added only when previous_fio_list has content, and the ", "
                // separator is added only if PreviousFIOFormulation returns a non-empty text.
                if (!debtorRow.Isprevious_fio_listNull() && !string.IsNullOrEmpty(debtorRow.previous_fio_list))
                {
                    var prevNames = PreviousFIOFormulation.GetFullFormulation(debtorRow, true);

                    if (!string.IsNullOrEmpty(prevNames))
                        sb.AppendFormat(", {0}", prevNames);
                }
                // Closes the detail block opened with the birth date. EndWithDot is meant to end
                // the procedure phrase with a period.
                sb.Append(")");
                sb.AppendFormat(" {0}", StringExtensions.EndWithDot(beginProcedureText));
            }
            else
            {
                // For legal entities the block is name, OGRN, INN and the extended address from
                // GetExtendedAddressOfDebtor. Example for competitive proceedings: "<name> (ОГРН
                // …, ИНН …, адрес: …) признано несостоятельным (банкротом), открыто конкурсное
                // производство."
                sb.Append(debtorRow.name);
                sb.AppendFormat(" (ОГРН {0}", debtorRow.IsogrnNull() ? HRULE16 : debtorRow.ogrn);
                sb.AppendFormat(", ИНН {0}", debtorRow.IsinnNull() ? HRULE12 : debtorRow.inn);
                sb.AppendFormat(", адрес: {0})", GetExtendedAddressOfDebtor(debtorRow));
                sb.AppendFormat(" {0}{1}.", theCaseAbstractNumber, beginProcedureText);
            }

            return sb.ToString();
        }

        /// <summary>
        /// Получить информацию о лице, действия которого обжалуются для случаев, когда значение обжалуемого лица ("арбитражного управляющего" или "арбитражного управляющего Иванова И.И.")
        /// </summary>
        /// <param name="messageSettingsInfo">Информация о макетах сообщений для ЕФРСБ</param>
        /// <param name="manProcRow">Строка, представляющая картотеку ведущихся процедур</param>
        /// <param name="managerRow">Строка, содержащая информацию об арбитражном управляющем</param>
        /// <param name="contactRow">Строка контрагента, ответственного за проведение конкурсного производства</param>
        /// <param name="inOperativePartDefinitionThen">Текст, включаемый в сведения об арбитражном управляющем</param>
        /// <returns></returns>
        private static string GetLongStartWhoseActionsHasBeenChallenged(EfrsbMessageSettingsInfo messageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow,
            ManagerDS.ManagerRow managerRow, ContactDS.ContactRow contactRow, string inOperativePartDefinitionThen)
        {
            // Builds a sentence about the manager's appointment, followed by manager and SRO
            // details. If IsAppointFondationMatchWithBeginFoundation reports that the appointment
            // came from the same act that opened the procedure, only the title with "утвержден" is
            // written. Otherwise the appointing act, its date, the optional resolution part and
            // the case number come first.
            var sb = new StringBuilder();
            var procedureType = ManagerTitleController.GetProcedureType(manProcRow);
            // The title is requested in the dative. An "а" is appended for a female manager (sex
            // false), so the participle agrees: "утвержден" or "утверждена".
            var managerTitle = ManagerTitleController.GetTitle(manProcRow, Padezh.Дательный, true, false, true);
            managerTitle += " утвержден";
            if (!managerRow.sex) managerTitle += "а";

            if (ManagerProcedureExtension.IsAppointFondationMatchWithBeginFoundation(manProcRow, procedureType))
            {
                sb.Append(managerTitle);
            }
            else
            {
                var foundalion =
                    ManagerProcedureExtension.GetFoundationTextForEFRSB((DocumentOnInproductionProcedure)manProcRow.appointFoundation,
                        contactRow.IslastnameNull() ? HRULE12 : contactRow.lastname,
                        manProcRow.appoint_foundation_court, false
                        );

                sb.AppendFormat("{0} от {1} г.", foundalion, manProcRow.assigned_manager_date.ToShortDateString());

                if (!manProcRow.Isassigned_manager_resoluteNull())
                    sb.AppendFormat(" (резолютивная часть объявлена {0} г.)", manProcRow.assigned_manager_resolute.ToShortDateString());

                // The title is lower-cased here because it follows the case number in the middle
                // of the sentence, while in the other branch it starts the text.
                sb.AppendFormat(" по делу № {0} {1}", manProcRow.verdict_def_id, managerTitle.ToLower());
            }

            sb.AppendFormat(" {0}",
                GetManagerDetailInfo(messageSettingsInfo, manProcRow, managerRow, inOperativePartDefinitionThen));

            // SRO membership follows a dash and ends the sentence with a period: " - член <SRO>
            // (…)."
            sb.AppendFormat(" - {0}.", GetSroDetailInfo(managerRow));

            return sb.ToString();
        }

        /// <summary>
        /// Получить информацию об арбитражном управляющем
        /// </summary>
        /// <param name="messageSettingsInfo">Информация об используемом макете типового сообщения</param>
        /// <param name="managerRow">Строка, содержащая информацию об арбитражном управляющем</param>
        /// <param name="manProcRow">Строка, представляющая картотеку ведущихся процедур</param>
        /// <param name="inTheCaseOfDebtorSentence">Текст, включаемый в зачин (для вариации 'в деле о банкротстве ...' задать ', в деле о банкротстве ...')</param>
        /// <returns></returns>
        private static string GetManagerDetailInfo(EfrsbMessageSettingsInfo messageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow,
            ManagerDS.ManagerRow managerRow, string inTheCaseOfDebtorSentence)
        {
            // Produces "<full name> (ИНН …, СНИЛС …[, contacts]<extra>)".
            // inTheCaseOfDebtorSentence is inserted just before the closing parenthesis, so the
            // caller must start it with its own separator. GetLongFoundation passes a text that
            // begins with ", ".
            var sb = new StringBuilder();

            var managerName = StringUtils.FullName(
                managerRow.IsfirstnameNull() ? string.Empty : managerRow.firstname,
                managerRow.IsmiddlenameNull() ? string.Empty : managerRow.middlename,
                managerRow.IslastnameNull() ? string.Empty : managerRow.lastname);

            // If no name parts are stored, the name is replaced by a blank so the parenthesis has
            // something before it.
            if (string.IsNullOrEmpty(managerName)) managerName = HRULE12;

            sb.AppendFormat("{0} (", managerName);
            sb.AppendFormat("ИНН {0}", managerRow.IsinnNull() ? HRULE12 : managerRow.inn);

            var snils = HRULE16;

            if (!managerRow.IssnilsNull() && !string.IsNullOrEmpty(managerRow.snils))
                snils = BO.ManagerProcedureBO.GetSnilsWithMask(managerRow.snils);

            sb.AppendFormat(", СНИЛС {0}", snils);

            // Each contact item is added only when its flag is set. The ?. together with ?? false
            // means a null settings object shows none of them.
            if (messageSettingsInfo?.ShowTelephoneAU ?? false) TextExtensions.AppendCommaSeparated(sb, EfrsbMessageTextHelper.GetTelephoneOrEmptyText(managerRow));
            if (messageSettingsInfo?.ShowFaxAU ?? false) TextExtensions.AppendCommaSeparated(sb, EfrsbMessageTextHelper.GetFaxOrEmptyText(managerRow));
            if (messageSettingsInfo?.ShowMobilePhoneAU ?? false) TextExtensions.AppendCommaSeparated(sb, EfrsbMessageTextHelper.GetMobilePhoneOrEmptyText(managerRow));
            if (messageSettingsInfo?.ShowEMailAU ?? false) TextExtensions.AppendCommaSeparated(sb, EfrsbMessageTextHelper.GetEMailOrEmptyText(managerRow, manProcRow));

            sb.Append(inTheCaseOfDebtorSentence);
            sb.Append(")");

            return sb.ToString();
        }

        /// <summary>
        /// Получить информацию о саморегулируемой организации
        /// </summary>
        /// <param name="managerRow">Строка, содержащая информацию об арбитражном управляющем</param>
        private static string GetSroDetailInfo(ManagerDS.ManagerRow managerRow)
        {
            // Writes "член <SRO in genitive> (ОГРН …, ИНН …, адрес: …)". A missing membership name
            // becomes HRULE12, while a missing SRO OGRN or INN gets the shorter HRULE4 blank.
            var sb = new StringBuilder();

            sb.AppendFormat("член {0}",
                (!managerRow.IsmemberofNull() && !string.IsNullOrEmpty(managerRow.memberof)) ? BO.ManagerBO.GetSroNameToPadezh(managerRow.memberof, Padezh.Родительный) : HRULE12);
            sb.AppendFormat(" (ОГРН {0}, ИНН {1}, адрес: {2})",
                managerRow.Issro_ogrnNull() ? HRULE4 : managerRow.sro_ogrn,
                managerRow.Issro_innNull() ? HRULE4 : managerRow.sro_inn,
                managerRow.sro_address);

            return sb.ToString();
        }

        #endregion

        /// <summary>
        /// Получить длинный зачин типового сообщения в ЕФРСБ
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Информация о макетах сообщений для ЕФРСБ</param>
        /// <param name="isAddressShowInMessage">Отображать ли в сообщении адрес для кореспонденций</param>
        public static string GetLongFoundation(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            Guid manproc_id, Guid deptor_id, Guid manager_id, bool isAddressShowInMessage = true)
        {
            // Loads the three rows by id and passes them to the row-based overload. FirstOrDefault
            // gives null when a lookup returns no row. GetArbitralDecree26MessageText is the
            // caller of this overload.
            var manProcRow = BO.ManagerProcedureBO.GetByManProcId(manproc_id).ManagerProcedure.FirstOrDefault();
            var debtorRow = BO.DeptorBO.GetById(deptor_id).Deptor.FirstOrDefault();
            var managerRow = BO.ManagerBO.GetById(manager_id).Manager.FirstOrDefault();
            return GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, isAddressShowInMessage);
        }

        /// <summary>
        /// Получить длинный зачин типового сообщения в ЕФРСБ
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Информация о макетах сообщений для ЕФРСБ</param>
        /// <param name="manProcRow">Строка, представляющая картотеку ведущихся процедур</param>
        /// <param name="debtorRow">Строка, содержащая информацию о должнике</param>
        /// <param name="managerRow">Строка, содержащая информацию об арбитражном управляющем</param>
        /// <param name="showAddressInMessage">Отображать ли в сообщении адрес для кореспонденций</param>
        public static string GetLongFoundation(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, DeptorDS.DeptorRow debtorRow, ManagerDS.ManagerRow managerRow,
            bool showAddressInMessage = true)
        {
            // Combines GetLongStart and GetManagerDetailInfo into the shared opening used by most
            // message builders. The court contact is taken as Contact[0] of the contact_id lookup,
            // so at least one contact row must exist.
            var sb = new StringBuilder();
            var contactRow = BO.ContactBO.GetById(manProcRow.contact_id).Contact[0];

            var addressOfCorrespondenceManagerText = string.Empty;
            // The correspondence-address clause is built only when requested. The parameter
            // defaults to true, and none of the calls in this class pass false.
            if (showAddressInMessage)
            {
                // The manager's title in the accusative names the recipient. The address comes
                // from c_address, then from the short a_* address, and last from a blank.
                var managerTitleText = ManagerTitleController.GetTitle(manProcRow, Padezh.Винительный, false, false, true);

                //адрес управляющего с расширенными настройками
                var regionalManagerString = BO.ManagerProcedureBO.CheckDBNull(managerRow, "c_address", string.Empty);

                //в случае его отсутствия - используем старый способ
                if (string.IsNullOrEmpty(regionalManagerString))
                    regionalManagerString = StringUtils.Address(
                        managerRow.a_index, managerRow.a_region, managerRow.a_city, managerRow.a_address,
                        StringUtils.AddressForm.Short);

                if (string.IsNullOrEmpty(regionalManagerString)) regionalManagerString = HRULE12;

                //адрес для направления корреспонденции
                addressOfCorrespondenceManagerText += string.Format(", адрес для направления корреспонденции {0}: {1}",
                    managerTitleText,
                    regionalManagerString
                    );
            }

            // Result: "<long start> <manager details>". The correspondence clause starts with ",
            // ", so it appears inside the manager's parentheses after SNILS and any contact items.
            sb.AppendFormat("{0} {1}", GetLongStart(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, contactRow),
                GetManagerDetailInfo(efrsbMessageSettingsInfo, manProcRow, managerRow, addressOfCorrespondenceManagerText)
                    );
            return sb.ToString();
        }


        /// <summary>
        /// Получить текст типового сообщения в ЕФРСБ
        /// </summary>
        public static string GetMessageTextForEFRSB(MessageType messageType, ArbitralDecreeType arbitralDecreeType,
            EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow,
            DeptorDS.DeptorRow debtorRow)
        {
            // Dispatches a message type, and for court acts the decree type, to the matching
            // builder. A decree type not listed, and any message type without a case, falls
            // through to the plain opening plus the optional hearing text.
            switch (messageType)
            {

                case MessageType.ArbitralDecree:
                    switch (arbitralDecreeType)
                    {
                        // Decree types 1, 7, 11, 18 and 19 share one template, which itself
                        // branches on the procedure type.
                        case ArbitralDecreeType.ArbitralDecree1:
                        case ArbitralDecreeType.ArbitralDecree7:
                        case ArbitralDecreeType.ArbitralDecree11:
                        case ArbitralDecreeType.ArbitralDecree18:
                        case ArbitralDecreeType.ArbitralDecree19:
                            return GetArbitralDecree1MessageText(efrsbMessageSettingsInfo, manProcRow, managerRow, debtorRow);
                        // Decree types 21, 25 and 28 share the procedure-completion template.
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
                            // This builder takes no manager row. It reloads the opening's rows by
                            // id from manProcRow.
                            return GetArbitralDecree26MessageText(efrsbMessageSettingsInfo, manProcRow, debtorRow);
                        case ArbitralDecreeType.ArbitralDecree29:
                            return GetArbitralDecree29MessageText(efrsbMessageSettingsInfo, manProcRow, managerRow, debtorRow);
                    }
                    // Leaving the inner switch here sends unmatched decree types to the generic
                    // fallback below.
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

            // Fallback: only the shared opening, with AppendCourtHearingIfEnabled adding hearing
            // text according to the settings. No contact row is passed to it.
            return TextExtensions.AppendCourtHearingIfEnabled(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow),
                efrsbMessageSettingsInfo, manProcRow, null);
        }


        // определение суда с направлением кореспонденции в адрес управляющего
        public static string GetArbitralDecree6MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow,
            bool isAboutDismissal = false)
        {
            // Builds the notice that a court act released or removed the manager from office.
            // isAboutDismissal selects "отстранен" (removed); otherwise "освобожден" (released) is
            // used. Either gets a feminine "а" when managerRow.sex is false. The act date stays a
            // blank for manual entry.
            var sb = new StringBuilder();

            sb.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow));

            sb.AppendLine().AppendLine();

            var fio = DebtorDeclension.GetNameDeclension(debtorRow);
            var debtorString = TextExtensions.FormatByCase(fio, Padezh.Родительный).Trim();
            string judgeDeclensioned = HRULE12;
            // This is the whole contact data set, not a row. Its Count guards the lookup, so a
            // missing contact leaves the HRULE12 blank instead of a name.
            var contactRow = BO.ContactBO.GetById(manProcRow.contact_id);
            if (contactRow.Contact.Count > 0)
            {
                judgeDeclensioned = StringUtils.GetTextToPadezh(contactRow.Contact[0].lastname, Padezh.Родительный);
            }

            // This paragraph uses verdict_id for the case number, while the opening above used
            // verdict_def_id.
            sb.AppendFormat("Определением {0} от __.__.____ г. по делу № {1} {2} ", judgeDeclensioned, manProcRow.verdict_id, BO.ManagerBO.GetManagerName(managerRow, false));
            if (isAboutDismissal)
            {
                if (!managerRow.sex) sb.Append("отстранена ");
                else sb.Append("отстранен ");
            }
            else
            {
                if (!managerRow.sex) sb.Append("освобождена ");
                else sb.Append("освобожден ");
            }

            // The procedure title is taken in the genitive through the overload keyed by
            // procedure_id and is_iomanager, to follow "от исполнения обязанностей".
            var procedureName = ManagerTitleController.GetTitle(manProcRow.procedure_id, manProcRow.is_iomanager, Padezh.Родительный, false, true);
            sb.AppendFormat("от исполнения обязанностей {0} {1}.", procedureName, debtorString);

            //добавим текст о дате следующего заседания
            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                // FirstOrDefault passes null to the hearing helper when the contact lookup
                // returned no rows.
                sb.AppendLine().AppendLine();
                sb.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, contactRow.Contact.FirstOrDefault()));
            }

                return sb.ToString();
        }

        /// <summary>
        /// Получить текст сообщения «Определение об открытии конкурсного производства/Определение о введении наблюдения/Определение о введении внешнего управления/Определение о введении процедуры реструктуризации долгов гражданина/ Определение о введении реализации имущества гражданина/ Определение о признании должника банкротом … и введении реализации имущества (признание банкротом и введение процедуры одновременно)»; 
        /// тип макета сообщения - типовое
        /// </summary>
        private static string GetArbitralDecree1MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow)
        {
            // Template for court acts that open a procedure. After the shared opening, a
            // procedure-specific paragraph covers claim deadlines, the correspondence address, the
            // registry close date and the hearing. Contact[0] is indexed directly, so a contact
            // row must exist.
            var t = new StringBuilder();

            t.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow));

            var contactRow = BO.ContactBO.GetById(manProcRow.contact_id);
            // The court address is the short form without a postal index.
            var courtAddress = StringUtils.Address(string.Empty, contactRow.Contact[0].region1, contactRow.Contact[0].city, contactRow.Contact[0].a_address, StringUtils.AddressForm.Short);

            // The date is shown as soon as next_session_date exists, but hour and minute replace
            // their blanks only when the stored time is not exactly midnight. Example: a session
            // stored at 14:05 gives "14 ч. 05 мин.", and one stored at 00:00 gives "__ ч. __
            // мин.".
            var sessionDate = "__.__.____ г.";
            var sessionHour = HRULE2;
            var sessionMinute = HRULE2;
            if (!manProcRow.Isnext_session_dateNull())
            {
                sessionDate = manProcRow.next_session_date.ToShortDateString() + " г.";
                if (manProcRow.next_session_date.Hour > 0 || manProcRow.next_session_date.Minute > 0)
                {
                    sessionHour = manProcRow.next_session_date.Hour.ToString();
                    sessionMinute = manProcRow.next_session_date.Minute.ToString();
                    // Only the minute is zero-padded. The hour keeps its natural width, so 9:05
                    // gives "9 ч. 05 мин.".
                    if (sessionMinute.Length == 1) sessionMinute = "0" + sessionMinute;
                }
            }

            var sessionText = string.Format("{0} в {1} ч. {2} мин. в помещении суда по адресу: {3}", sessionDate, sessionHour, sessionMinute, courtAddress);

            var registryCloseDate = "__.__.____ г.";
            if (!manProcRow.Isregistryclose_dateNull()) registryCloseDate = manProcRow.registryclose_date.ToShortDateString() + " г.";

            var procedureType = DBCommon.GetProcedureType(manProcRow.procedure_id, null);
            var managerTitle = ManagerTitleController.GetTitle(manProcRow, Padezh.Винительный, false, true, true);
            // A non-null c_address is used even when it is empty. Only a null c_address switches
            // to the full address built from the a_* columns.
            var managerAddress = managerRow.Isc_addressNull()
                ? StringUtils.GetFullAddress(managerRow.a_index, managerRow.a_region, managerRow.a_city, managerRow.a_address)
                : managerRow.c_address;
            var correspondenceText = string.Format("Адрес для заявления кредиторами требований и направления корреспонденции {0}: {1}.", managerTitle, managerAddress);

            // Observation and restructuring add a claims paragraph and a fixed hearing sentence.
            // Competitive and absent-debtor proceedings add the registry close date and the
            // hearing only if the setting is on. External management adds only the optional
            // hearing. Realization and deceased debtors add the close date, plus the hearing only
            // when next_session_date is stored. Other types add nothing.
            switch (procedureType)
            {
                case ManagerProcedureType.ObservationNew:
                case ManagerProcedureType.Observation:
                    t.AppendLine();
                    // Observation names the debtor with the raw name column (no declension) in the
                    // sentence about the thirty-day claim period after publication in the
                    // newspaper.
                    t.Append("Для целей участия в первом собрании кредиторов требования принимаются в течение тридцати календарных дней с даты опубликования сообщения о введении в отношении " + debtorRow.name + " наблюдения в газете «Коммерсантъ». " + correspondenceText).AppendLine();
                    t.AppendFormat("Судебное заседание по рассмотрению дела о банкротстве назначено на {0}.", sessionText);
                    break;
                case ManagerProcedureType.CompetitiveProceedingsNew:
                case ManagerProcedureType.AbsentDebtorNew:
                case ManagerProcedureType.CompetitiveProceedings:
                case ManagerProcedureType.AbsentDebtor:
                    t.AppendLine();
                    // A legal entity's name is declined to the genitive through StringUtils, while
                    // the citizen branches below use the structured DebtorDeclension.
                    t.Append("Реестр требований кредиторов подлежит закрытию " + registryCloseDate + " (по истечении двух месяцев с даты опубликования сообщения об открытии конкурсного производства в отношении " + StringUtils.GetTextToPadezh(debtorRow.name, Padezh.Родительный) + " в газете «Коммерсантъ»). " + correspondenceText);
                    if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing) TextExtensions.AppendNextCourtHearing(t, manProcRow, contactRow.Contact[0]);
                    break;
                case ManagerProcedureType.ExternalManagementNew:
                case ManagerProcedureType.ExternalManagement:
                    if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing) TextExtensions.AppendNextCourtHearing(t, manProcRow, contactRow.Contact[0]);
                    break;
                case ManagerProcedureType.DebtRestructuring:
                    var restructuringDebtorName = TextExtensions.FormatByCase(DebtorDeclension.GetNameDeclension(debtorRow), Padezh.Родительный);
                    t.AppendLine();
                    t.Append("Для целей включения в реестр требований кредиторов и участия в первом собрании кредиторов требования принимаются в течение двух месяцев с даты опубликования сообщения о введении в отношении " + restructuringDebtorName + " реструктуризации долгов в газете «Коммерсантъ». " + correspondenceText).AppendLine();
                    t.AppendFormat("Судебное заседание по рассмотрению дела о банкротстве назначено на {0}.", sessionText);
                    break;
                case ManagerProcedureType.PropertyRealization:
                case ManagerProcedureType.DeceasedDebtor:
                    var citizenDebtorName = TextExtensions.FormatByCase(DebtorDeclension.GetNameDeclension(debtorRow), Padezh.Родительный);
                    t.AppendLine();
                    t.Append("Реестр требований кредиторов подлежит закрытию " + registryCloseDate + " (по истечении двух месяцев с даты опубликования сообщения о введении реализации имущества " + citizenDebtorName + " в газете «Коммерсантъ»). " + correspondenceText);
                    // The hearing sentence depends on a stored session date rather than on the
                    // ShowDateNextCourtHearing setting.
                    if (!manProcRow.Isnext_session_dateNull())
                    {
                        t.AppendLine();
                        t.AppendFormat("Судебное заседание по результатам процедуры реализации имущества назначено на {0}.", sessionText);
                    }
                    break;
            }

            return t.ToString();
        }

        /// <summary>
        /// Получить текст сообщения «Определение о прекращении производства по делу о банкротстве»; 
        /// тип макета сообщения - типовое
        /// </summary>
        private static string GetArbitralDecree8MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow)
        {
            // Builds the notice that a bankruptcy case was terminated. A physical-person debtor is
            // named by the genitive declined full name, and any other debtor by the raw name
            // column. The act date remains a blank.
            var t = new StringBuilder();

            var isPhysical = BO.DeptorBO.IsPhysical(debtorRow);
            t.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow));

            t.AppendLine().AppendLine();

            var fio = DebtorDeclension.GetNameDeclension(debtorRow);
            var debtorString = TextExtensions.FormatByCase(fio, Padezh.Родительный).Trim();
            string judgeDeclensioned = HRULE12;
            var contactRow = BO.ContactBO.GetById(manProcRow.contact_id);
            if (contactRow.Contact.Count > 0)
            {
                judgeDeclensioned = StringUtils.GetTextToPadezh(contactRow.Contact[0].lastname, Padezh.Родительный);
            }

            t.AppendFormat("Настоящим сообщаю, что определением {0} от __.__.____ г. по делу № {1} ", judgeDeclensioned, manProcRow.verdict_id);
            if (isPhysical) t.AppendFormat("производство по делу о банкротстве {0} прекращено.", debtorString);
            else t.AppendFormat("производство по делу о банкротстве {0} прекращено.", debtorRow.name);

            return t.ToString();
        }

        /// <summary>
        /// Получить текст сообщения «Определение об удовлетворении заявления о намерении погасить требования кредиторов»; 
        /// тип макета сообщения - типовое
        /// </summary>
        private static string GetArbitralDecree17MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow)
        {
            // Builds the notice that an application to pay off all creditors' claims was granted.
            // The applicant, payment method and deadline are blanks for manual entry. The hearing
            // on the results gets the court's address from the contact row when one exists.
            var isPhysical = BO.DeptorBO.IsPhysical(debtorRow);

            var t = new StringBuilder();

            var fioDeclensioned = DebtorDeclension.GetNameDeclension(debtorRow);
            var debtorString = TextExtensions.FormatByCase(fioDeclensioned, Padezh.Винительный).Trim();

            string judgeDeclensioned = HRULE12;

            // line2 holds the court address with postal index. It stays the HRULE12 blank when the
            // contact lookup finds no row.
            var line2 = HRULE12;

            var contactRow = BO.ContactBO.GetById(manProcRow.contact_id);
            if (contactRow.Contact.Count > 0)
            {
                judgeDeclensioned = StringUtils.GetTextToPadezh(contactRow.Contact[0].lastname, Padezh.Родительный);
                line2 = StringUtils.Address(contactRow.Contact[0].post_index, contactRow.Contact[0].region1, contactRow.Contact[0].city, contactRow.Contact[0].a_address, StringUtils.AddressForm.Short);
            }

            t.AppendLine(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow));

            t.AppendLine();

            // Physical-person debtors take the declined form built above in the accusative, and
            // other debtors take the raw name column.
            t.AppendFormat("Настоящим сообщаю, что определением {0} от __.__.____ г. по делу № {1} удовлетворено заявление ___________ о намерении погасить в полном объеме требования кредиторов к {2}"
                           , judgeDeclensioned, manProcRow.verdict_id, (isPhysical ? debtorString : debtorRow.name));
            t.AppendLine();
            t.AppendLine(
                "Требования кредиторов подлежат погашению путем ____________ (перечисления денежных средств на реквизиты, указанные в судебном акте либо перечисления денежных средств в депозит нотариуса) в срок до __.__.____ г.");
            // The same genitive contact name fills both the issuing body and "в помещении" (the
            // premises), followed by the court address, while date and time are left as blanks.
            t.AppendFormat("Судебное заседание по итогам погашения требований кредиторов к {0} назначено на __.__.____ г. в __ час. __ мин. в помещении {1} по адресу: {2}."
                , (isPhysical ? debtorString : debtorRow.name), judgeDeclensioned, line2);

            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                t.AppendLine().AppendLine();
                t.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, contactRow.Contact.FirstOrDefault()));
            }

            return t.ToString();
        }

        /// <summary>
        /// Получить текст сообщения «Определение о завершении процедуры»; 
        /// тип макета сообщения - типовое
        /// </summary>
        private static string GetArbitralDecree21MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow)
        {
            // Template for completion of a procedure. The wording depends on the procedure type
            // read from DBCommon. Types without a case here, such as observation, produce only the
            // opening followed by two empty lines.
            var t = new StringBuilder();
            var procedureType = DBCommon.GetProcedureType(manProcRow.procedure_id, null);

            t.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow));

            t.AppendLine().AppendLine();

            // This nominative full name starts the realization paragraph on release from further
            // claims. The genitive declined name serves the completion sentence.
            var debtorFullName = StringUtils.FullName(debtorRow.Isfirst_nameNull() ? string.Empty : debtorRow.first_name,
                                                      debtorRow.Ismiddle_nameNull() ? string.Empty : debtorRow.middle_name,
                                                      debtorRow.Islast_nameNull() ? string.Empty : debtorRow.last_name);
            var fioDeclensioned = DebtorDeclension.GetNameDeclension(debtorRow);
            var debtorString = TextExtensions.FormatByCase(fioDeclensioned, Padezh.Родительный).Trim();

            string judgeDeclensioned = HRULE12;
            var contactRow = BO.ContactBO.GetById(manProcRow.contact_id);
            if (contactRow.Contact.Count > 0)
            {
                judgeDeclensioned = StringUtils.GetTextToPadezh(contactRow.Contact[0].lastname, Padezh.Родительный);
            }

            switch (procedureType)
            {
                case ManagerProcedureType.DebtRestructuring:
                    t.AppendFormat("Настоящим сообщаю, что определением {0} от __.__.____ г. по делу № {1} ", judgeDeclensioned, manProcRow.verdict_id);
                    t.AppendFormat("завершена процедура реструктуризации долгов {0}.", debtorString);
                    break;
                case ManagerProcedureType.PropertyRealization:
                case ManagerProcedureType.DeceasedDebtor:
                    t.AppendFormat("Настоящим сообщаю, что определением {0} от __.__.____ г. по делу № {1} ", judgeDeclensioned, manProcRow.verdict_id);
                    t.AppendFormat("завершена процедура реализации имущества {0}.", debtorString);
                    t.AppendLine().AppendLine();
                    t.AppendFormat("{0} освобождается от дальнейшего исполнения требований кредиторов, в том числе требований кредиторов, не заявленных при введении реализации имущества гражданина.", debtorFullName);
                    break;
                case ManagerProcedureType.CompetitiveProceedingsNew:
                case ManagerProcedureType.AbsentDebtorNew:
                case ManagerProcedureType.CompetitiveProceedings:
                case ManagerProcedureType.AbsentDebtor:
                    t.AppendFormat("Определением {0} от __.__.____ г. по делу № {1} ", judgeDeclensioned, manProcRow.verdict_id);
                    // Competitive and absent-debtor cases name the debtor by the raw name column
                    // and use a different word order: "процедура … в отношении <name> завершена."
                    t.AppendFormat("процедура конкурсного производства в отношении  {0} завершена.", debtorRow.name);
                    break;
            }

            return t.ToString();
        }




        /// <summary>
        /// Получить текст сообщения «Определение о завершении реализации имущества гражданина»; 
        /// тип макета сообщения - типовое
        /// </summary>
        private static string GetArbitralDecree24MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow)
        {
            // Notice that realization of a citizen's property was completed without release from
            // obligations. The format index {0} is used twice, so the same genitive name fills
            // both places.
            var t = new StringBuilder();

            t.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow));

            t.AppendLine().AppendLine();

            var fioDeclensioned = DebtorDeclension.GetNameDeclension(debtorRow);
            var debtorString = TextExtensions.FormatByCase(fioDeclensioned, Padezh.Родительный).Trim();

            string judgeDeclensioned = HRULE12;
            var contactRow = BO.ContactBO.GetById(manProcRow.contact_id);
            if (contactRow.Contact.Count > 0)
            {
                judgeDeclensioned = StringUtils.GetTextToPadezh(contactRow.Contact[0].lastname, Padezh.Родительный);
            }

            t.AppendFormat("Настоящим сообщаю, что определением {0} от __.__.____ г. по делу № {1} ", judgeDeclensioned, manProcRow.verdict_id);
            t.AppendFormat("завершена процедура реализации имущества {0}, в отношении {0} правила об освобождении от дальнейшего исполнения обязательств не применены.", debtorString);

            return t.ToString();
        }

        /// <summary>
        /// Получить текст сообщения «Определение об удовлетворении жалобы на действия (бездействие), решения арбитражного управляющего или собрания кредиторов»; 
        /// тип макета сообщения - типовое
        /// </summary>
        private static string GetArbitralDecree22MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow)
        {
            // Notice that a complaint against the manager's actions was upheld. The complainant
            // and the substance of the actions are blanks.
            var isPhysical = BO.DeptorBO.IsPhysical(debtorRow);

            var fio = DebtorDeclension.GetNameDeclension(debtorRow);
            var debtorString = TextExtensions.FormatByCase(fio, Padezh.Родительный).Trim();

            var managerFio = ManagerDeclension.GetNameDeclension(managerRow);
            var managerNameDeclensioned = TextExtensions.FormatByCase(managerFio, Padezh.Родительный);

            var procedureString = ManagerTitleController.GetTitle(manProcRow, Padezh.Родительный, false, true, true);
            var managerIOString = ManagerTitleController.GetIO(manProcRow, Padezh.Родительный, true, true);

            var judgeDeclensioned = HRULE12;

            var contactRow = BO.ContactBO.GetById(manProcRow.contact_id);
            if (contactRow.Contact.Count > 0)
            {
                judgeDeclensioned = StringUtils.GetTextToPadezh(contactRow.Contact[0].lastname, Padezh.Родительный);
            }

            var t = new StringBuilder();

            t.AppendLine(GetLongFoundation(efrsbMessageSettingsInfo,
                manProcRow, debtorRow, managerRow));

            t.AppendLine();

            // Format index mapping: {0} court, {1} case number, {2} manager's genitive name, {3}
            // debtor, {4} the GetIO text written directly before "арбитражного управляющего", {5}
            // manager title in the genitive.
            t.AppendFormat("Определением {0} от __.__.____ г. " +
                           " по делу № {1} " +
                           "удовлетворена жалоба " +
                           "___________ " +
                           "на действия {4}арбитражного управляющего " +
                           "{2}, " +
                           "признаны незаконными действия {5} " +
                           "{3}, выразившиеся в _____________.",
                judgeDeclensioned,
                manProcRow.verdict_id,
                managerNameDeclensioned,
                isPhysical ? debtorString : debtorRow.name,
                managerIOString,
                procedureString
                );

            //добавим текст о дате следующего заседания
            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                t.AppendLine().AppendLine();
                t.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, contactRow.Contact.FirstOrDefault()));
            }

            return t.ToString();
        }



        /// <summary>
        /// Получить текст сообщения «Определение о взыскании убытков с арбитражного управляющего»; 
        /// тип макета сообщения - типовое
        /// </summary>
        private static string GetArbitralDecree23MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow)
        {
            // Notice that damages were recovered from the manager. The creditor and the amount are
            // blanks, and {4} {2} (prefix plus manager name) appears twice in the format.
            var isPhysical = BO.DeptorBO.IsPhysical(debtorRow);
            var fio = DebtorDeclension.GetNameDeclension(debtorRow);
            var debtorString = TextExtensions.FormatByCase(fio, Padezh.Родительный).Trim();

            var managerFio = ManagerDeclension.GetNameDeclension(managerRow);
            var managerNameDeclensioned = TextExtensions.FormatByCase(managerFio, Padezh.Родительный);

            var judgeDeclensioned = HRULE12;

            var contactRow = BO.ContactBO.GetById(manProcRow.contact_id);
            if (contactRow.Contact.Count > 0) judgeDeclensioned = StringUtils.GetTextToPadezh(contactRow.Contact[0].lastname, Padezh.Родительный);

            // When GetIO returns an empty value, the prefix is just "арбитражного управляющего".
            // Otherwise the GetIO text is joined to it directly, with no separator added.
            var procedureString = ManagerTitleController.GetIO(manProcRow, Padezh.Родительный, true, true);
            if (string.IsNullOrEmpty(procedureString)) procedureString = "арбитражного управляющего";
            else procedureString = procedureString + "арбитражного управляющего";

            var t = new StringBuilder();

            t.AppendLine(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow));

            t.AppendLine();

            t.AppendFormat("Определением {0} от __.__.____ г.  по делу № {1} удовлетворено заявление ___________ о взыскании с {4} {2} убытков в связи с неисполнением или ненадлежащим исполнением обязанностей в деле о банкротстве {3}. С {4} {2} в конкурсную массу {3} взысканы убытки в размере ______ руб."
                , judgeDeclensioned, manProcRow.verdict_id, managerNameDeclensioned, (isPhysical ? debtorString : debtorRow.name), procedureString);

            //добавим текст о дате следующего заседания
            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                t.AppendLine().AppendLine();
                t.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, contactRow.Contact.FirstOrDefault()));
            }

            return t.ToString();
        }


        /// <summary>
        /// Получить текст сообщения «Определение о применении правил о банкротстве застройщиков»; 
        /// тип макета сообщения - типовое
        /// </summary>
        private static string GetArbitralDecree26MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, DeptorDS.DeptorRow debtorRow)
        {
            // Notice that the developer-bankruptcy rules were applied. A null manProcRow returns
            // an empty string before any lookup. The opening is rebuilt from the ids stored on the
            // row rather than from the caller's rows.
            if (manProcRow == null) return string.Empty;
            var t = new StringBuilder();

            t.AppendLine(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow.manproc_id, manProcRow.deptor_id, manProcRow.manager_id));

            t.AppendLine();

            var judgeDeclensioned = HRULE12;

            // A missing contact row or an empty last name leaves the court as a blank. The
            // possibly null contact row is also what reaches AppendNextCourtHearing at the end.
            var contactRow = BO.ContactBO.GetById(manProcRow.contact_id).Contact.FirstOrDefault();
            if (contactRow != null)
            {
                if (!contactRow.IslastnameNull() && !string.IsNullOrEmpty(contactRow.lastname))
                {
                    judgeDeclensioned = StringUtils.GetTextToPadezh(contactRow.lastname, Padezh.Родительный);
                }
            }

            t.AppendFormat("Определением {0} от __.__._____г.", judgeDeclensioned);

            // The case number here is verdict_id, or a blank when it is null.
            var verdict_id = manProcRow.Isverdict_idNull() ? HRULE12 : manProcRow.verdict_id;

            t.AppendFormat(" по делу № {0} при банкротстве {1}", verdict_id, debtorRow.name);

            t.Append(" применены правила параграфа 7 «Банкротство застройщиков» главы IX Федерального закона от 26.10.2002 г. № 127-ФЗ «О несостоятельности (банкротстве)».");


            //добавим текст о дате следующего заседания
            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing) TextExtensions.AppendNextCourtHearing(t, manProcRow, contactRow);

            return t.ToString();
        }


        /// <summary>
        /// Получить текст сообщения «Определение о продлении срока процедуры»; 
        /// тип макета сообщения - типовое
        /// </summary>
        private static string GetArbitralDecree29MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow)
        {
            // Notice that a procedure term was extended. If the extension history holds a dated
            // court document, the text cites that act, its date and the case number. Otherwise it
            // starts with "Настоящим <title> сообщает, что" and cites no act.
            var t = new StringBuilder();

            var longFoundation = GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow);
            t.AppendLine(longFoundation);

            var courtDocDate = string.Empty;
            if (!manProcRow.Isprocedure_continue_history_jsonNull())
                courtDocDate = GetActualCourtDocDateString(manProcRow.procedure_continue_history_json);

            var managerTitle = ManagerTitleController.GetTitle(manProcRow, Padezh.Именительный, true, true, true);
            var procedureType = DBCommon.GetProcedureType(manProcRow.procedure_id, null);

            string judgeDeclensioned = HRULE12;
            var courtAddress = HRULE12;

            // In the undated branch the contact is never looked up, so both the court name and the
            // court address in the closing hearing sentence stay HRULE12 blanks.
            if (string.IsNullOrWhiteSpace(courtDocDate))
            {
                t.Append("Настоящим ");
                t.Append(managerTitle.ToLower());
                t.Append(" сообщает, что ");
            }
            else
            {
                t.Append(managerTitle);
                t.Append(" сообщает, что ");
                t.Append("определением ");

                var contactRow = BO.ContactBO.GetById(manProcRow.contact_id);
                if (contactRow.Contact.Count > 0)
                {
                    courtAddress = StringUtils.Address(string.Empty, contactRow.Contact[0].region1, contactRow.Contact[0].city, contactRow.Contact[0].a_address, StringUtils.AddressForm.Short);
                    judgeDeclensioned = StringUtils.GetTextToPadezh(contactRow.Contact[0].lastname, Padezh.Родительный);
                }

                t.Append(judgeDeclensioned);
                t.Append(" от ");
                t.AppendFormat("{0} г. ", courtDocDate);
                t.Append("по делу ");
                // The "№ " prefix is written only when verdict_def_id contains no "№" sign. The
                // number written after it is verdict_id.
                if (manProcRow.verdict_def_id.IndexOf("№") == -1) t.Append("№ ");
                t.Append(manProcRow.verdict_id);
                t.Append(" ");
            }

            string procedureName;
            // External management and absent-debtor proceedings have their own wording.
            // Realization and deceased debtors change word order with the dated branch: "срок
            // процедуры … <name> продлен до" versus "продлен срок процедуры … <name> до". Every
            // other type falls to the competitive-proceedings wording.
            switch (procedureType)
            {
                case ManagerProcedureType.ExternalManagementNew:
                case ManagerProcedureType.ExternalManagement:
                    procedureName = "внешнего управления";
                    t.Append("процедура ").Append(procedureName).Append(", введенная в отношении ");
                    t.Append(debtorRow.name).Append(", продлена до ");
                    break;
                case ManagerProcedureType.PropertyRealization:
                case ManagerProcedureType.DeceasedDebtor:
                    procedureName = "процедуры реализации имущества ";
                    if (string.IsNullOrWhiteSpace(courtDocDate)) t.Append("срок ");
                    else t.Append("продлен срок ");
                    t.Append(procedureName);

                    var debtorFullName = StringUtils.FullName(
                        BO.ManagerProcedureBO.CheckDBNull(debtorRow, "first_name", string.Empty),
                        BO.ManagerProcedureBO.CheckDBNull(debtorRow, "middle_name", string.Empty),
                        BO.ManagerProcedureBO.CheckDBNull(debtorRow, "last_name", string.Empty));

                    // The genitive declined name is used only if at least one name part is stored.
                    // Otherwise the debtor is shown as a blank.
                    var debtorString = HRULE12;
                    if (!string.IsNullOrEmpty(debtorFullName))
                        debtorString = TextExtensions.FormatByCase(DebtorDeclension.GetNameDeclension(debtorRow), Padezh.Родительный);

                    t.Append(debtorString);
                    if (string.IsNullOrWhiteSpace(courtDocDate)) t.Append(" продлен до ");
                    else t.Append(" до ");
                    break;
                case ManagerProcedureType.AbsentDebtorNew:
                case ManagerProcedureType.AbsentDebtor:
                    procedureName = "конкурсного производства";
                    t.Append("процедура ").Append(procedureName);
                    t.Append(", открытая по упрощенной процедуре отсутствующего должника в отношении ");
                    t.Append(debtorRow.name).Append(", продлена до ");
                    break;
                default:
                    procedureName = "конкурсного производства";
                    t.Append("процедура ").Append(procedureName).Append(", открытая в отношении ");
                    t.Append(debtorRow.name).Append(", продлена до ");
                    break;
            }

            // The new end date of the term, or a blank date when procedure_continue is null.
            if (manProcRow.Isprocedure_continueNull()) t.Append("__.__.____");
            else t.Append(manProcRow.procedure_continue.ToShortDateString());

            t.Append(" г. Судебное заседание по рассмотрению отчета ");
            // The report belongs to the manager, so the title is in the genitive here.
            // procedureName, set in the switch, then names the procedure whose results are
            // reported.
            t.Append(ManagerTitleController.GetTitle(manProcRow, Padezh.Родительный, false, false, false));
            t.Append(" о результатах проведения ").Append(procedureName).Append(" назначено на ");

            // A stored session gives its date and the current culture's short time. Otherwise both
            // date and time are blanks.
            if (manProcRow.Isnext_session_dateNull())
                t.Append("__.__.____ г. в ").Append("__:__");
            else
                t.Append(manProcRow.next_session_date.Date.ToShortDateString()).Append(" г. в ").Append(manProcRow.next_session_date.ToShortTimeString());

            t.Append(" в помещении ").Append(judgeDeclensioned).Append(" по адресу: ");
            t.Append(courtAddress);

            return t.ToString();
        }

        /// <summary>
        /// Получить текст сообщения «Сообщение о привлечении арбитражного управляющего к административной ответственности 
        ///                          по ч.3.1 ст. 14.13 Кодекса Российской Федерации об административных правонарушениях»; 
        /// тип макета сообщения - типовое
        /// </summary>
        private static string GetDisqualificationArbitrationManager2MessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow)
        {
            // Notice that the manager was disqualified under the administrative code. Either row
            // being null yields an empty string. The court name, case number and term are blanks
            // except where the contact row supplies the court.
            if (manProcRow == null || managerRow == null) return string.Empty;

            var t = new StringBuilder();
            var line1 = string.Empty;
            var line2 = string.Empty;

            // The contact id is turned into a string only to test for null. The lookup itself
            // still uses the Guid.
            var contact_id = manProcRow.Iscontact_idNull() ? string.Empty : manProcRow.contact_id.ToString();
            if (!string.IsNullOrEmpty(contact_id))
            {
                var contactRows = BO.ContactBO.GetById(manProcRow.contact_id, null);
                if (contactRows.Contact.Any())
                {
                    var contactRow = contactRows.Contact.FirstOrDefault();
                    if (contactRow != null)
                    {
                        if (!contactRow.IslastnameNull() && !string.IsNullOrEmpty(contactRow.lastname))
                        {
                            line1 = StringUtils.GetTextToPadezh(contactRow.lastname, Padezh.Родительный);
                        }
                    }
                }
            }

            // If no contact was found or its last name is empty, the court becomes a blank.
            if (string.IsNullOrEmpty(line1)) line1 = HRULE12;

            t.AppendFormat("Решением {0} от __.__._____г. ", line1);

            var managerName = StringUtils.FullName(
                managerRow.IsfirstnameNull() ? string.Empty : managerRow.firstname,
                managerRow.IsmiddlenameNull() ? string.Empty : managerRow.middlename,
                managerRow.IslastnameNull() ? string.Empty : managerRow.lastname);

            if (string.IsNullOrEmpty(managerName)) managerName = HRULE12;

            t.AppendFormat("по делу № ______ арбитражный управляющий {0} ", managerName);

            // The parenthesised detail block is built separately so its opening parenthesis can
            // belong to whichever item comes first. Example: with no INN but a SNILS and an
            // address, the block is "(СНИЛС …, адрес для корреспонденции …)".
            var sb = new StringBuilder();

            if (!managerRow.IsinnNull() && !string.IsNullOrEmpty(managerRow.inn))
            {
                sb.AppendFormat("(ИНН {0}", managerRow.inn);
            }
            if (!managerRow.IssnilsNull() && !string.IsNullOrEmpty(managerRow.snils))
            {
                sb.Append(sb.Length == 0 ? "(" : ", ");
                sb.AppendFormat("СНИЛС {0}", managerRow.snils);
            }

            if (efrsbMessageSettingsInfo?.ShowTelephoneAU ?? false) TextExtensions.AppendCommaSeparated(sb, EfrsbMessageTextHelper.GetTelephoneOrEmptyText(managerRow));
            if (efrsbMessageSettingsInfo?.ShowFaxAU ?? false) TextExtensions.AppendCommaSeparated(sb, EfrsbMessageTextHelper.GetFaxOrEmptyText(managerRow));
            if (efrsbMessageSettingsInfo?.ShowMobilePhoneAU ?? false) TextExtensions.AppendCommaSeparated(sb, EfrsbMessageTextHelper.GetMobilePhoneOrEmptyText(managerRow));
            if (efrsbMessageSettingsInfo?.ShowEMailAU ?? false) TextExtensions.AppendCommaSeparated(sb, EfrsbMessageTextHelper.GetEMailOrEmptyText(managerRow, manProcRow));

            // The address follows GetExtendedAddressOfManager's priority. An empty result leaves
            // the address out of the block entirely.
            line2 = GetExtendedAddressOfManager(managerRow);
            if (!string.IsNullOrEmpty(line2))
            {
                sb.Append(sb.Length == 0 ? "(" : ", ");
                sb.AppendFormat("адрес для корреспонденции {0}", line2);
            }
            // The closing parenthesis and the block are written only when something was added.
            // With no details at all, the manager's name is followed directly by the sentence
            // about liability.
            if (sb.Length > 0)
            {
                sb.Append(")");
                t.Append(sb);
            }
            t.Append(" привлечен к административной ответственности, предусмотренной частью 3.1 статьи 14.13 Кодекса Российской Федерации об административных правонарушениях, ");
            t.Append("арбитражному управляющему назначено наказание в виде дисквалификации сроком на ______.");

            return t.ToString();
        }

        /// <summary>
        /// Получить текст сообщения «Сообщение о заключении по результатам проверки наличия признаков фиктивного и преднамеренного банкротства»; 
        /// тип макета сообщения - типовое
        /// </summary>
        private static string GetDeliberateBankruptcyMessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow)
        {
            // Notice of the conclusion on signs of fictitious and deliberate bankruptcy. Only
            // procedures that DBCommon.ProcedureForPhysical reports as physical get the
            // conclusions paragraph. Other debtors get only the opening and the optional hearing
            // text.
            var t = new StringBuilder();

            t.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow));

            if (DBCommon.ProcedureForPhysical(manProcRow.procedure_id))
            {
                t.AppendLine().AppendLine();

                var debtorFio = DebtorDeclension.GetNameDeclension(debtorRow);
                var debtorString = TextExtensions.FormatByCase(debtorFio, Padezh.Родительный).Trim();

                t.AppendFormat("Настоящим сообщаю, что на основании проведенной проверки наличия признаков фиктивного и преднамеренного банкротства должника – {0} были сделаны следующие выводы:", debtorString);

                t.AppendLine().AppendFormat("- об отсутствии признаков преднамеренного банкротства {0};", debtorString);

                // When both declarant_id and declarant_name are null, the text states that there
                // are no signs of fictitious bankruptcy. If either is set, it states instead that
                // there are no grounds to check for those signs.
                if (manProcRow.Isdeclarant_idNull() && manProcRow.Isdeclarant_nameNull())
                    t.AppendLine().AppendFormat("- об отсутствии признаков фиктивного банкротства {0}.", debtorString);
                else
                    t.AppendLine().AppendFormat("- основания для проведения проверки признаков фиктивного банкротства {0} отсутствуют.", debtorString);
            }

            //добавим текст о дате следующего заседания
            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                t.AppendLine().AppendLine();
                t.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, null));
            }

            return t.ToString();
        }

        /// <summary>
        /// Извещение о предстоящих торгах.
        /// тип макета сообщения - типовое
        /// </summary>
        public static string GetTradeMessageForElrolor(ManagerProcedureDS.ManagerProcedureRow manProcRow, string lotInfo,
            bool isKommersant = false, EfrsbMessageSettingsInfo efrsbMessageSettingsInfo = null)
        {
            // Builds the auction notice: organiser and debtor details, the court act that opened
            // the procedure, the manager's details and SRO membership, a fixed auction sentence,
            // lotInfo verbatim, and the optional hearing. isKommersant selects short instead of
            // long start-date format. A null settings object skips fax, mobile and hearing text.
            var sb = new StringBuilder();
            var procedureType = ManagerTitleController.GetProcedureType(manProcRow);
            ContactDS.ContactRow contactRow = null;
            // An empty contact or debtor id leaves the row null, and the message is left empty.
            if (manProcRow.contact_id != Guid.Empty)
                contactRow = BO.ContactBO.GetById(manProcRow.contact_id).Contact[0];

            DeptorDS.DeptorRow debtorRow = null;
            if (manProcRow.deptor_id != Guid.Empty)
                debtorRow = BO.DeptorBO.GetById(manProcRow.deptor_id).Deptor[0];
            if (debtorRow == null || contactRow == null)
                return sb.ToString();

            // Citizen procedures name the debtor with the genitive declined full name, but only
            // when the name column is not null. Other procedures use the raw name column. Either
            // way a null name keeps the HRULE16 blank.
            var debtorString = HRULE16;
            if (procedureType == ManagerProcedureType.PropertyRealization ||
                procedureType == ManagerProcedureType.DeceasedDebtor ||
                procedureType == ManagerProcedureType.DebtRestructuring)
            {
                if (!debtorRow.IsnameNull())
                {
                    var debtorFio = DebtorDeclension.GetNameDeclension(debtorRow);
                    debtorString = TextExtensions.FormatByCase(debtorFio, Padezh.Родительный);
                }
            }
            else
            {
                if (!debtorRow.IsnameNull()) debtorString = debtorRow.name;
            }


            #region Заполняем реквизиты

            // Each debtor detail falls back to its own blank when its column is null. The debtor's
            // SNILS is copied as stored, with no mask.
            var ogrn = HRULE12;
            if (!debtorRow.IsogrnNull()) ogrn = debtorRow.ogrn;

            var inn = HRULE12;
            if (!debtorRow.IsinnNull()) inn = debtorRow.inn;

            var placeBirth = HRULE16;
            if (!debtorRow.Isplace_birthNull()) placeBirth = debtorRow.place_birth;

            var dateBirth = HRULE16;
            if (!debtorRow.Isdate_birthNull()) dateBirth = debtorRow.date_birth.ToShortDateString();

            var dateDeath = HRULE16;
            if (!debtorRow.Isdate_deathNull()) dateDeath = debtorRow.date_death.ToShortDateString();

            var snils = HRULE16;
            if (!debtorRow.IssnilsNull()) snils = debtorRow.snils;

            var address = HRULE12;
            // A real address is built only when all four parts are non-null. One null part turns
            // the whole address into HRULE12.
            if (!debtorRow.Ispost_indexNull()
                && !debtorRow.Isregion1Null()
                && !debtorRow.IscityNull()
                && !debtorRow.Isa_addressNull())
                address = StringUtils.Address(debtorRow.post_index, debtorRow.region1, debtorRow.city, debtorRow.a_address, StringUtils.AddressForm.Short);

            if (procedureType == ManagerProcedureType.DeceasedDebtor && debtorRow.deregistred)
                address = "снят с регистрации в связи со смертью";

            var managerRegardingString = HRULE12;
            // The contact's last name goes through GetCorrectPadezh, so whether it is declined
            // depends on the AUseMorpher setting.
            if (!contactRow.IslastnameNull()) managerRegardingString = GetCorrectPadezh(contactRow.lastname);


            var verdictId = HRULE16;
            if (!manProcRow.Isverdict_idNull()) verdictId = manProcRow.verdict_id;

            // A null start date gives the bracketed blank date. Otherwise the date is written in
            // the culture's short format for the isKommersant variant and in the long format for
            // the default variant.
            var procedureStartDate = EMPTY_DATE_TEXT;
            if (!manProcRow.Isprocedure_startNull())
            {
                if (isKommersant)
                    procedureStartDate = manProcRow.procedure_start.ToShortDateString();
                else
                    procedureStartDate = manProcRow.procedure_start.ToLongDateString();
            }

            var managerProcedure = string.Empty;
            var procedureNamePadezh = string.Empty;
            // If the procedure lookup finds no row, the manager's title and the procedure name
            // both stay empty instead of blank. Deceased debtors always get the fixed "реализации
            // имущества" text.
            var proceduresRow = BO.ProcedureBO.GetById(manProcRow.procedure_id);
            if (proceduresRow.Procedure.Count > 0)
            {
                managerProcedure = ManagerTitleController.GetTitle(manProcRow, Padezh.Именительный, false, false, true);

                if (procedureType == ManagerProcedureType.DeceasedDebtor)
                    procedureNamePadezh = "реализации имущества";
                else
                    procedureNamePadezh = proceduresRow.Procedure[0].padezh_name;
            }

            #endregion
            if (debtorRow != null && contactRow != null && manProcRow != null)
            {
                // Citizen realization and deceased debtors get birth data, an optional death date,
                // SNILS, INN, an optional OGRNIP, the registration address and previous names. The
                // organiser is named as "<title> <debtor>".
                if(procedureType == ManagerProcedureType.PropertyRealization || procedureType == ManagerProcedureType.DeceasedDebtor)
                {
                    string additional_information = string.Empty;
                    if (!debtorRow.Isprevious_fio_listNull() && !string.IsNullOrEmpty(debtorRow.previous_fio_list))
                    {
                        additional_information = PreviousFIOFormulation.GetFullFormulation(debtorRow, true);
                        // Previous names are prefixed with ", " only when the formulation is
                        // non-empty, so they attach cleanly after the address.
                        if (!string.IsNullOrEmpty(additional_information)) additional_information = ", " + additional_information;
                    }

                    var extra_detail_about_debtor = new StringBuilder();
                    if (procedureType == ManagerProcedureType.DeceasedDebtor)
                        extra_detail_about_debtor.AppendFormat("дата рождения: {0}, место рождения: {1}, дата смерти: {2}, СНИЛС: {3}, ИНН {4}",
                        dateBirth, placeBirth, dateDeath, snils, inn);
                    else
                        extra_detail_about_debtor.AppendFormat("дата рождения: {0}, место рождения: {1}, СНИЛС: {2}, ИНН {3}",
                        dateBirth, placeBirth, snils, inn);

                    if (!debtorRow.IsogrnNull() && !string.IsNullOrEmpty(debtorRow.ogrn))
                        extra_detail_about_debtor.AppendFormat(", ОГРНИП {0}", debtorRow.ogrn);

                    extra_detail_about_debtor.AppendFormat(", регистрация по месту жительства: {0}{1}", address, additional_information);

                    sb.AppendFormat("Организатор торгов - {0} {1} ", managerProcedure, debtorString);
                    // This opens the parenthesis that the sentence on the court act, built after
                    // this branch, closes.
                    sb.AppendFormat("({0}, ", extra_detail_about_debtor);
                }
                else
                {
                    var extra_detail_about_debtor = new StringBuilder();
                    if (procedureType == ManagerProcedureType.DebtRestructuring)
                    {
                        // ogrn equals HRULE12 exactly when the OGRN column was null, because the
                        // blank was assigned above. In that case a restructuring debtor shows only
                        // INN and address, and otherwise OGRNIP comes first.
                        if (ogrn == HRULE12)
                            extra_detail_about_debtor.AppendFormat("ИНН {0}, адрес {1}",
                            inn, address);
                        else
                            extra_detail_about_debtor.AppendFormat("ОГРНИП {0}, ИНН {1}, адрес {2}",
                           ogrn, inn, address);
                    }  
                    else
                        extra_detail_about_debtor.AppendFormat("ОГРН {0}, ИНН {1}, адрес {2}",
                    ogrn, inn, address);
                    sb.AppendFormat("Организатор торгов - {0} {1} ", managerProcedure, debtorString);
                    sb.AppendFormat("({0}, ", extra_detail_about_debtor);
                }

                // Solution produces "определением <contact>" and Resolution produces
                // "постановлением <court in genitive>". Any other kind of act falls to "решением
                // <contact>".
                switch ((DocumentOnInproductionProcedure)manProcRow.beginFoundation)
                {
                    case OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Solution:
                        sb.AppendFormat("определением {0}", managerRegardingString);
                        break;
                    case OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Resolution:
                        sb.AppendFormat("постановлением {0}", StringUtils.GetTextToPadezh(manProcRow.begin_foundation_court, Padezh.Родительный));
                        break;
                    default:
                        sb.AppendFormat("решением {0}", managerRegardingString);
                        break;
                }

                // Ends the debtor block with the start date, case number and procedure name in the
                // genitive, then a dash before the manager's details.
                sb.AppendFormat(" от {0} по делу № {1} введена процедура {2}) – ", procedureStartDate, verdictId, procedureNamePadezh);

                #region Управляющий

                // The manager is reloaded by manager_id and indexed at [0], so the row must exist.
                var man = BO.ManagerBO.GetById(manProcRow.manager_id).Manager[0];
                var fullName = String.Empty;
                // The full name is built only when all three parts are non-null. Otherwise it is
                // an empty string, not a blank.
                if (!man.IsfirstnameNull() && !man.IsmiddlenameNull() && !man.IslastnameNull())
                    fullName = StringUtils.FullName(man.firstname, man.middlename, man.lastname);

                var manAddress = HRULE8;
                if (!man.Isc_addressNull() && !string.IsNullOrEmpty(man.c_address)) manAddress = man.c_address;

                var line10 = HRULE12;
                if (!man.IsinnNull()) line10 = man.inn;

                var line9 = HRULE8;
                if (!man.IssnilsNull()) line9 = BO.ManagerProcedureBO.GetSnilsWithMask(man.snils);

                var phone = HRULE12;
                if (!man.IsphoneNull()) phone = man.phone;

                var line13 = HRULE12;
                if (!man.IsmemberofNull() && !string.IsNullOrEmpty(man.memberof))
                    line13 = BO.ManagerBO.GetSroNameToPadezh(man.memberof, Padezh.Родительный);

                var pop_ogrn = HRULE12;
                if (!man.Issro_ogrnNull()) pop_ogrn = man.sro_ogrn;

                var line15 = HRULE12;
                if (!man.Issro_innNull()) line15 = man.sro_inn;

                var line15_1 = HRULE8;
                if (!man.Issro_addressNull()) line15_1 = man.sro_address;

                // Email priority: the address stored on the procedure, then the manager's own
                // email, and last a blank.
                var email = HRULE12;
                if (!string.IsNullOrEmpty(manProcRow.manager_email))
                {
                    email = manProcRow.manager_email;
                }
                else if (!man.IsemailNull())
                {
                    email = man.email;
                }

                // The telephone is always written as "контактный номер". Only fax and mobile
                // depend on the settings flags, and they go inside the same parenthesis before it
                // is closed.
                sb.AppendFormat("{0} (ИНН {1}, СНИЛС {2}, почтовый адрес: {3}, адрес электронной почты: {4}, контактный номер {5}",
                    fullName, line10, line9, manAddress, email, phone);

                if (efrsbMessageSettingsInfo != null)
                {
                    if (efrsbMessageSettingsInfo.ShowFaxAU) TextExtensions.AppendCommaSeparated(sb, EfrsbMessageTextHelper.GetFaxOrEmptyText(man));
                    if (efrsbMessageSettingsInfo.ShowMobilePhoneAU) TextExtensions.AppendCommaSeparated(sb, EfrsbMessageTextHelper.GetMobilePhoneOrEmptyText(man));
                }

                // Closes the manager block and adds SRO membership in the genitive, with its OGRN,
                // INN and address, followed by the sale announcement naming the debtor.
                sb.AppendFormat(") - член {0} (ОГРН {1}, ИНН {2}, адрес: {3}), сообщает о продаже имущества {4} ",
                    line13, pop_ogrn, line15, line15_1, debtorString);

                sb.Append("на электронных торгах в форме открытого аукциона с открытой формой представления предложений о цене. ");

                #endregion

                // lotInfo is appended exactly as the caller supplies it, after the fixed auction
                // sentence.
                sb.Append(lotInfo);

                //добавим текст о дате следующего заседания
                if (efrsbMessageSettingsInfo != null && efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
                {
                    sb.AppendLine().AppendLine();
                    sb.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, null));
                }
            }

            return sb.ToString();
        }

        /// <summary>
        /// Получить текст сообщения «Результаты инвентаризации.»; 
        /// тип макета сообщения - типовое
        /// </summary>
        private static string GetPropertyInventoryResultMessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow)
        {
            // Notice of an inventory of the debtor's property. The details are left to attached
            // files, and the debtor is named by the raw name column whatever its type.
            var t = new StringBuilder();

            t.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow));

            t.AppendLine().AppendLine();

            t.AppendFormat("Настоящим сообщаю о проведении инвентаризации имущества {0}. ", debtorRow.name);
            t.Append("Сведения о результатах проведенной инвентаризации содержатся в прикрепленных файлах.");

            //добавим текст о дате следующего заседания
            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                t.AppendLine().AppendLine();
                t.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, null));
            }

            return t.ToString();
        }

        /// <summary>
        /// Получить текст сообщения «Отчет об оценке.»; 
        /// тип макета сообщения - типовое
        /// </summary>
        private static string GetAssessmentReportMessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow)
        {
            // Notice of a property valuation, built like the inventory notice. The text points to
            // the attached report file.
            var t = new StringBuilder();

            t.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow));

            t.AppendLine().AppendLine();

            t.AppendFormat("Настоящим сообщаю о проведении оценки имущества {0}. ", debtorRow.name);
            t.Append("Отчет об оценке имущества должника содержится в прикрепленном файле.");

            //добавим текст о дате следующего заседания
            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                t.AppendLine().AppendLine();
                t.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, null));
            }

            return t.ToString();
        }

        // сообщение о ПСО одного обращения
        private static string GetPersonSubsidiaryMessage(SubsidiaryInfo subsidiary, ManagerProcedureDS.ManagerProcedureRow manProcRow,
            string declensionManagerContactName, string debtorName)
        {
            // One paragraph for one claim of subsidiary liability filed by the manager. The date
            // falls back to a blank. The amount uses "#,0.00" with the current culture's
            // separators, so 1234567.5 becomes "1,234,567.50" in the invariant culture. A missing
            // amount is replaced by a sentence saying it cannot be determined.
            StringBuilder t = new StringBuilder();

            t.AppendFormat("Настоящим сообщаю, что {0} г. ",
                subsidiary.ДатаТребований.HasValue ? subsidiary.ДатаТребований.Value.ToShortDateString() : "__.__.____");

            var title = ManagerTitleController.GetTitle(manProcRow, Padezh.Именительный, false, false, true);

            t.AppendFormat("{0} обратился в {1} ", title, declensionManagerContactName);
            t.AppendFormat("с заявлением о привлечении {0} ", subsidiary.ПривлечённыеЛица);
            // " солидарно" (jointly) is added when several persons are held liable.
            var text_солидарно = subsidiary.НесколькоПривлекаемыхЛиц ? " солидарно" : string.Empty;
            t.AppendFormat("к субсидиарной ответственности{0} по обязательствам {1}. ", text_солидарно, debtorName);
            if (!subsidiary.СуммаТребований.HasValue)
                t.Append("Определить размер ответственности на дату подачи заявления невозможно.");
            else
                t.AppendFormat("Размер ответственности: {0:#,0.00} руб.", subsidiary.СуммаТребований.Value);

            return t.ToString();
        }


        /// <summary>
        /// Текст сообщения о судебном акте по одному заявлению о привлечении к субсидиарной ответственности
        /// </summary>
        private static string GetActSubsidiarySentence(SubsidiaryInfo subsidiary, ManagerProcedureDS.ManagerProcedureRow manProcRow,
            string declensionManagerContactName)
        {
            // One paragraph for a court act on one claim. The three known outcomes get "Настоящим
            // сообщаю" wording with a fixed outcome phrase. Any other value, handled by the
            // default branch, writes the stored result text itself after "к субсидиарной
            // ответственности". The claim date stands in as the act date.
            StringBuilder text = new StringBuilder();

            var title = ManagerTitleController.GetTitle(manProcRow, Padezh.Предложный, false, false, true);
            var requirementDate = subsidiary.ДатаТребований.HasValue ? subsidiary.ДатаТребований.Value.ToShortDateString() : "__.__.____";

            switch (subsidiary.Результат)
            {
                case SubsidiaryResultHoldLiable:
                    text.AppendFormat("Настоящим сообщаю, что определением {0} ", declensionManagerContactName);
                    text.AppendFormat("от {0} г. ", requirementDate);
                    text.AppendFormat("по делу №{0} ", manProcRow.verdict_def_id);
                    text.AppendFormat("заявление {0} о привлечении {1} ", title, subsidiary.ПривлечённыеЛица);
                    text.Append("к субсидиарной ответственности удовлетворено. ");
                    // The amount sentence appears only when an amount is stored. " солидарно."
                    // follows only when several persons are liable.
                    if (subsidiary.СуммаТребований.HasValue)
                        text.AppendFormat("Размер ответственности составил {0} руб.{1}",
                            string.Format("{0:#,0.00}", subsidiary.СуммаТребований),
                            subsidiary.НесколькоПривлекаемыхЛиц ? " солидарно." : string.Empty);
                    break;
                case SubsidiaryResultRefuse:
                    text.AppendFormat("Настоящим сообщаю, что определением {0} ", declensionManagerContactName);
                    text.AppendFormat("от {0} г. ", requirementDate);
                    text.AppendFormat("по делу №{0} ", manProcRow.verdict_def_id);
                    text.AppendFormat("в удовлетворении заявления {0} о привлечении  {1} ", title, subsidiary.ПривлечённыеЛица);
                    text.Append("к субсидиарной ответственности отказано.");
                    break;
                case SubsidiaryResultPartial:
                    text.AppendFormat("Настоящим сообщаю, что определением {0} ", declensionManagerContactName);
                    text.AppendFormat("от {0} г. ", requirementDate);
                    text.AppendFormat("по делу №{0} ", manProcRow.verdict_def_id);
                    text.AppendFormat("заявление {0} о привлечении {1} ", title, subsidiary.ПривлечённыеЛица);
                    text.Append("к субсидиарной ответственности удовлетворено частично. ");
                    if (subsidiary.СуммаТребований.HasValue)
                        text.AppendFormat("Размер ответственности составил {0} руб.{1}",
                            string.Format("{0:#,0.00}", subsidiary.СуммаТребований),
                            subsidiary.НесколькоПривлекаемыхЛиц ? " солидарно." : string.Empty);
                    break;
                default:
                    text.AppendFormat("Определением {0} ", declensionManagerContactName);
                    text.AppendFormat("от {0} г. ", requirementDate);
                    text.AppendFormat("по делу №{0} ", manProcRow.verdict_def_id);
                    text.AppendFormat("заявление {0} о привлечении {1} ", title, subsidiary.ПривлечённыеЛица);
                    // A null or empty result adds nothing between "ответственности" and the
                    // period.
                    text.AppendFormat("к субсидиарной ответственности{0}. ", string.IsNullOrEmpty(subsidiary.Результат) ? string.Empty : string.Format(" {0}", subsidiary.Результат));
                    if (subsidiary.СуммаТребований.HasValue)
                        text.AppendFormat("Размер ответственности составил {0} руб.{1}",
                            string.Format("{0:#,0.00}", subsidiary.СуммаТребований),
                            subsidiary.НесколькоПривлекаемыхЛиц ? " солидарно." : string.Empty);
                    break;
            }

            return text.ToString();
        }


        /// <summary>
        /// Текст сообщения о доказанности оснований для привлечения к субсидиарной ответственности по одному обращению
        /// </summary>
        private static string GetCreditorChoiceSubsidiarySentence(SubsidiaryInfo subsidiary, ManagerProcedureDS.ManagerProcedureRow manProcRow,
            string declensionManagerContactName, string debtorName)
        {
            // One paragraph stating that grounds for liability were proven for one claim. It
            // follows the same date, amount and "солидарно" rules as the other subsidiary
            // sentences.
            StringBuilder text = new StringBuilder();

            text.AppendFormat("Определением {0} ", declensionManagerContactName);
            text.AppendFormat("от {0} г. ", subsidiary.ДатаТребований.HasValue ? subsidiary.ДатаТребований.Value.ToShortDateString() : "__.__.____");
            text.AppendFormat("по делу №{0} ", manProcRow.verdict_def_id);
            text.AppendFormat("доказано наличие оснований для привлечения  {0} ", subsidiary.ПривлечённыеЛица);
            text.AppendFormat("к субсидиарной ответственности по обязательствам {0}. ", debtorName);
            if (subsidiary.СуммаТребований.HasValue)
                text.AppendFormat("Размер ответственности составил {0} руб.{1}",
                    string.Format("{0:#,0.00}", subsidiary.СуммаТребований),
                    subsidiary.НесколькоПривлекаемыхЛиц ? " солидарно." : string.Empty);

            return text.ToString();
        }

        /// <summary>
        /// Получить текст сообщения «Сообщение о подаче в суд ... заявления о привлечении контролирующих должника лиц к субсидиарной ответственности»; 
        /// тип макета сообщения - типовое
        /// </summary>
        public static string GetDeclarationPersonSusidiaryMessage(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, 
            ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow,
            List<SubsidiaryInfo> subsidiaryList)
            {
                // Notice that subsidiary liability claims were filed in court. There is one
                // paragraph per SubsidiaryInfo, or one blank template when the list is empty. The
                // contact's last name is passed on as stored, with no declension.
                var isPhysical = BO.DeptorBO.IsPhysical(debtorRow);
              
                var managerTitle = ManagerTitleController.GetTitle(manProcRow, Padezh.Дательный, false, false, true);
                var contactRow = ContactBO.GetById(manProcRow.contact_id).Contact[0];
                var declensionManagerContactName = contactRow.lastname;
            
                var t = new StringBuilder();

                t.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow));

            if (subsidiaryList.Any())
            {
                // A physical debtor is named by the nominative full name and any other debtor by
                // the name column. This is the debtor "по обязательствам" which the persons are
                // liable for.
                var fullDebtorName = isPhysical ?
                         StringUtils.FullName(
                         debtorRow.Isfirst_nameNull() ? string.Empty : debtorRow.first_name,
                         debtorRow.Ismiddle_nameNull() ? string.Empty : debtorRow.middle_name,
                         debtorRow.Islast_nameNull() ? string.Empty : debtorRow.last_name)
                        : debtorRow.name;

                foreach (var subsidiary in subsidiaryList)
                {
                    t.AppendLine().AppendLine();

                    t.Append(GetPersonSubsidiaryMessage(subsidiary, manProcRow, declensionManagerContactName, fullDebtorName));
                }
            }
            else
            {
                t.AppendLine();
                // The empty-list template fills only the manager's title (dative) and the contact
                // name. The date, persons and amount are blanks.
                t.AppendFormat("__.__.____ г. {0} подано в {1} заявление о привлечении контролирующих должника лиц к субсидиарной ответственности. Привлекаемые к ответственности лица: _______. Размер ответственности: _____ руб.",
                    managerTitle, contactRow.lastname);
            }

            //добавим текст о дате следующего заседания
            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                t.AppendLine().AppendLine();
                t.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, null));
            }

            return t.ToString();
            }


        /// <summary>
        /// Получить текст сообщения о судебных актах по заявлениям о привлечении контролирующих должника лиц к субсидиарной ответственности; 
        /// тип макета сообщения - типовое
        /// </summary>
        public static string GetActPersonSubsidiaryMessage(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow,
            List<SubsidiaryInfo> subsidiaryList)
        {
            // Notice of court acts on subsidiary liability claims, one paragraph per claim.
            // Paragraphs are grouped by outcome: held liable, refused, partial, then every other
            // result. Within each group the list order is kept.
            var t = new StringBuilder();

            t.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow));

            var contactLastName = ContactBO.GetById(manProcRow.contact_id).Contact[0].lastname;

            // The contact's last name is declined to the genitive once and reused for every
            // paragraph.
            var managerNameDeclToRoditPadezh = StringUtils.GetTextToPadezh(contactLastName, Padezh.Родительный);


            foreach(SubsidiaryInfo subsidiary in subsidiaryList.Where( x => x.Результат == SubsidiaryResultHoldLiable))
            {
                t.AppendLine().AppendLine();
                t.AppendFormat(GetActSubsidiarySentence(subsidiary, manProcRow, managerNameDeclToRoditPadezh));
            }

            foreach (SubsidiaryInfo subsidiary in subsidiaryList.Where(x => x.Результат == SubsidiaryResultRefuse))
            {
                t.AppendLine().AppendLine();
                t.AppendFormat(GetActSubsidiarySentence(subsidiary, manProcRow, managerNameDeclToRoditPadezh));
            }

            foreach (SubsidiaryInfo subsidiary in subsidiaryList.Where(x => x.Результат == SubsidiaryResultPartial))
            {
                t.AppendLine().AppendLine();
                t.AppendFormat(GetActSubsidiarySentence(subsidiary, manProcRow, managerNameDeclToRoditPadezh));
            }

            // This catch-all matches every result outside the three constants, including null.
            // Together the four filters cover each list entry exactly once.
            foreach (SubsidiaryInfo subsidiary in subsidiaryList.Where(x => x.Результат != SubsidiaryResultHoldLiable && 
                                                                            x.Результат != SubsidiaryResultRefuse && 
                                                                            x.Результат != SubsidiaryResultPartial))
            {
                t.AppendLine().AppendLine();
                t.AppendFormat(GetActSubsidiarySentence(subsidiary, manProcRow, managerNameDeclToRoditPadezh));
            }

            //добавим текст о дате следующего заседания
            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                t.AppendLine().AppendLine();
                t.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, null));
            }

            return t.ToString();
        }

        /// <summary>
        /// Получить текст сообщения «Сообщение кредиторам о праве выбора способа распоряжения правом требования о привлечении контролирующих должника лиц к субсидиарной ответственности»;
        /// тип макета сообщения - типовое
        /// </summary>
        public static string GetCreditorChoiceRightSubsidiaryMessage(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow,
            List<SubsidiaryInfo> subsidiaryList)
        {
            // Creditors' notice of their right to choose how the subsidiary liability claim is
            // disposed of. After the opening come the proof-of-grounds paragraphs (or a blank
            // template), then fixed paragraphs on the choice procedure, and finally the manager's
            // address for replies.
            var t = new StringBuilder();
            var isPhysical = BO.DeptorBO.IsPhysical(debtorRow);
            var managerTitle = ManagerTitleController.GetTitle(manProcRow, Padezh.Именительный, false, false, true);
            t.Append(GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow));

            var contactLastName = StringUtils.GetTextToPadezh(ContactBO.GetById(manProcRow.contact_id).Contact[0].lastname, Padezh.Родительный);

            if (subsidiaryList.Any())
            {
                var fullDebtorName = String.Empty;

                if (isPhysical) 
                    fullDebtorName = StringUtils.FullName(
                          debtorRow.Isfirst_nameNull() ? string.Empty : debtorRow.first_name,
                          debtorRow.Ismiddle_nameNull() ? string.Empty : debtorRow.middle_name,
                          debtorRow.Islast_nameNull() ? string.Empty : debtorRow.last_name);
                else fullDebtorName = debtorRow.name;

                foreach (SubsidiaryInfo subsidiary in subsidiaryList)
                {
                    t.AppendLine().AppendLine();

                    t.Append(GetCreditorChoiceSubsidiarySentence(subsidiary, manProcRow, contactLastName, fullDebtorName));
                }
            }
            else
            {
                // The template used for an empty list fills only the court, verdict_def_id and the
                // debtor name. The liable persons and amount are blanks.
                t.AppendFormat("Определением {0}  от __.__.____ г.  по делу {1}  доказано наличие оснований для привлечения __________  к субсидиарной ответственности по обязательствам {2}. Размер ответственности составил ____  руб.",
                    contactLastName, manProcRow.verdict_def_id, debtorRow.name);
            }


            t.AppendLine().AppendLine();
            // Fixed paragraphs follow, naming the debtor, describing the ten-working-day window
            // and the three ways to dispose of the claim, the report due after twenty working
            // days, and the default choice for creditors who do not reply.
            t.AppendFormat("В соответствии со статьей 61.17 Федерального закона от 26.10.2002 № 127-ФЗ «О несостоятельности (банкротстве)» сообщаю кредиторам {0} о праве выбрать способ распоряжения правом требования о привлечении к субсидиарной ответственности.",
                debtorRow.name);

            t.AppendLine().AppendLine();            
            t.Append(
                "В течение десяти рабочих дней со дня направления настоящего сообщения, каждый кредитор, в интересах которого лицо привлекается к субсидиарной ответственности, вправе направить арбитражному управляющему заявление о выборе одного из следующих способов распоряжения правом требования о привлечении к субсидиарной ответственности:"
              );

            t.AppendLine().AppendLine();
            t.Append(
                "1) взыскание задолженности по этому требованию в рамках процедуры, применяемой в деле о банкротстве;"
              );

            t.AppendLine().AppendLine();
            t.Append(
                "2) продажа этого требования по правилам пункта 2 статьи 140 Федерального закона от 26.10.2002 N 127-ФЗ «О несостоятельности (банкротстве)»;"
              );

            t.AppendLine().AppendLine();
            t.Append(
                "3) уступка кредитору части этого требования в размере требования кредитора."
              );

            t.AppendLine().AppendLine();
            // The manager's title in the nominative is the subject of the report sentence.
            t.AppendFormat(
                "По истечении двадцати рабочих дней со дня направления настоящего сообщения {0} составит и направит в арбитражный суд отчет о результатах выбора кредиторами способа распоряжения правом требования о привлечении к ответственности, в котором будут указаны сведения о выборе, сделанном каждым кредитором, размере и об очередности погашения его требования.",
                managerTitle
              );

            t.AppendLine().AppendLine();
            t.Append(
                "Кредитор, от которого к указанному сроку не будет получено заявление, считается выбравшим способ, предусматривающий продажу требования о привлечении к субсидиарной ответственности по правилам пункта 2 статьи 140 Федерального закона от 26.10.2002 N 127-ФЗ «О несостоятельности (банкротстве)».");

            t.AppendLine().AppendLine();

            // Address priority: c_address, then the short a_* address, and last a 15-underscore
            // blank.
            var adress_manager = managerRow.Isc_addressNull() ? string.Empty : managerRow.c_address;
            if (string.IsNullOrEmpty(adress_manager)) adress_manager = StringUtils.Address(managerRow.a_index, managerRow.a_region, managerRow.a_city, managerRow.a_address, StringUtils.AddressForm.Short);
            if (string.IsNullOrEmpty(adress_manager)) adress_manager = "_______________";

            t.AppendFormat("Адрес для направления кредитором заявления о выборе одного из способов распоряжения правом требования о привлечении к субсидиарной ответственности: {0}.", adress_manager);

            //добавим текст о дате следующего заседания
            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                t.AppendLine().AppendLine();
                t.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, null));
            }

            return t.ToString();
        }

    }
}
