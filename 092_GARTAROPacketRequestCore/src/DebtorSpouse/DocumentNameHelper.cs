/*
 * Builds the names used when packet request documents are saved and mailed, and keeps saved file
 * names from colliding. GetDocFileNameToContent turns requests into a map from file name to full
 * HTML, either one combined packet or one file per request. It names each entry through
 * GetDocFileName and places it with AddInfoToDictionary, which appends or bumps a numeric suffix
 * until the name is free both in the map and on disk. Person wording comes from an AboutWhoRequest
 * summary, and mail-out titles come from GetMailOutName.
 */
using OBVEVO.Domain.PacketRequest;
using OBVEVO.Domain.SaveToPathDocument;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace GARTARO.PacketRequest.Core.DebtorSpouse
{
    static class DocumentNameHelper
    {
        private const string DATE_FORMAT = "ddMMyyyy";
        private const string FOLDER_REQUEST_FORMAT = "Запросы_в_гос_органы_{0}";

        internal static void PrepareFolderPath(SaveToPathInfo saveToPathInfo)
        {
            // A null SaveToPathInfo, or a null or empty path, stops saving with
            // ArgumentNullException.
            if (string.IsNullOrEmpty(saveToPathInfo?.PathToSave))
                throw new ArgumentNullException("Параметр путь до папки ФХ не может быть пустым!");

            saveToPathInfo.PathToSave = saveToPathInfo.PathToSave.Replace("/", @"\").Trim();
        }

        internal static Dictionary<string, string> GetDocFileNameToContent(
            DebtorInfo debtor,
            RequestInfo[] requestsInfoArray,
            SaveToPathInfo saveToPathInfo,
            string shortProcedureName,
            string headerForWord,
            string styles)
        {
            var fileDocNameContentDictionary = new Dictionary<string, string>();

            // SaveAsOne gives one file whose people summary merges every request and whose name
            // uses the packet predicate. Otherwise each request gets its own file, its own summary
            // and a request-specific predicate.
            if (saveToPathInfo.SaveAsOne)
            {

                var aboutWhoRequest = AboutWhoRequestHelper.GetAboutWhoAllRequests(requestsInfoArray);
                var stringResult = DocumentContentHelper.GenerateManyAsOne(requestsInfoArray.Select(t => t.Document), headerForWord, styles);
                var fileName = GetDocFileName(debtor, aboutWhoRequest, shortProcedureName);
                fileDocNameContentDictionary.AddInfoToDictionary(fileName, stringResult, saveToPathInfo);
            }
            else
            {
                foreach (var requestInfo in requestsInfoArray)
                {
                    var aboutWhoRequest = AboutWhoRequestHelper.GetAboutWhoRequest(requestInfo);

                    var stringResult = DocumentContentHelper.GenerateDocument(requestInfo.Document, headerForWord, styles);
                    var fileName = GetDocFileName(debtor, aboutWhoRequest, shortProcedureName, false, requestInfo);
                    fileDocNameContentDictionary.AddInfoToDictionary(fileName, stringResult, saveToPathInfo);
                }
            }
            return fileDocNameContentDictionary;
        }

        internal static string GetShortProcedureName(ManagerProcedureInfo managerProcedureInfo)
        {
            if (managerProcedureInfo == null)
                return null;

            // Takes the uppercased first letter of each space-separated word of the nominative
            // procedure type; for example, "конкурсное производство" gives "КП".
            var shortNameArray = managerProcedureInfo.ProcedureTypeDeclension.Nominative.Split(' ').Select(t => $"{t[0].ToString().ToUpper()}");
            return string.Concat(shortNameArray);
        }

        internal static Dictionary<string, string> AddInfoToDictionary(
            this Dictionary<string, string> fileDocNameContentDictionary,
            string fileName,
            string content,
            SaveToPathInfo saveToPathInfo)
        {
            int suffix = 0;
            // A name is bumped while it is already a key, or while a file with that name and
            // extension already exists in the target folder, so saving does not overwrite earlier
            // files.
            while (fileDocNameContentDictionary.ContainsKey(fileName) || File.Exists(GetResultPath(fileName, saveToPathInfo)))
                fileName = IterateFileNameSuffix(fileName, ref suffix);

            fileDocNameContentDictionary.Add(fileName, content);
            return fileDocNameContentDictionary;
        }

        /// <summary>
        /// This runs the same collision loop without the disk check, for callers that only need
        /// names unique within the map.
        /// </summary>
        internal static Dictionary<string, string> AddInfoToDictionary(
            this Dictionary<string, string> fileDocNameContentDictionary,
            string fileName,
            string content)
        {
            int suffix = 0;
            while (fileDocNameContentDictionary.ContainsKey(fileName))
                fileName = IterateFileNameSuffix(fileName, ref suffix);

            fileDocNameContentDictionary.Add(fileName, content);
            return fileDocNameContentDictionary;
        }

        /// <summary>
        /// Trailing digits after the last underscore count as an existing counter unless they equal
        /// today's ddMMyyyy stamp, which every generated name ends with. Trace: a fresh name ending
        /// in today's stamp gets "_1". On the next pass "1" is a counter and suffix is already 1,
        /// so it becomes "_2". A name such as "x_7" with suffix 0 first loads 7, then becomes
        /// "x_8".
        /// </summary>
        internal static string IterateFileNameSuffix(string fileName, ref int suffix)
        {
            var regex = new Regex(@"(?<=_)\d*$");
            if (regex.IsMatch(fileName) && regex.Match(fileName).Value != DateTime.Now.ToString(DATE_FORMAT))
            {
                if (suffix == 0)
                    suffix = Convert.ToInt32(regex.Match(fileName).Value);

                fileName = regex.Replace(fileName, (++suffix).ToString());
            }
            else
            {
                fileName = fileName + string.Format("_{0}", ++suffix);
            }
            return fileName;
        }

        internal static string GetResultPath(string fileName, SaveToPathInfo saveToPathInfo)
        {
            // The extension is lowercased and given a leading dot if it lacks one, so "PDF" and
            // ".pdf" both give name.pdf.
            string extension = saveToPathInfo.Extension.ToLower();
            string resultFileName = fileName + (extension.StartsWith(".") ? extension : "." + extension);
            return Path.Combine(saveToPathInfo.PathToSave, resultFileName);
        }

        internal static string GetDocFileName(
            DebtorInfo debtorInfo,
            AboutWhoRequest aboutWhoRequest,
            string shortProcedureName,
            bool isPacketPredicate = true,
            RequestInfo requestInfo = null)
        {
            // The packet predicate is used unless a single-request name is asked for and a request
            // is supplied.
            var predicate = isPacketPredicate || requestInfo == null
                ? GetPredicateForPacket()
                : GetPredicateForSingle(requestInfo); ;

            var personPart = GetPersonPartFileName(aboutWhoRequest);
            var debtorPart = GetDebtorPart(debtorInfo);

            return GetDocFileName(predicate, personPart, shortProcedureName, debtorPart);
        }

        internal static string GetDocFileName(
            string predicate,
            string personPart,
            string shortProcedureName,
            string debtorPart,
            DateTime? dateTime = null)
        {
            // Parts are joined by underscores in this order: predicate, people, procedure, debtor,
            // date. Null or empty parts are dropped, but the date is always added, for example
            // Пакет_запросов_должник_супруга_КП_<debtor part>_<ddMMyyyy>.
            var nameElementList = new List<string>() { predicate };

            if (!string.IsNullOrEmpty(personPart))
                nameElementList.Add(personPart.Trim());

            if (!string.IsNullOrEmpty(shortProcedureName))
                nameElementList.Add(shortProcedureName);

            if (!string.IsNullOrEmpty(debtorPart))
                nameElementList.Add(debtorPart.Trim());

            DateTime dateTimeForDocname = dateTime ?? DateTime.Now;

            nameElementList.Add(dateTimeForDocname.ToString(DATE_FORMAT));
            return string.Join("_", nameElementList);
        }

        internal static string GetPersonPartFileName(AboutWhoRequest aboutWhoRequest)
        {
            // Requests without any spouse get no people part at all, so a debtor-only name carries
            // no person word.
            if (!aboutWhoRequest.HasSpouse)
                return null;

            var resultListPersons = new List<string>();

            if (aboutWhoRequest.HasDebtor)
                resultListPersons.Add("должник");

            if (aboutWhoRequest.HasSpouse)
            {
                // Several spouses collapse into one plural word. Otherwise the current and former
                // words take their gender from FirstSpouse, where Sex true selects the masculine
                // form.
                if (aboutWhoRequest.HasManySpouses)
                    resultListPersons.Add("супруги");
                else
                {
                    if (aboutWhoRequest.HasCurrentSpouse)
                        resultListPersons.Add(aboutWhoRequest.FirstSpouse.Sex ? "супруг" : "супруга");

                    if (aboutWhoRequest.HasExSpouse)
                        resultListPersons.Add(aboutWhoRequest.FirstSpouse.Sex ? "бывший супруг" : "бывшая супруга");
                }
            }

            return string.Join("_", resultListPersons);
        }

        internal static string GetPredicateForSingle(RequestInfo requestInfo)
        {
            switch (requestInfo.Type)
            {
                case "debtor":
                    return "Должнику";
                case "leader":
                    return "Руководителю";
                case "depositary":
                    return "Депозитарию";
                case "securities":
                    return "Регистратору_ценных_бумаг";
                case "employer":
                    return "Работодателю";
                default:
                    // Unknown types use "в_" plus the request name, with spaces turned into
                    // underscores and double quotes removed.
                    return ("в_" + requestInfo.Name.Trim().Replace(" ", "_")).Replace("\"", "");
            }
        }

        internal static string GetPredicateForPacket()
        {
            return "Пакет_запросов";
        }

        internal static string GetPersonPart(PersonInfo personInfo)
        {
            // Dots are removed before spaces become underscores, so a short name like "X Y.Z."
            // becomes "X_YZ".
            return personInfo.ShortNames.Nominative.Replace(".", "").Replace(" ", "_");
        }

        internal static string GetDebtorPart(DebtorInfo debtorInfo)
        {
            return GetPersonPart(debtorInfo);
        }

        /// <summary>
        /// A null debtor yields the folder prefix with nothing after it.
        /// </summary>
        internal static string GetRequestFolderName(this DebtorInfo debtorInfo)
            => string.Format(
                FOLDER_REQUEST_FORMAT,
                debtorInfo?.ShortNames.Nominative.Replace(" ", "_").Replace(".", string.Empty) ?? string.Empty);
        internal static string GetMailOutName(this RequestInfo requestInfo, AboutWhoRequest aboutWhoRequest = null)
        {
            string resultFileName = string.Empty;

            // Without a summary from the caller, one is computed from this request alone.
            if (aboutWhoRequest == null)
                aboutWhoRequest = AboutWhoRequestHelper.GetAboutWhoRequest(requestInfo);

            switch (requestInfo.Type)
            {
                case "rosvardia":
                    resultFileName = "Запрос в Росгвардию";
                    break;
                case "egrn":
                case "egrn_full":
                    resultFileName = "Запрос в ЕГРН";
                    break;
                case "debtor":
                    // A debtor request returns its title directly, with none of the people wording
                    // appended.
                    return "Запрос должнику";
                default:
                    resultFileName = requestInfo.Predicate + requestInfo.Name;
                    break;
            }

            // Trace for a request with the debtor, a current spouse and one former spouse, where
            // FirstSpouse.Sex is false: " по", " должнику", ",", " супруге", " и", " бывшей
            // супруге". With no debtor, " должника" closes the phrase, as in " по супруге
            // должника".
            resultFileName += " по";

            if (aboutWhoRequest.HasDebtor)
                resultFileName += " должнику";

            if (aboutWhoRequest.HasSpouse)
            {
                if (aboutWhoRequest.HasDebtor)
                {
                    if (aboutWhoRequest.HasCurrentSpouse && aboutWhoRequest.HasExSpouse)
                        resultFileName += ",";
                    else
                        resultFileName += " и";
                }

                if (aboutWhoRequest.HasCurrentSpouse)
                {
                    resultFileName += aboutWhoRequest.FirstSpouse.Sex ? " супругу" : " супруге";
                    if (aboutWhoRequest.HasExSpouse)
                        resultFileName += " и";
                }

                if (aboutWhoRequest.HasExSpouse)
                {
                    if (aboutWhoRequest.HasMoreThenOneExSpouse)
                        resultFileName += " бывшим супругам";
                    else
                        resultFileName += aboutWhoRequest.FirstSpouse.Sex ? " бывшему супругу" : " бывшей супруге";
                }

                if (!aboutWhoRequest.HasDebtor)
                    resultFileName += " должника";
            }

            return resultFileName;
        }
    }
}
