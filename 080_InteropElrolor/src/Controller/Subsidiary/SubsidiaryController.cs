/*
 * Turns prosecution records into SubsidiaryInfo rows and builds a notice text from such rows. Each
 * public Add method walks prosecution.ControlPersons in order and formats every person with one of
 * three private formatters. Each formatter gives a name in nominative or dative case plus INN,
 * SNILS, OGRN, citizenship, country or address details. The joined person string is written into a
 * row of the caller's list. AddSubsidiaryInfo can merge into an existing row with the same date
 * and sum, while the other two Add methods always append a new row.
 * GetChangeCreditorChoiceRightSubsidiaryMessage reads the ПривлечённыеЛица of whatever list it is
 * given and places them into a fixed message along with the manager's titles and address.
 */
using GARTARO.NameDeclension.Core.MorpherDeclension;
using GARTARO.Subsidiary.Data;
using App.Declension.Extensions;
using OBVEVO.Common;
using OBVEVO.Data.BO;
using static OBVEVO.Data.DeptorDS;
using static OBVEVO.Data.ManagerDS;
using OBVEVO.Data.ManagerProcedure.Controllers;
using static OBVEVO.Data.ManagerProcedureDS;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Efrsb;
using OBVEVO.Domain.Procedures;
using Slepov.Russian.Morpher;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using static OBVEVO.Common.StringUtils;

namespace Interop.Elrolor.Controller.Subsidiary
{
    /// <summary>
    /// Holds no state: every member is static and works only on its arguments, so calls from
    /// different lists do not affect each other.
    /// </summary>
    public class SubsidiaryController
    {

        /// <summary>
        /// Adds one prosecution to the list, merging it into an existing row when date and sum
        /// match, so that several prosecutions with the same claim share one row.
        /// </summary>
        public static void AddSubsidiaryInfo(ProsecutionFull prosecution,
          List<SubsidiaryInfo> subsidiaryList, bool checkSubResult = false, bool useJudActDate = false)
        {
            // One formatted string per control person, in the order of ControlPersons; with no
            // persons the list stays empty and the joined text is "".
            var persons = new List<string>();

            foreach (var t in prosecution.ControlPersons)
            {
                var person = GetPersonRequests(t);
                persons.Add(person);
            }

            SubsidiaryInfo subInf = null;
            // useJudActDate picks which date both the matching and any new row use, so callers
            // must pass the same flag on every call for one list.
            var dateTreb = useJudActDate ? prosecution.JudActDate : prosecution.SendDate;

            if (checkSubResult)
            {
                // Strict match: the row needs a date equal to dateTreb, an equal sum and a
                // non-empty result equal to ProsecutionResult. A null dateTreb never matches here
                // because the row's date must have a value. Rows created with result "" can never
                // be merged into under this mode.
                subInf = subsidiaryList.FirstOrDefault(x =>
                    x.ДатаТребований.HasValue &&
                    x.ДатаТребований == dateTreb &&
                    x.СуммаТребований == prosecution.ClaimSum &&
                    !string.IsNullOrEmpty(x.Результат) &&
                    x.Результат == prosecution.ProsecutionResult);
            }
            else
            {
                // Loose match on date and sum only. A prosecution without a date never matches, so
                // it always gets its own row. The sum comparison is lifted equality, so two null
                // sums count as equal.
                subInf = subsidiaryList.FirstOrDefault(x =>
                    dateTreb.HasValue &&
                    x.ДатаТребований == dateTreb &&
                    x.СуммаТребований == prosecution.ClaimSum);
            }
            if (subInf == null)
            {
                subInf = new SubsidiaryInfo();
                subInf.ПривлечённыеЛица = string.Join(", ", persons);
                // When ClaimSum is null the new row keeps its default sum.
                if (prosecution.ClaimSum.HasValue)
                {
                    subInf.СуммаТребований = prosecution.ClaimSum.Value;
                }
                subInf.ДатаТребований = dateTreb;
                // A null result is stored as "", which the strict branch above treats as not
                // matchable.
                subInf.Результат = prosecution.ProsecutionResult ?? "";
                // True only when this prosecution alone has more than one control person.
                subInf.НесколькоПривлекаемыхЛиц = prosecution.ControlPersons.Count > 1;
                subsidiaryList.Add(subInf);
                return;
            }
            // Appends the new persons after the existing ones, e.g. "A" plus ["B", "C"] gives "A,
            // B, C".
            subInf.ПривлечённыеЛица = $@"{subInf.ПривлечённыеЛица}, {string.Join(", ", persons)}";
            // After a merge the row always holds persons from at least two prosecutions, so the
            // flag is set unconditionally.
            subInf.НесколькоПривлекаемыхЛиц = true;
        }

