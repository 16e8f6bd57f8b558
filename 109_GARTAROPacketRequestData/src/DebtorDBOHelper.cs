/*
 * Builds a debtor model from one data reader row and then derives further data from it.
 * GetDebtorCommonInfo maps the columns by name, including JSON columns for previous passports,
 * previous names and a physical model. FillDebtorDeclension fills declined name forms through an
 * IDecliner, using either a stored declension id or the name text. AddPrevFIOFormulations turns
 * the previous-name list into text phrases with the help of Distinct, FillNamesByNewest and
 * CheckIsDiffFirstOrMiddleNames. Both later steps read IsPerson, the names and PrevFIOs set by the
 * mapper, so they must run after it.
 */
using System;
using System.Data;
using System.Linq;
using System.Globalization;
using GARTARO.PacketRequest.Data.DBModel;
using Newtonsoft.Json;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.PacketRequest;
using OBVEVO.Domain.PassportDocument;
using GARTARO.NameDeclension.Core.Interfaces;

namespace GARTARO.PacketRequest.Data
{
    internal static class DebtorDBOHelper
    {
        /// <summary>
        /// Maps the current row column by column and ignores unknown columns. NULL text becomes "",
        /// NULL dates become null and NULL booleans become false.
        /// </summary>
        internal static DebtorInfoDBModel GetDebtorCommonInfo(this IDataReader reader)
        {
            var dInfo = new DebtorInfoDBModel();

            for (var i = 0; i < reader.FieldCount; i++)
            {
                var fName = reader.GetName(i);
                try
                {
                    switch (fName)
                    {
                        case "deptor_id":
                            // The same id also becomes PersonId in string form; a NULL id gives
                            // Guid.Empty, and its string form is stored.
                            dInfo.DebtorId = reader.IsDBNull(i)
                                ? Guid.Empty
                                : reader.GetGuid(i);
                            ((PersonInfo) dInfo).PersonId = dInfo.DebtorId.ToString();
                            break;
                        case "fullname":
                            dInfo.FullName = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "name":
                            dInfo.ShortName = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "last_name":
                            dInfo.LastName = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "first_name":
                            dInfo.FirstName = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "middle_name":
                            dInfo.MiddleName = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "category":
                            // IsPerson is true only when the text equals "Физическое лицо"
                            // exactly. Any other value, or NULL, marks the debtor as an
                            // organization.
                            dInfo.IsPerson = !reader.IsDBNull(i) && reader.GetString(i) == "Физическое лицо";
                            break;
                        case "snils":
                            ((PersonInfo) dInfo).SNILS = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "inn":
                            ((PersonInfo) dInfo).INN = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "ogrn":
                            dInfo.OGRN = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "kpp":
                            dInfo.KPP = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "fax":
                            dInfo.Fax = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "cellphone":
                            dInfo.CellPhone  = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "phone":
                            dInfo.Phone = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "sex":
                            ((PersonInfo) dInfo).Sex = (!reader.IsDBNull(i)) && reader.GetBoolean(i);
                            break;
                        case "email":
                            dInfo.Email = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "declension_id":
                            dInfo.DeclensionId = reader.IsDBNull(i) ? Guid.Empty : reader.GetGuid(i);
                            break;

                        case "passport_series":
                            ((PersonInfo)dInfo).Passport.Serial = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "passport_number":
                            ((PersonInfo)dInfo).Passport.Number = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "passport_given":
                            ((PersonInfo)dInfo).Passport.GivenBy = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "passport_date":
                            ((PersonInfo)dInfo).Passport.GivenDate = reader.IsDBNull(i) ? (DateTime?)null : reader.GetDateTime(i);
                            break;
                        case "passport_code":
                            ((PersonInfo)dInfo).Passport.GivenCode = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "date_birth":
                            ((PersonInfo)dInfo).Passport.BirthDate = reader.IsDBNull(i) ? (DateTime?)null : reader.GetDateTime(i);
                            break;
                        case "place_birth":
                            ((PersonInfo)dInfo).Passport.BirthPlace = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        
                        //Юридический адрес
                        case "post_index":
                            dInfo.JuridicalAddress.индекс = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "id_region":
                            // The region id is stored in the database as an integer and kept in
                            // the model as text; NULL gives "".
                            dInfo.JuridicalAddress.субъект.id = reader.IsDBNull(i) ? string.Empty : reader.GetInt32(i).ToString();
                            break;
                        case "region1":
                            dInfo.JuridicalAddress.субъект.text = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "city":
                            // This query supplies no city or street id, so the id is set to "0"
                            // and only the text comes from the row.
                            dInfo.JuridicalAddress.город.id = "0";
                            dInfo.JuridicalAddress.город.text = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "a_address":
                            dInfo.JuridicalAddress.улица.id = "0";
                            dInfo.JuridicalAddress.улица.text = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;

                        //Почтовый адрес
                        case "post_index2":
                            dInfo.PostAddress.индекс = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "id_region_fact":
                            dInfo.PostAddress.субъект.id = reader.IsDBNull(i) ? string.Empty : reader.GetInt32(i).ToString();
                            break;
                        case "region2":
                            dInfo.PostAddress.субъект.text = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "city2":
                            // Same fixed "0" id as for the juridical address.
                            dInfo.PostAddress.город.id = "0";
                            dInfo.PostAddress.город.text = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "a_address2":
                            dInfo.PostAddress.улица.id = "0";
                            dInfo.PostAddress.улица.text = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;

                        //Основной счет
                        case "account":
                            // These four columns fill MainAccount, which is a separate object from
                            // AccountRequisitesInfo.
                            dInfo.MainAccount.СurrentAccount = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "bank_bik":
                            dInfo.MainAccount.BIK = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "bank_correspondentAccount":
                            dInfo.MainAccount.CorrespondentAccount = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "bank_name":
                            dInfo.MainAccount.BankName = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;

                        //Предыдущий паспорт и ФИО
                        case "previous_passport_info":
                            // The column holds a JSON array of previous passports, and only its
                            // first element is used.
                            var prevPassportJson = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            if (!String.IsNullOrEmpty(prevPassportJson))
                            {
                                var passports =
                                    JsonConvert.DeserializeObject<DebtorPreviousPassport[]>(prevPassportJson);
                                // Inside the switch, continue moves on to the next column, just as
                                // break would. An empty array leaves PrevPassport untouched.
                                if (passports.Length == 0) continue;

                                var previousPassport = passports.FirstOrDefault();
                                dInfo.PrevPassport.Number = previousPassport.PassportNumber;
                                dInfo.PrevPassport.Serial = previousPassport.PassportSerial;
                                dInfo.PrevPassport.GivenBy = previousPassport.IssuedBy;
                                dInfo.PrevPassport.GivenCode = previousPassport.PassportCode;

                                // Dates in the JSON are "dd.MM.yyyy" strings, for example
                                // "05.03.2010". An empty or unparseable value silently leaves the
                                // date unset.
                                if (!String.IsNullOrEmpty(previousPassport.PassportDate))
                                {
                                    DateTime d;
                                    if (DateTime.TryParseExact(previousPassport.PassportDate, "dd.MM.yyyy",
                                        new CultureInfo("ru-RU"), DateTimeStyles.None, out d))
                                        dInfo.PrevPassport.GivenDate = d;
                                }

                                if (!String.IsNullOrEmpty(previousPassport.BirthDate))
                                {
                                    DateTime d;
                                    if (DateTime.TryParseExact(previousPassport.BirthDate, "dd.MM.yyyy",
                                        new CultureInfo("ru-RU"), DateTimeStyles.None, out d))
                                        dInfo.PrevPassport.BirthDate = d;
                                }
                            }

                            break;

                        // PrevFIOs is replaced only when the column holds non-empty JSON;
                        // otherwise the model's own value stays.
                        case "previous_fio_list":
                            if (!reader.IsDBNull(i))
                            {
                                var prevFios = reader.GetString(i);
                                if (!string.IsNullOrEmpty(prevFios))
                                    dInfo.PrevFIOs = JsonConvert.DeserializeObject<DebtorFIO[]>(prevFios);
                            }

                            break;

                        // Stored as formatted text rather than as a DateTime; the '.' in the
                        // format is literal, so a date gives, for example, "05.03.2010".
                        case "date_death":
                            dInfo.DeceasedInfo.DateOfDeath =
                                reader.IsDBNull(i) ? string.Empty : reader.GetDateTime(i).ToString("dd.MM.yyyy");
                            break;
                        case "deceased_info_series":
                            dInfo.DeceasedInfo.CertificateSeries =
                                reader.IsDBNull(i) ? String.Empty : reader.GetString(i);
                            break;

                        case "deceased_info_number":
                            dInfo.DeceasedInfo.CertificateNumber =
                                reader.IsDBNull(i) ? String.Empty : reader.GetString(i);
                            break;

                        case "deceased_info_given_date":
                            dInfo.DeceasedInfo.CertificateGivenDate =
                                reader.IsDBNull(i) ? String.Empty : reader.GetDateTime(i).ToString("dd.MM.yyyy");
                            break;

                        case "deregistred":
                            dInfo.DeceasedInfo.Deregistred = !reader.IsDBNull(i) && reader.GetBoolean(i);
                            break;

                        //Физическая модель
                        case "json":
                            // The physical model is deserialized from the row's JSON text. A
                            // malformed document throws, and the error is wrapped below with the
                            // column name.
                            if (!reader.IsDBNull(i))
                            {
                                var physModelStr = reader.GetString(i);
                                if (!string.IsNullOrEmpty(physModelStr))
                                    dInfo.PhysicalModel = JsonConvert.DeserializeObject<DebtorPhysicalModel>(physModelStr);
                            }

                            break;

                        default:
                            break;
                    }
                }
                catch (Exception exc)
                {
                    // Wraps every failure, including JSON errors, with the column name; processing
                    // stops at the first bad column.
                    throw new Exception($"Ошибка при обработке поля \"{fName}\": {exc.Message}", exc);
                }
            }

            return dInfo;
        }

