/*
 * Builds text about persons sought to be held subsidiarily liable in a bankruptcy, plus one notice
 * that uses that text. Each public Add method turns a ProsecutionFull into a SubsidiaryInfo whose
 * ПривлечённыеЛица is a comma-joined text of its control persons, formatted by one of three
 * private helpers. The entry goes into a list the caller keeps across calls. AddSubsidiaryInfo may
 * merge into an earlier entry with the same date and sum instead of adding one. The
 * creditor-choice variant drops persons already recorded in a set the caller supplies.
 * GetChangeCreditorChoiceRightSubsidiaryMessage reads such a list and puts the persons after "к",
 * so the helper for that variant declines names into the dative.
 */
using GARTARO.Subsidiary.Data;
using Slepov.Russian.Morpher;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using GARTARO.NameDeclension.Core.MorpherDeclension;
using Declension.Helpers;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.ManagerDS;
using OBVEVO.Data.ManagerProcedureDS;
using OBVEVO.Data.ManagerProcedure.Controllers;
using OBVEVO.Data.BO;
using OBVEVO.Data.ContactDS;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Efrsb;
using OBVEVO.Data.DeptorDS;
using OBVEVO.Domain.Procedures;

namespace Interop.Elrolor.Controller.Subsidiary
{
    /// <summary>
    /// Holds no state: every member is static and works only on its arguments, so anything shared
    /// between calls lives in the lists and the set that callers pass in.
    /// </summary>
    public class SubsidiaryController
    {
        /// <summary>
        /// Добавить информацию о субсидиарной ответственности в список.
        /// </summary>
        /// <param name="prosecution">Прошение на субсидиарную ответственность.</param>
        /// <param name="subsidiaryList">Список информации о субсидиарной ответственности.</param>
        /// <param name="checkSubResult">Признак того, что необходимо проверять результат рассмотрения заявления.</param>
        /// <param name="useJudActDate">Признак того, что необходимо использовать дату принятия решения суда.</param>
        public static void AddSubsidiaryInfo(GARTARO.Subsidiary.Data.ProsecutionFull prosecution, List<SubsidiaryInfo> subsidiaryList, bool checkSubResult = false, bool useJudActDate = false)
        {
            // Each control person becomes one nominative text with an optional bracketed detail
            // part built by GetContactInfo.
            List<string> controlPersonList = new List<string>();
            foreach (ControlPerson controlPerson in prosecution.ControlPersons)
            {
                controlPersonList.Add(GetContactInfo(controlPerson));
            }

            // This date is used both to match an existing entry and to fill a new one: JudActDate
            // when useJudActDate is set, otherwise SendDate, and either may be null.
            DateTime? sendDate = useJudActDate ? prosecution.JudActDate : prosecution.SendDate;
            SubsidiaryInfo subsidiary = null;
            // With checkSubResult, an entry matches only if its date is set and equal, its sum
            // equals ClaimSum, and its non-empty Результат equals ProsecutionResult. Sums compare
            // as lifted nullables, so two null sums count as equal, while a null date never
            // matches. A prosecution with a null or empty result is therefore never merged in this
            // branch.
            if (checkSubResult)
            {
                subsidiary = subsidiaryList.FirstOrDefault(l => l.ДатаТребований.HasValue && l.ДатаТребований == sendDate
                    && l.СуммаТребований == prosecution.ClaimSum
                    && !string.IsNullOrEmpty(l.Результат) && l.Результат == prosecution.ProsecutionResult);
            }
            else
            {
                // Without checkSubResult only the date and sum count, and sendDate must have a
                // value, so each prosecution without a date gets its own entry. Example: two
                // prosecutions sent on the same day, both for 100000, end up as one entry listing
                // the persons of both.
                subsidiary = subsidiaryList.FirstOrDefault(l => sendDate.HasValue && l.ДатаТребований == sendDate
                    && l.СуммаТребований == prosecution.ClaimSum);
            }

            if (subsidiary == null)
            {
                // ClaimSum is copied only when it has a value, otherwise СуммаТребований keeps
                // what SubsidiaryInfo starts with. A null result is stored as empty text, and an
                // entry with empty Результат is never matched by the checkSubResult lookup.
                subsidiary = new SubsidiaryInfo();
                subsidiary.ПривлечённыеЛица = string.Join(", ", controlPersonList);
                if (prosecution.ClaimSum.HasValue)
                    subsidiary.СуммаТребований = prosecution.ClaimSum.Value;
                subsidiary.ДатаТребований = sendDate;
                subsidiary.Результат = prosecution.ProsecutionResult ?? "";
                // Here the flag reflects this prosecution alone: it is true only for two or more
                // control persons.
                subsidiary.НесколькоПривлекаемыхЛиц = prosecution.ControlPersons.Count > 1;
                subsidiaryList.Add(subsidiary);
            }
            else
            {
                // Merging appends this prosecution's persons after the existing text, separated by
                // a comma, without comparing them with names already there.
                subsidiary.ПривлечённыеЛица = $"{subsidiary.ПривлечённыеЛица}, {string.Join(", ", controlPersonList)}";
                // Once two prosecutions share an entry, it is flagged as having several persons
                // even if each prosecution named only one.
                subsidiary.НесколькоПривлекаемыхЛиц = true;
            }
        }