        /// <summary>
        /// Always appends a new row, with no search for duplicates, using SendDate and the raw
        /// result and sum, which may be null.
        /// </summary>
        public static void AddSubsidiaryInfoDeclarationPersonDamages(ProsecutionFull prosecution,
          List<SubsidiaryInfo> subsidiaryList)
        {
            var persons = new List<string>();

            foreach (var t in prosecution.ControlPersons)
            {
                // Uses the citizenship/country format rather than the one in AddSubsidiaryInfo.
                var person = GetRequests(t);
                persons.Add(person);
            }

            SubsidiaryInfo subInf = new SubsidiaryInfo();
            subInf.ДатаТребований = prosecution.SendDate;
            subInf.Результат = prosecution.ProsecutionResult;
            subInf.СуммаТребований = prosecution.ClaimSum;
            subInf.ПривлечённыеЛица = string.Join(", ", persons);
            subInf.НесколькоПривлекаемыхЛиц = prosecution.ControlPersons.Count > 1;
            subsidiaryList.Add(subInf);
        }

        /// <summary>
        /// Appends a row only for persons not yet recorded in globalContacts. The set is shared
        /// across calls and mutated here, so whichever prosecution is processed first claims a
        /// person.
        /// </summary>
        public static void AddSubsidiaryInfoChangeCreditorChoiceRightSubsidiary(ProsecutionFull prosecution,
            List<SubsidiaryInfo> subsidiaryList, HashSet<string> globalContacts)
        {
            var persons = new List<string>();

            foreach (var t in prosecution.ControlPersons)
            {
                // The dedup key is the whole formatted dative string, so the same person with
                // differing INN, SNILS or country text counts as new.
                string person = GetPersonImenSRod(t);
                if (globalContacts.Add(person)) // только если нового ещё не было
                {
                    persons.Add(person);
                }
            }

            // When every person was already seen, no row is added at all.
            if (persons.Count == 0)
                return;

            SubsidiaryInfo subInf = new SubsidiaryInfo();
            subInf.ДатаТребований = prosecution.SendDate;
            subInf.Результат = prosecution.ProsecutionResult;
            subInf.СуммаТребований = prosecution.ClaimSum;
            subInf.ПривлечённыеЛица = string.Join(", ", persons);
            // The flag uses the full ControlPersons count, so a row may be flagged multiple even
            // when dedup left only one person in it.
            subInf.НесколькоПривлекаемыхЛиц = prosecution.ControlPersons.Count > 1;
            subsidiaryList.Add(subInf);
        }