        /// <summary>
        /// A stored declension id takes priority and is looked up twice, with false for the full
        /// forms and true for the short forms. Without an id, the forms are computed from the name
        /// text.
        /// </summary>
        internal static void FillDebtorDeclension(this DebtorInfoDBModel dInfo, IDecliner<Declension<string>> decliner)
        {
            if (dInfo.DeclensionId != Guid.Empty)
            {
                ((PersonInfo)dInfo).FullNames = decliner.GetDeclension(dInfo.DeclensionId, false);
                ((PersonInfo)dInfo).ShortNames = decliner.GetDeclension(dInfo.DeclensionId, true);
            }
            else
            {
                // A person's full and short forms both come from FullName, differing only in the
                // second argument, with the negated Sex flag passed on. An organization declines
                // FullName for the full forms and ShortName for the short ones.
                if (dInfo.IsPerson)
                {
                    ((PersonInfo)dInfo).FullNames = decliner.GetDeclension(dInfo.FullName, false, true, !((PersonInfo)dInfo).Sex, false);
                    ((PersonInfo)dInfo).ShortNames = decliner.GetDeclension(dInfo.FullName, true, true, !((PersonInfo)dInfo).Sex, false);
                }
                else
                {
                    ((PersonInfo)dInfo).FullNames = decliner.GetDeclension(dInfo.FullName, false, true, false, false);
                    ((PersonInfo)dInfo).ShortNames = decliner.GetDeclension(dInfo.ShortName, false, true, false, false);
                }
            }
        }