        /// <summary>
        /// Always appends a new entry and never merges. SendDate, ProsecutionResult and ClaimSum
        /// are copied unchanged, nulls included. Persons are formatted by
        /// GetDeclarationPersonDamagesContactInfo, which adds citizenship or registration country.
        /// </summary>
        public static void AddSubsidiaryInfoDeclarationPersonDamages(GARTARO.Subsidiary.Data.ProsecutionFull prosecution, List<SubsidiaryInfo> subsidiaryList)
        {
            List<string> controlPersonList = new List<string>();
            foreach (ControlPerson controlPerson in prosecution.ControlPersons)
            {
                controlPersonList.Add(GetDeclarationPersonDamagesContactInfo(controlPerson));
            }

            SubsidiaryInfo subsidiary = new SubsidiaryInfo();
            subsidiary.ДатаТребований = prosecution.SendDate;
            subsidiary.Результат = prosecution.ProsecutionResult;
            subsidiary.СуммаТребований = prosecution.ClaimSum;
            subsidiary.ПривлечённыеЛица = string.Join(", ", controlPersonList);
            subsidiary.НесколькоПривлекаемыхЛиц = prosecution.ControlPersons.Count > 1;
            subsidiaryList.Add(subsidiary);
        }

        /// <summary>
        /// globalContacts is shared by the caller across calls. A person text is listed only the
        /// first time HashSet.Add accepts it, so a person named by an earlier prosecution is left
        /// out here. Texts compare exactly, so the same person formatted with a different country
        /// or INN counts as new.
        /// </summary>
        public static void AddSubsidiaryInfoChangeCreditorChoiceRightSubsidiary(GARTARO.Subsidiary.Data.ProsecutionFull prosecution, List<SubsidiaryInfo> subsidiaryList, HashSet<string> globalContacts)
        {
            List<string> controlPersonList = new List<string>();
            foreach (ControlPerson controlPerson in prosecution.ControlPersons)
            {
                string shortData = GetChangeCreditorChoiceRightSubsidiaryInfo(controlPerson);
                if (globalContacts.Add(shortData))
                {
                    controlPersonList.Add(shortData);
                }
            }

            // When every person was already recorded, or there are none, no entry is added at all.
            if (controlPersonList.Count == 0) return;

            SubsidiaryInfo subsidiary = new SubsidiaryInfo();
            subsidiary.ДатаТребований = prosecution.SendDate;
            subsidiary.Результат = prosecution.ProsecutionResult;
            subsidiary.СуммаТребований = prosecution.ClaimSum;
            subsidiary.ПривлечённыеЛица = string.Join(", ", controlPersonList);
            // The flag counts every control person of the prosecution, including those just
            // skipped. Two persons with one already in globalContacts give an entry naming one
            // person but flagged true.
            subsidiary.НесколькоПривлекаемыхЛиц = prosecution.ControlPersons.Count > 1;
            subsidiaryList.Add(subsidiary);
        }