        /// <summary>
        /// Formats a control person in nominative case. Physical persons get citizen, INN and SNILS
        /// details; other contacts get INN, OGRN and address details.
        /// </summary>
        private static string GetPersonRequests(ControlPerson cPerson)
        {
            var person = new StringBuilder();
            var slave = new StringBuilder();
            var contact = cPerson.Contact;

            if (contact.IsPhysical)
            {
                person.Append(GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(contact.FullName, Padezh.Nominative));
                if (!string.IsNullOrEmpty(contact.Inn))
                {
                    slave.AppendFormat(", ИНН {0}", contact.Inn);
                }
                if (!string.IsNullOrEmpty(contact.Snils))
                {
                    slave.AppendFormat(", СНИЛС {0}", contact.Snils);
                }
                // Physical persons always get parentheses, e.g. INN "123" and no SNILS gives "Name
                // (гражданин РФ, ИНН 123)", and neither gives "Name (гражданин РФ)".
                person.AppendFormat(" (гражданин РФ{0})", slave);
            }
            else
            {
                person.Append(GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(contact.FullName, Padezh.Nominative));
                var postal = contact.AddressPostal;
                // The postal address is tried first; the actual address is used only when the
                // postal one is missing or formats to an empty string.
                var postalAddress = postal != null
                    ? StringUtils.GetFullAddress(postal.PostIndex, postal.Region, postal.City, postal.AAddress)
                    : "";
                if (string.IsNullOrEmpty(postalAddress))
                {
                    var factAddress = contact.AddressFact;
                    postalAddress = factAddress != null
                        ? StringUtils.GetFullAddress(factAddress.PostIndex, factAddress.Region, factAddress.City, factAddress.AAddress)
                        : "";
                }
                // The details block runs only when at least one of INN, OGRN or address is
                // present.
                if (!(string.IsNullOrEmpty(contact.Inn) && string.IsNullOrEmpty(contact.Ogrn) && string.IsNullOrEmpty(postalAddress)))
                {
                    if (!string.IsNullOrEmpty(contact.Inn))
                    {
                        slave.AppendFormat("ИНН {0}", contact.Inn);
                    }
                    if (!string.IsNullOrEmpty(contact.Ogrn))
                    {
                        // A separator is added only after an earlier part, e.g. no INN, OGRN "102"
                        // and address "X" gives "ОГРН 102, адрес X".
                        if (slave.Length > 0)
                        {
                            slave.Append(", ");
                        }
                        slave.AppendFormat("ОГРН {0}", contact.Ogrn);
                    }
                    if (!string.IsNullOrEmpty(postalAddress))
                    {
                        if (slave.Length > 0)
                        {
                            slave.Append(", ");
                        }
                        slave.AppendFormat("адрес {0}", postalAddress);
                    }
                }
                // Without any detail the name stands alone, with no empty parentheses.
                if (slave.Length > 0)
                {
                    person.AppendFormat(" ({0})", slave);
                }
            }
            return person.ToString();
        }

        /// <summary>
        /// Like GetPersonRequests, but it shows citizenship or registration country instead of a
        /// postal address.
        /// </summary>
        private static string GetRequests(ControlPerson cPerson)
        {
            var person = new StringBuilder();
            var sile = new StringBuilder();
            var contact = cPerson.Contact;

            if (contact.IsPhysical)
            {
                person.Append(GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(contact.FullName, Padezh.Nominative));
                // Citizenship falls back from the postal country to the actual country, then to
                // "РФ".
                string citizenship = "РФ";
                if (contact.AddressPostal != null && !string.IsNullOrEmpty(contact.AddressPostal.Country))
                {
                    citizenship = contact.AddressPostal.Country;
                }
                else if (contact.AddressFact != null && !string.IsNullOrEmpty(contact.AddressFact.Country))
                {
                    citizenship = contact.AddressFact.Country;
                }

                sile.AppendFormat("гражданство: {0}", citizenship);

                if (!string.IsNullOrEmpty(contact.Inn))
                {
                    sile.AppendFormat(", ИНН {0}", contact.Inn);
                }

                if (!string.IsNullOrEmpty(contact.Snils))
                {
                    sile.AppendFormat(", СНИЛС {0}", contact.Snils);

                }

                person.AppendFormat(" ({0})", sile);
            }

            else
            {
                person.Append(GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(contact.FullName, Padezh.Nominative));
                var country = contact.AddressPostal?.Country;
                if (string.IsNullOrEmpty(country))
                {
                    country = contact.AddressFact?.Country;
                }
                // After this fallback country is never empty, so the guard below always passes and
                // "страна регистрации" always leads the details.
                if (string.IsNullOrEmpty(country))
                {
                    country = "РФ";
                }

                if (!(string.IsNullOrEmpty(contact.Inn) && string.IsNullOrEmpty(contact.Ogrn) && string.IsNullOrEmpty(country)))
                {
                    if (!string.IsNullOrEmpty(country))
                    {
                        sile.AppendFormat("страна регистрации: {0}", country);
                    }

                    if (!string.IsNullOrEmpty(contact.Inn))
                    {
                        if (sile.Length > 0)
                        {
                            sile.Append(", ");
                        }

                        sile.AppendFormat("ИНН {0}", contact.Inn);
                    }
                    if (!string.IsNullOrEmpty(contact.Ogrn))
                    {
                        if (sile.Length > 0)
                        {
                            sile.Append(", ");
                        }

                        sile.AppendFormat("ОГРН {0}", contact.Ogrn);
                    }
                }
                if (sile.Length > 0)
                {
                    // Because country is always set, non-physical contacts here always get
                    // parentheses.
                    person.AppendFormat(" ({0})", sile);
                }
            }
            return person.ToString();
        }