        /// <summary>
        /// Добавление в модель информации о предыдущих ФИО
        /// </summary>
        internal static void AddPrevFIOFormulations(this DebtorInfoDBModel dInfo)
        {
            // Organizations get no formulations; the four formulation fields keep their existing
            // values.
            if (!dInfo.IsPerson)
                return;

            //Учтем, что в БД будет основное ФИО. И себя надо удалить из списка ранее присвоенных ФИО
            dInfo.PrevFIOs = Distinct(dInfo.LastName, dInfo.FirstName, dInfo.MiddleName, dInfo.PrevFIOs);
            // If the only stored name was the current one, nothing is left, and the formulations
            // stay unset.
            if (dInfo.PrevFIOs.Length == 0)
                return;

            //Если у старых ФИО нет имя, то используем текущее 
            FillNamesByNewest(dInfo.FirstName, dInfo.MiddleName, dInfo.PrevFIOs);

            //Установим формулировку
            var prevFiosTitleFormulationPrefix = (dInfo.PrevFIOs.Length > 1 ? "ранее присвоенные ФИО" : "ранее присвоенное ФИО");
            // The singular or plural title depends on whether more than one previous name remains.
            var prevFiosTitleFormulation = prevFiosTitleFormulationPrefix;
            // Entries are joined with "," and no space, each through DebtorFIO.ToString.
            var prevFiosFormulation = String.Join(",", dInfo.PrevFIOs.Select(t => t.ToString()));

            // The full variants always list whole names, for example "ранее присвоенное ФИО - "
            // followed by one name. The short variant keeps only the list, without the title.
            dInfo.FullPrevFioFormulation = $"{prevFiosTitleFormulation} - {prevFiosFormulation}";
            dInfo.FullShortPrevFioFormulation = prevFiosFormulation;

            // This runs after FillNamesByNewest, so entries that had blank first or middle names
            // already carry inherited values.
            var isDiff = CheckIsDiffFirstOrMiddleNames(dInfo.FirstName, dInfo.MiddleName, dInfo.PrevFIOs);
            // When every previous entry has the current first and middle names, only the surnames
            // changed. Then the title switches to surnames and the list keeps just Lastname, for
            // example one entry whose surname alone differs gives "ранее присвоенная фамилия - "
            // followed by that surname.
            if (!isDiff)
            {
                prevFiosTitleFormulation = (dInfo.PrevFIOs.Length > 1
                    ? "ранее присвоенные фамилии"
                    : "ранее присвоенная фамилия");
                prevFiosFormulation = String.Join(",", dInfo.PrevFIOs.Select(t => t.Lastname));
            }

            dInfo.PrevFioFormulation = $"{prevFiosTitleFormulation} - {prevFiosFormulation}";
            dInfo.ShortPrevFioFormulation = prevFiosFormulation;
        }