        /// <summary>
        /// Formats one person in the nominative for AddSubsidiaryInfo and GetSubsidiaryInfo. tmpSB
        /// collects the final text, and sb collects only the detail part that goes inside the
        /// parentheses.
        /// </summary>
        private static string GetContactInfo(ControlPerson controlPerson)
        {
            StringBuilder tmpSB = new StringBuilder();
            StringBuilder sb = new StringBuilder();

            ContactInfo contact = controlPerson.Contact;
            if (contact.IsPhysical)
            {
                // Для физического лица: ФИО (Дополнительная информация)
                // Дополнительная информация должна содержать гражданство (Ком.)=Российская Федерация, ИНН, СНИЛС только если эти поля не пустые
                tmpSB.Append(StringUtils.GetTextToPadezh(contact.FullName, Padezh.Именительный));
                if (!string.IsNullOrEmpty(contact.Inn))
                {
                    sb.AppendFormat(", ИНН {0}", contact.Inn);
                }
                if (!string.IsNullOrEmpty(contact.Snils))
                {
                    sb.AppendFormat(", СНИЛС {0}", contact.Snils);
                }

                // For a natural person the parentheses are always written because the citizenship
                // text is fixed. With INN 123 and no SNILS the result ends with "(гражданин РФ,
                // ИНН 123)", since each optional part brings its own leading comma.
                tmpSB.AppendFormat(" (гражданин РФ{0})", sb);
            }
            else
            {
                // Для юридического лица: Полное наименование организации (ИНН, ОГРН, адрес)
                // Скобки, ИНН присутствуют только если есть поля 
                tmpSB.Append(StringUtils.GetTextToPadezh(contact.FullName, Padezh.Именительный));

                var contactAddress = contact.AddressPostal;
                // The address is the full postal text built from index, region, city and street,
                // or empty when AddressPostal is null.
                string country = contactAddress != null ? StringUtils.GetFullAddress(contactAddress.PostIndex, contactAddress.Region, contactAddress.City, contactAddress.AAddress) : "";

                // The fact address is used only when the postal one is missing or gives an empty
                // text, and only if AddressFact is present.
                if (string.IsNullOrEmpty(country) && contact.AddressFact != null)
                {
                    var contactAddressFact = contact.AddressFact;
                    country = StringUtils.GetFullAddress(contactAddressFact.PostIndex, contactAddressFact.Region, contactAddressFact.City, contactAddressFact.AAddress);
                }

                // A separator is added only when sb already holds text, so the first part present
                // has no leading comma. With only OGRN 456 set, the detail reads "(ОГРН 456)".
                if (!string.IsNullOrEmpty(contact.Inn) || !string.IsNullOrEmpty(contact.Ogrn) || !string.IsNullOrEmpty(country))
                {
                    if (!string.IsNullOrEmpty(contact.Inn))
                    {
                        sb.AppendFormat("ИНН {0}", contact.Inn);
                    }

                    if (!string.IsNullOrEmpty(contact.Ogrn))
                    {
                        if (sb.Length > 0) sb.Append(", ");
                        sb.AppendFormat("ОГРН {0}", contact.Ogrn);
                    }

                    if (!string.IsNullOrEmpty(country))
                    {
                        if (sb.Length > 0) sb.Append(", ");
                        sb.AppendFormat("адрес {0}", country);
                    }
                }

                // No parentheses are written when INN, OGRN and address are all empty.
                if (sb.Length > 0)
                {
                    tmpSB.AppendFormat(" ({0})", sb);
                }
            }

            return tmpSB.ToString();
        }