        /// <summary>
        /// Same layout as GetRequests, but the name is put into dative case.
        /// </summary>
        private static string GetPersonImenSRod(ControlPerson cPerson)
        {
            var isPhysclear = new StringBuilder();
            var sile = new StringBuilder();
            var contact = cPerson.Contact;
            if (contact.IsPhysical)
            {
                // The morphological analyser is run on the full name. Its РодЧисло result is
                // converted with Convert.ToBoolean and passed as the flag that GetFIOToPadezh uses
                // when declining the name.
                var morfyder = new Склонятель();
                var isPodvodnycamen = morfyder.Проанализировать(contact.FullName);
                var isMassiaMen = Convert.ToBoolean(isPodvodnycamen.РодЧисло);
                isPhysclear.Append(ExclusionWordsName.GetFIOToPadezh(contact.FullName, Padezh.Dative, isMassiaMen));
                string citizenship = "РФ";
                if (contact.AddressPostal != null && !string.IsNullOrEmpty(contact.AddressPostal.Country))
                {
                    citizenship = contact.AddressPostal.Country;
                }
                else if (contact.AddressFact != null && !string.IsNullOrEmpty(contact.AddressFact.Country))
                {
                    citizenship = contact.AddressFact.Country;
                }

                sile.AppendFormat("гражданство: {0}", citizenship);

                if (!string.IsNullOrEmpty(contact.Inn))
                {
                    sile.AppendFormat(", ИНН {0}", contact.Inn);
                }

                if (!string.IsNullOrEmpty(contact.Snils))
                {
                    sile.AppendFormat(", СНИЛС {0}", contact.Snils);

                }

                isPhysclear.AppendFormat(" ({0})", sile);
            }

            else
            {
                // Non-physical names are declined to dative through DeclensionUtils, with no
                // gender flag.
                isPhysclear.Append(GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(contact.FullName, Padezh.Dative));
                var country = contact.AddressPostal?.Country;
                if (string.IsNullOrEmpty(country))
                {
                    country = contact.AddressFact?.Country;
                }
                // As in GetRequests, country can no longer be empty, so the details block below
                // always runs.
                if (string.IsNullOrEmpty(country))
                {
                    country = "РФ";
                }

                if (!(string.IsNullOrEmpty(contact.Inn) && string.IsNullOrEmpty(contact.Ogrn) && string.IsNullOrEmpty(country)))
                {
                    if (!string.IsNullOrEmpty(country))
                    {
                        sile.AppendFormat("страна регистрации: {0}", country);
                    }

                    if (!string.IsNullOrEmpty(contact.Inn))
                    {
                        if (sile.Length > 0)
                        {
                            sile.Append(", ");
                        }

                        sile.AppendFormat("ИНН {0}", contact.Inn);
                    }
                    if (!string.IsNullOrEmpty(contact.Ogrn))
                    {
                        if (sile.Length > 0)
                        {
                            sile.Append(", ");
                        }

                        sile.AppendFormat("ОГРН {0}", contact.Ogrn);
                    }
                }
                if (sile.Length > 0)
                {
                    isPhysclear.AppendFormat(" ({0})", sile);
                }
            }
            return isPhysclear.ToString();
        }