        /// <summary>
        /// Удаляем из предыдущих ФИО текущее.
        /// </summary>
        internal static DebtorFIO[] Distinct(string lastName, string firstName, string middleName, DebtorFIO[] prevFIOs)
        {
            // Distinct() relies on DebtorFIO's own equality. An entry is then dropped only when
            // surname, first name and middle name all match the current ones after trimming, with
            // a missing previous first or middle name treated as "". Differing in any one part
            // keeps the entry.
            var newPrevFios = prevFIOs.Distinct()
                .Where(t => (t.Lastname.Trim() != lastName.Trim()) || ((t.Firstname ?? string.Empty).Trim() != firstName.Trim()) || ( (t.Middlename ?? string.Empty).Trim() != middleName.Trim())).ToArray();
            return newPrevFios;
        }

        /// <summary>
        /// Walks the entries in array order and edits them in place, carrying a first and middle
        /// name forward. A blank entry takes the carried value, and a differing non-blank value
        /// becomes the new carried value. Example: current first name Y and entries with first
        /// names "", Z, "" end up as Y, Z, Z.
        /// </summary>
        internal static void FillNamesByNewest(string currentFirstName, string currentMiddleName,
            DebtorFIO[] prevFIOs)
        {
            foreach (var pF in prevFIOs)
            {
                if (String.IsNullOrEmpty(pF.Firstname))
                    pF.Firstname = currentFirstName;
                if (pF.Firstname != currentFirstName)
                    currentFirstName = pF.Firstname;

                if (String.IsNullOrEmpty(pF.Middlename))
                    pF.Middlename = currentMiddleName;
                if (pF.Middlename != currentMiddleName) currentMiddleName = pF.Middlename;
            }
        }

        internal static bool CheckIsDiffFirstOrMiddleNames(string firstName, string middleName, DebtorFIO[] prevFios)
        {
            // Compares exactly, without the trimming Distinct uses; one differing entry is enough
            // to return true.
            return prevFios.Any(t => (t.Firstname != firstName) || (t.Middlename != middleName));
        }
    }
}