        /// <summary>
        /// Same nominative name as GetContactInfo. The detail differs: a natural person's starts
        /// with citizenship, and an organisation's starts with registration country instead of an
        /// address.
        /// </summary>
        private static string GetDeclarationPersonDamagesContactInfo(ControlPerson controlPerson)
        {
            StringBuilder tmpSB = new StringBuilder();
            StringBuilder sb = new StringBuilder();

            // Для физического лица: ФИО (гражданство, ИНН, СНИЛС)
            // Для юридического лица: Полное наименование организации (страна регистрации, ИНН, ОГРН)
            // Если страна не указана, используется РФ
            ContactInfo contact = controlPerson.Contact;
            if (contact.IsPhysical)
            {
                tmpSB.Append(StringUtils.GetTextToPadezh(contact.FullName, Padezh.Именительный));

                // Country comes from the postal address, then the fact address, then "РФ" when
                // neither gives a non-empty Country. A null address object is skipped rather than
                // dereferenced.
                string country = "РФ";
                if (contact.AddressPostal != null && !string.IsNullOrEmpty(contact.AddressPostal.Country))
                {
                    country = contact.AddressPostal.Country;
                }
                else if (contact.AddressFact != null && !string.IsNullOrEmpty(contact.AddressFact.Country))
                {
                    country = contact.AddressFact.Country;
                }
                sb.AppendFormat("гражданство: {0}", country);

                if (!string.IsNullOrEmpty(contact.Inn))
                {
                    sb.AppendFormat(", ИНН {0}", contact.Inn);
                }

                if (!string.IsNullOrEmpty(contact.Snils))
                {
                    sb.AppendFormat(", СНИЛС {0}", contact.Snils);
                }

                tmpSB.AppendFormat(" ({0})", sb);
            }
            else
            {
                tmpSB.Append(StringUtils.GetTextToPadezh(contact.FullName, Padezh.Именительный));

                var contactAddressPostal = contact.AddressPostal;
                // Same fallback order as for natural persons, written with a separate null check
                // on each address.
                string country = contactAddressPostal != null ? contactAddressPostal.Country : "";

                if (string.IsNullOrEmpty(country))
                {
                    var contactAddressFact = contact.AddressFact;
                    // AddressFact may be missing when the postal country is empty, as in the
                    // branch for persons.
                    country = contactAddressFact != null ? contactAddressFact.Country : "";
                }

                if (string.IsNullOrEmpty(country))
                {
                    country = "РФ";
                }

                // Country is never empty after the fallback, so the parentheses always appear and
                // begin with the registration country, followed by INN and OGRN when present.
                if (!string.IsNullOrEmpty(contact.Inn) || !string.IsNullOrEmpty(contact.Ogrn) || !string.IsNullOrEmpty(country))
                {
                    if (!string.IsNullOrEmpty(country))
                    {
                        sb.AppendFormat("страна регистрации: {0}", country);
                    }

                    if (!string.IsNullOrEmpty(contact.Inn))
                    {
                        if (sb.Length > 0) sb.Append(", ");
                        sb.AppendFormat("ИНН {0}", contact.Inn);
                    }

                    if (!string.IsNullOrEmpty(contact.Ogrn))
                    {
                        if (sb.Length > 0) sb.Append(", ");
                        sb.AppendFormat("ОГРН {0}", contact.Ogrn);
                    }
                }

                if (sb.Length > 0)
                {
                    tmpSB.AppendFormat(" ({0})", sb);
                }
            }

            return tmpSB.ToString();
        }

        /// <summary>
        /// Same layout as GetDeclarationPersonDamagesContactInfo, but the name is declined into the
        /// dative, matching where the notice places these names after "право требования к".
        /// </summary>
        private static string GetChangeCreditorChoiceRightSubsidiaryInfo(ControlPerson controlPerson)
        {
            StringBuilder tmpSB = new StringBuilder();
            StringBuilder sb = new StringBuilder();

            // Для физического лица: ФИО (гражданство, ИНН, СНИЛС)
            // Для юридического лица: Полное наименование организации (страна регистрации, ИНН, ОГРН)
            // Если страна не указана, используется РФ
            ContactInfo contact = controlPerson.Contact;
            if (contact.IsPhysical)
            {
                // A natural person's name goes through ExclusionWordsName.GetFIOToPadezh with an
                // isMan flag. That flag is Convert.ToBoolean of РодЧисло from a new Склонятель
                // analysis of the same full name, created on every call.
                bool isMan = Convert.ToBoolean(new Склонятель().Проанализировать(contact.FullName).РодЧисло);
                tmpSB.Append(ExclusionWordsName.GetFIOToPadezh(contact.FullName, Padezh.Дательный, isMan));

                string country = "РФ";
                if (contact.AddressPostal != null && !string.IsNullOrEmpty(contact.AddressPostal.Country))
                {
                    country = contact.AddressPostal.Country;
                }
                else if (contact.AddressFact != null && !string.IsNullOrEmpty(contact.AddressFact.Country))
                {
                    country = contact.AddressFact.Country;
                }
                sb.AppendFormat("гражданство: {0}", country);

                if (!string.IsNullOrEmpty(contact.Inn))
                {
                    sb.AppendFormat(", ИНН {0}", contact.Inn);
                }

                if (!string.IsNullOrEmpty(contact.Snils))
                {
                    sb.AppendFormat(", СНИЛС {0}", contact.Snils);
                }

                tmpSB.AppendFormat(" ({0})", sb);
            }
            else
            {
                // An organisation name uses the general text declension helper, also in the
                // dative.
                tmpSB.Append(StringUtils.GetTextToPadezh(contact.FullName, Padezh.Дательный));

                var contactAddressPostal = contact.AddressPostal;
                string country = contactAddressPostal != null ? contactAddressPostal.Country : "";

                if (string.IsNullOrEmpty(country))
                {
                    var contactAddressFact = contact.AddressFact;
                    country = contactAddressFact != null ? contactAddressFact.Country : "";
                }

                if (string.IsNullOrEmpty(country))
                {
                    country = "РФ";
                }

                if (!string.IsNullOrEmpty(contact.Inn) || !string.IsNullOrEmpty(contact.Ogrn) || !string.IsNullOrEmpty(country))
                {
                    if (!string.IsNullOrEmpty(country))
                    {
                        sb.AppendFormat("страна регистрации: {0}", country);
                    }

                    if (!string.IsNullOrEmpty(contact.Inn))
                    {
                        if (sb.Length > 0) sb.Append(", ");
                        sb.AppendFormat("ИНН {0}", contact.Inn);
                    }

                    if (!string.IsNullOrEmpty(contact.Ogrn))
                    {
                        if (sb.Length > 0) sb.Append(", ");
                        sb.AppendFormat("ОГРН {0}", contact.Ogrn);
                    }
                }

                if (sb.Length > 0)
                {
                    tmpSB.AppendFormat(" ({0})", sb);
                }
            }

            return tmpSB.ToString();
        }