        /// <summary>
        /// Builds the full message text: the foundation block, then a paragraph naming the persons
        /// whose claim went unsold, then the notice with the manager's address. The result is
        /// passed through the court-hearing appender.
        /// </summary>
        public static string GetChangeCreditorChoiceRightSubsidiaryMessage(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
          ManagerProcedureRow manProcRow, ManagerRow managerRow, DeptorRow debtorRow,
          List<SubsidiaryInfo> subsidiaryList)
        {
            var longFoundationStr = new StringBuilder();
            longFoundationStr.Append(MessageTextGenerationController.GetLongFoundation(efrsbMessageSettingsInfo, manProcRow, debtorRow, managerRow, true));
            longFoundationStr.AppendLine().AppendLine();
            // The same title is fetched twice: in the default(Padezh) case as the sender, and in
            // dative case as the addressee of creditors' applications.
            var title = ManagerTitleController.GetTitle(manProcRow, default(Padezh), false, false, true);
            var titleImenSRodom = ManagerTitleController.GetTitle(manProcRow, Padezh.Dative, false, false, true);

            // An empty list still yields a message, with a blank line in place of the persons.
            if (!subsidiaryList.Any())
            {
                longFoundationStr.AppendFormat(
                  "Настоящим {0} сообщает, что право требования к _______ о привлечении к субсидиарной ответственности было выставлено на продажу путем проведения торгов посредством публичного предложения. В результате проведения торгов право требования о привлечении к субсидиарной ответственности реализовано не было.", title);
            }
            else
            {
                // Rows with blank person text are dropped. Each row's text is already
                // comma-joined, so all persons end up in one flat comma-separated list.
                var excludedPersons = subsidiaryList
                    .Where(x => !string.IsNullOrWhiteSpace(x.ПривлечённыеЛица))
                    .Select(x => x.ПривлечённыеЛица)
                    .ToList();

                var excludedStr = string.Join(", ", excludedPersons);

                longFoundationStr.AppendFormat(
                    "Настоящим {0} сообщает, что право требования к {1} о привлечении к субсидиарной ответственности было выставлено на продажу путем проведения торгов посредством публичного предложения. В результате проведения торгов право требования о привлечении к субсидиарной ответственности реализовано не было.",
                    title, excludedStr);
            }

            longFoundationStr.AppendLine().AppendLine();

            var address = string.Empty;

            // The address falls back from c_address to one composed from a_index, a_region, a_city
            // and a_address, then to a blank placeholder, so the sentence is never left without an
            // address.
            var myAddress = ManagerProcedureBO.CheckDBNull(managerRow, "c_address", string.Empty);
            if (string.IsNullOrEmpty(myAddress))
            {
              myAddress = StringUtils.Address(
                managerRow.a_index, managerRow.a_region, managerRow.a_city,
                managerRow.a_address, StringUtils.AddressForm.Default);
            }
            if (string.IsNullOrEmpty(myAddress))
            {
              myAddress = "____________";
            }

            // address starts empty, so it ends up equal to myAddress.
            address += myAddress;

            longFoundationStr.AppendFormat(
              "В соответствии с пунктом 6.1 статьи 61.17 Федерального закона от 26.10.2002 N 127-ФЗ \"О несостоятельности (банкротстве)\" {0} уведомляет всех заинтересованных кредиторов о праве изменить способ распоряжения правом требования о привлечении к субсидиарной ответственности.\n" +
              "В течение десяти рабочих дней со дня опубликования настоящего сообщения, каждый из кредиторов, в интересах которых право требования о привлечении к субсидиарной ответственности ранее было выставлено на торги, вправе изменить способ распоряжения этим правом требования в пользу способа, предусмотренного подпунктом 3 пункта 2 статьи 61.17 Федерального закона от 26.10.2002 N 127-ФЗ \"О несостоятельности (банкротстве)\" (уступка кредитору части этого требования в размере требования кредитора), направив соответствующее заявление {1} по адресу: {2}.", title, titleImenSRodom, address);
            // The finished text is handed to AppendCourtHearingIfEnabled, which may add court
            // hearing text depending on the settings; its last argument is passed as null.
            return DeclensionExtensions.AppendCourtHearingIfEnabled(longFoundationStr.ToString(), efrsbMessageSettingsInfo, manProcRow, null);
        }

        /// <summary>
        /// Builds the same row as AddSubsidiaryInfo's new-row path, but neither searches nor adds
        /// to any list; the caller receives it to store or merge.
        /// </summary>
        public static SubsidiaryInfo GetSubsidiaryInfo(ProsecutionFull prosecution, bool useJudActDate)
        {
            var persons = new List<string>();

            foreach (var t in prosecution.ControlPersons)
            {
                var person = GetPersonRequests(t);
                persons.Add(person);
            }

            SubsidiaryInfo subInf = new SubsidiaryInfo();

            subInf.ПривлечённыеЛица = string.Join(", ", persons);
            if (prosecution.ClaimSum.HasValue)
            {
                subInf.СуммаТребований = prosecution.ClaimSum.Value;
            }
            var dateTreb = useJudActDate ? prosecution.JudActDate : prosecution.SendDate;
            subInf.ДатаТребований = dateTreb;
            // A null result becomes "" here as well, matching rows made by AddSubsidiaryInfo.
            subInf.Результат = prosecution.ProsecutionResult ?? "";
            subInf.НесколькоПривлекаемыхЛиц = prosecution.ControlPersons.Count > 1;

            return subInf;
        }
    }
}