        /// <summary>
        /// Получение текста "уведомления об изменении выбора способа распоряжения правом требования о привлечении контролирующего лица должника к субсидиарной ответственности" для ЕФРСБ
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">Настройки для ЕФРСБ</param>
        /// <param name="manProcRow">Строка из таблицы ManagerProcedure</param>
        /// <param name="managerRow">Строка из таблицы Manager</param>
        /// <param name="debtorRow">Строка из таблицы Debtor</param>
        /// <param name="subsidiaryList">Список данных по исковым заявлениям</param>
        /// <returns>Строка с сообщением для ЕФРСБ.</returns>
        public static string GetChangeCreditorChoiceRightSubsidiaryMessage(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureRow manProcRow, ManagerRow managerRow, DeptorRow debtorRow, List<SubsidiaryInfo> subsidiaryList)
        {
            // The text is built in a fixed order: the long foundation block, a blank line, the
            // paragraph naming the persons, a blank line, the paragraph on creditors' right with
            // the address, and finally the court hearing part when the settings enable it.
            StringBuilder messageSB = new StringBuilder();

            string longFoundation = MessageTextGenerationController.GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, true);
            messageSB.Append(longFoundation);

            // The two AppendLine calls end the current line and leave one empty line between
            // paragraphs.
            messageSB.AppendLine().AppendLine();

            // manager is the title in default(Padezh) form for "Настоящим ... сообщает"; managerTo
            // is the dative form used after "направив соответствующее заявление".
            string manager = ManagerTitleController.GetTitle(manProcRow, default(Padezh), false, false, true);
            string managerTo = ManagerTitleController.GetTitle(manProcRow, Padezh.Дательный, false, false, true);

            // Настоящим ____ сообщает, что право требования к _______ о привлечении к субсидиарной ответственности было выставлено на продажу путем проведения торгов посредством публичного предложения. В результате проведения торгов право требования о привлечении к субсидиарной ответственности реализовано не было. 
            if (subsidiaryList.Any())
            {
                // Each entry already holds a comma-joined persons text, so joining entries with ",
                // " gives one flat list. Entries with blank text are skipped so that no empty
                // slots appear between commas.
                List<string> controlPersonList = subsidiaryList.Where(l => !string.IsNullOrWhiteSpace(l.ПривлечённыеЛица)).Select(l => l.ПривлечённыеЛица).ToList();
                string leadPersons = string.Join(", ", controlPersonList);

                messageSB.AppendFormat("Настоящим {0} сообщает, что право требования к {1} о привлечении к субсидиарной ответственности было выставлено на продажу путем проведения торгов посредством публичного предложения. В результате проведения торгов право требования о привлечении к субсидиарной ответственности реализовано не было.", manager, leadPersons);
            }
            else
            {
                // With an empty list the persons slot is left as an underscore placeholder.
                messageSB.AppendFormat("Настоящим {0} сообщает, что право требования к _______ о привлечении к субсидиарной ответственности было выставлено на продажу путем проведения торгов посредством публичного предложения. В результате проведения торгов право требования о привлечении к субсидиарной ответственности реализовано не было.", manager);
            }
            messageSB.AppendLine().AppendLine();

            // В соответствии с пунктом 6.1 статьи 61.17 Федерального закона от 26.10.2002 N 127-ФЗ "О несостоятельности (банкротстве)" ____ уведомляет всех заинтересованных кредиторов о праве изменить способ распоряжения правом требования о привлечении к субсидиарной ответственности.
            // В течение десяти рабочих дней со дня опубликования настоящего сообщения, каждый из кредиторов, в интересах которых право требования о привлечении к субсидиарной ответственности ранее было выставлено на торги, вправе изменить способ распоряжения этим правом требования в пользу способа, предусмотренного подпунктом 3 пункта 2 статьи 61.17 Федерального закона от 26.10.2002 N 127-ФЗ "О несостоятельности (банкротстве)" (уступка кредитору части этого требования в размере требования кредитора), направив соответствующее заявление ____ по адресу: ___________.
            string address = string.Empty;
            // The address is taken in order from three sources: the c_address column, read with an
            // empty default for DBNull; then an address composed from the a_index, a_region,
            // a_city and a_address fields; then an underscore placeholder. Since address starts
            // empty, it ends up equal to requestAddress.
            string requestAddress = ManagerProcedureBO.CheckDBNull(managerRow, "c_address", string.Empty);
            if (string.IsNullOrEmpty(requestAddress))
                requestAddress = StringUtils.Address(managerRow.a_index, managerRow.a_region, managerRow.a_city, managerRow.a_address, StringUtils.AddressForm.ОбщийВНижнемРегистре);
            if (string.IsNullOrEmpty(requestAddress))
                requestAddress = "____________";
            address += requestAddress;

            // One format call yields two paragraphs, split by the "\n" inside the format string,
            // with manager, managerTo and address filling slots 0, 1 and 2.
            messageSB.AppendFormat("В соответствии с пунктом 6.1 статьи 61.17 Федерального закона от 26.10.2002 N 127-ФЗ \"О несостоятельности (банкротстве)\" {0} уведомляет всех заинтересованных кредиторов о праве изменить способ распоряжения правом требования о привлечении к субсидиарной ответственности.\nВ течение десяти рабочих дней со дня опубликования настоящего сообщения, каждый из кредиторов, в интересах которых право требования о привлечении к субсидиарной ответственности ранее было выставлено на торги, вправе изменить способ распоряжения этим правом требования в пользу способа, предусмотренного подпунктом 3 пункта 2 статьи 61.17 Федерального закона от 26.10.2002 N 127-ФЗ \"О несостоятельности (банкротстве)\" (уступка кредитору части этого требования в размере требования кредитора), направив соответствующее заявление {1} по адресу: {2}.", manager, managerTo, address);

            // Определение окончательного текста сообщения.
            return TextExtensions.AppendCourtHearingIfEnabled(messageSB.ToString(), efrsbMessageSettingsInfo, manProcRow, null);
        }

        /// <summary>
        /// Получить данные по субсидиарной ответственности.
        /// </summary>
        /// <param name="prosecution">Прошение на субсидиарную ответственность.</param>
        /// <param name="useJudActDate">Признак того, что необходимо использовать дату решения суда.</param>
        /// <returns>Данные по субсидиарной ответственности.</returns>
        public static SubsidiaryInfo GetSubsidiaryInfo(GARTARO.Subsidiary.Data.ProsecutionFull prosecution, bool useJudActDate)
        {
            // Builds one entry the same way as the new-entry branch of AddSubsidiaryInfo, but
            // without looking for an entry to merge into and without adding it to any list.
            List<string> controlPersonList = new List<string>();
            foreach (ControlPerson controlPerson in prosecution.ControlPersons)
            {
                controlPersonList.Add(GetContactInfo(controlPerson));
            }

            SubsidiaryInfo subsidiary = new SubsidiaryInfo();
            subsidiary.ПривлечённыеЛица = string.Join(", ", controlPersonList);
            // As in AddSubsidiaryInfo, ClaimSum is copied only when present and a null result
            // becomes empty text.
            if (prosecution.ClaimSum.HasValue)
                subsidiary.СуммаТребований = prosecution.ClaimSum.Value;
            subsidiary.ДатаТребований = useJudActDate ? prosecution.JudActDate : prosecution.SendDate;
            subsidiary.Результат = prosecution.ProsecutionResult ?? "";
            subsidiary.НесколькоПривлекаемыхЛиц = prosecution.ControlPersons.Count > 1;
            return subsidiary;
        }
    }
}
