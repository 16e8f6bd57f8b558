/*
 * Builds Russian file, archive, folder and mail-out names for generated request documents about a
 * debtor, and pairs file names with the generated document content. A file name is joined with
 * underscores from a predicate, an optional part naming third persons, the short procedure name,
 * the debtor's short name and a date. Name clashes are settled by adding or raising a numeric
 * suffix. That check runs against the dictionary being filled and, when a SaveToPathInfo is given,
 * against files already in its folder. PrepareFolderPath normalises the folder that GetResultPath
 * later combines with each name, and DateTimeNow supplies every date stamp.
 */
using OBVEVO.Domain.PacketRequest;
using OBVEVO.Domain.SaveToPathDocument;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace GARTARO.PacketRequest.Core.UnionPacketRequest
{
    internal static class DocumentNameHelper
    {
        private const string DATE_FORMAT = "ddMMyyyy";
        private const string DATE_TIME_FORMAT = "ddMMyyyyHHmmss";
        private const string FOLDER_REQUEST_FORMAT = "Запросы_в_гос_органы_{0}";
        private const string FOLDER_BANK_FORMAT = "Запросы_в_банк_{0}";
        /// <summary>
        /// Set once when the class is first used and never refreshed here, so every date in every
        /// name shares that moment unless the property is reassigned.
        /// </summary>
        internal static DateTime DateTimeNow { get; set; } = DateTime.Now;

        internal static void PrepareFolderPath(SaveToPathInfo saveToPathInfo)
        {
            if (string.IsNullOrEmpty(saveToPathInfo?.PathToSave))
                throw new ArgumentNullException("Параметр путь до папки ФХ не может быть пустым!");
            // Turns forward slashes into backslashes and trims, so Path.Combine in GetResultPath
            // gets a Windows-style folder.
            saveToPathInfo.PathToSave = saveToPathInfo.PathToSave.Replace("/", "\\").Trim();
        }

        internal static Dictionary<string, string> GetDocFileNameToContent(this DebtorInfo debtor, RequestInfo[] requestsInfoArray, SaveToPathInfo saveToPathInfo, string shortProcedureName, string headerForWord, string styles)
        {
            var fileDocNameContentDictionary = new Dictionary<string, string>();

            // SaveAsOne merges every request into one document under one name; otherwise each
            // request gets its own document and name.
            if (saveToPathInfo.SaveAsOne)
            {
                var aboutWhoRequest = AboutWhoRequestHelper.GetAboutWhoAllRequests(requestsInfoArray);
                var content = DocumentContentHelper.GenerateManyAsOne(requestsInfoArray.Select(t => t.Document), headerForWord, styles);

                string fileName = GetDocFileName(debtor, aboutWhoRequest, shortProcedureName);

                // When all requests share one type, the first request is passed so that an
                // "unknownAccounts" packet is named "Запросы_в_банки". An empty array also passes
                // All and yields a null request, which keeps the plain "Запросы" predicate.
                if (requestsInfoArray.All(t => t.Type == requestsInfoArray.FirstOrDefault()?.Type))
                    fileName = GetDocFileName(debtor, aboutWhoRequest, shortProcedureName, true, requestsInfoArray.FirstOrDefault());
                else
                    fileName = GetDocFileName(debtor, aboutWhoRequest, shortProcedureName);

                AddInfoToDictionary(fileDocNameContentDictionary, fileName, content, saveToPathInfo);
            }
            else
            {
                foreach (var requestInfo in requestsInfoArray)
                {
                    var aboutWhoRequest = AboutWhoRequestHelper.GetAboutWhoRequest(requestInfo);
                    var content = DocumentContentHelper.GenerateDocument(requestInfo.Document, headerForWord, styles);
                    var fileName = GetDocFileName(debtor, aboutWhoRequest, shortProcedureName, false, requestInfo);

                    AddInfoToDictionary(fileDocNameContentDictionary, fileName, content, saveToPathInfo);
                }
            }

            return fileDocNameContentDictionary;
        }

        /// <summary>
        /// Zip entries are named only by predicate and debtor, with no date. Clashes are still
        /// checked against the dictionary and the target folder.
        /// </summary>
        internal static Dictionary<string, string> GetDocFileNameToContentForZip(DebtorInfo debtor, RequestInfo[] requestsInfoArray, SaveToPathInfo saveToPathInfo, string shortProcedureName, string headerForWord, string styles)
        {
            var fileDocNameContentDictionary = new Dictionary<string, string>();

            foreach (var requestInfo in requestsInfoArray)
            {
                var content = DocumentContentHelper.GenerateDocument(requestInfo.Document, headerForWord, styles);
                var fileName = GetDocFileNameForZip(debtor, requestInfo);

                AddInfoToDictionary(fileDocNameContentDictionary, fileName, content, saveToPathInfo);
            }

            return fileDocNameContentDictionary;
        }

        internal static string GetShortProcedureName(this ManagerProcedureInfo managerProcedureInfo)
        {
            if (managerProcedureInfo == null)
                return null;

            // Takes the upper-cased first letter of each space-separated word, so a two-word
            // nominative procedure type gives a two-letter abbreviation. A null procedure gives
            // null, which GetDocFileName simply leaves out.
            var shortProcedureName = managerProcedureInfo.ProcedureTypeDeclension.Nominative
                .Split(' ')
                .Select(t => t[0].ToString().ToUpper());

            return string.Concat(shortProcedureName);
        }

        internal static Dictionary<string, string> AddInfoToDictionary(this Dictionary<string, string> fileDocNameContentDictionary, string fileName, string content, SaveToPathInfo saveToPathInfo)
        {
            var suffix = 0;
            // The name is bumped while it is already a key or while a file with the configured
            // extension already exists in the target folder. The returned name is therefore free
            // in both places at the time of the check.
            while (fileDocNameContentDictionary.ContainsKey(fileName) || File.Exists(GetResultPath(fileName, saveToPathInfo)))
                fileName = IterateFileNameSuffix(fileName, ref suffix);

            fileDocNameContentDictionary.Add(fileName, content);

            return fileDocNameContentDictionary;
        }

        internal static Dictionary<string, string> AddInfoToDictionary(this Dictionary<string, string> fileDocNameContentDictionary, string fileName, string content)
        {
            var suffix = 0;
            // Same as the overload above, but only clashes within the dictionary are checked; the
            // disk is not consulted.
            while (fileDocNameContentDictionary.ContainsKey(fileName))
                fileName = IterateFileNameSuffix(fileName, ref suffix);

            fileDocNameContentDictionary.Add(fileName, content);

            return fileDocNameContentDictionary;
        }

        /// <summary>
        /// Генерит следующий номер в имени файла
        /// </summary>
        internal static string IterateFileNameSuffix(string fileName, ref int suffix)
        {
            // Matches the digits after the last underscore at the end of the name. A trailing date
            // is one such match.
            var regex = new Regex(@"(?<=_)\d*$");

            // A trailing stamp equal to today's date is not a counter, so "_1" is appended after
            // it instead. For example, with DateTimeNow on 15.03.2024,
            // "Запросы_Иванов_И_И_15032024" becomes "Запросы_Иванов_И_И_15032024_1".
            if (regex.IsMatch(fileName) && regex.Match(fileName).Value != DateTimeNow.ToString(DATE_FORMAT))
            {
                // On the first bump of a name that already ends in a counter, counting starts from
                // that number. "Акт_3" becomes "Акт_4", and later calls keep raising the shared
                // ref suffix.
                if (suffix == 0)
                    suffix = Convert.ToInt32(regex.Match(fileName).Value);

                fileName = regex.Replace(fileName, (++suffix).ToString());
            }
            else
                fileName += string.Format("_{0}", ++suffix);

            return fileName;
        }

        internal static string GetResultPath(string fileName, SaveToPathInfo saveToPathInfo)
        {
            // ChangeExtension replaces any text after the last dot and adds the dot if needed. The
            // extension from SaveToPathInfo is lower-cased first.
            var fileNameWithExtension = Path.ChangeExtension(fileName, saveToPathInfo.Extension.ToLower());

            return Path.Combine(saveToPathInfo.PathToSave, fileNameWithExtension);
        }

        internal static string GetDocFileName(DebtorInfo debtorInfo, AboutWhoRequest aboutWhoRequest, string shortProcedureName, bool isPacketPredicate = true, RequestInfo requestInfo = null)
        {
            // A single-request predicate is used only when packet naming is off and a request is
            // given; all other cases fall back to "Запросы".
            var predicate = !isPacketPredicate && requestInfo != null
                ? GetPredicateForSingle(requestInfo)
                : GetPredicateForPacket();

            if (isPacketPredicate && requestInfo != null && requestInfo.Type == "unknownAccounts")
                predicate = predicate + "_в_банки";

            var personPart = GetPersonPartFileName(aboutWhoRequest);
            var debtorPart = GetDebtorPart(debtorInfo);

            return GetDocFileName(predicate, debtorPart, personPart, shortProcedureName);
        }

        internal static string GetDocFileNameForZip(this DebtorInfo debtorInfo, RequestInfo requestInfo)
        {
            var predicate = GetPredicateForSingle(requestInfo);
            var debtorPart = GetDebtorPart(debtorInfo);

            // withTime is false, so no date is appended.
            return GetDocFileName(predicate, debtorPart, withTime: false);
        }

        internal static string GetArchiveName(DebtorInfo debtorInfo, RequestInfo[] requestsInfoArray, string shortProcedureName)
        {
            var aboutWhoRequest = AboutWhoRequestHelper.GetAboutWhoAllRequests(requestsInfoArray);
            var predicate = "Запросы";
            var archiveName = new List<string> { predicate };

            var personPart = GetPersonPartFileName(aboutWhoRequest);
            if (!string.IsNullOrEmpty(personPart))
                archiveName.Add(personPart.Trim());

            if (!string.IsNullOrEmpty(shortProcedureName))
                archiveName.Add(shortProcedureName);

            var debtorPart = GetDebtorPart(debtorInfo);
            if (!string.IsNullOrEmpty(debtorPart))
                archiveName.Add(debtorPart.Trim());

            // The archive stamp includes hours, minutes and seconds, unlike the day-only stamp on
            // document names.
            var dateNow = DateTimeNow.ToString(DATE_TIME_FORMAT);
            if (!string.IsNullOrEmpty(dateNow))
                archiveName.Add(dateNow.Trim());

            return string.Join("_", archiveName);
        }

        /// <summary>
        /// Генерит имя файла из двух (или трех частей)
        /// </summary>
        internal static string GetDocFileName(string predicate, string debtorPart, string personPart = null, string shortProcedureName = null, DateTime? dateTime = null, bool withTime = true)
        {
            // The parts are always joined in the same order: predicate, persons, procedure,
            // debtor, date. For example, "Должнику" with procedure "РД", debtor "Иванов_И_И" and
            // date 15032024 gives "Должнику_РД_Иванов_И_И_15032024".
            var fileName = new List<string> { predicate };

            if (!string.IsNullOrEmpty(personPart))
                fileName.Add(personPart.Trim());

            if (!string.IsNullOrEmpty(shortProcedureName))
                fileName.Add(shortProcedureName);

            if (!string.IsNullOrEmpty(debtorPart))
                fileName.Add(debtorPart.Trim());

            if (withTime)
            {
                // An explicit dateTime overrides the shared DateTimeNow; only the date is written,
                // with no time.
                var now = dateTime.HasValue ? dateTime.Value : DateTimeNow;
                fileName.Add(now.ToString(DATE_FORMAT));
            }

            return string.Join("_", fileName);
        }

        /// <summary>
        /// Генерит имя запроса "об этом_где_указаны_третьи_лица"
        /// </summary>
        internal static string GetPersonPartFileName(AboutWhoRequest aboutWhoRequest)
        {
            // A request about the debtor alone gets no person part, so the name carries no
            // "должник" segment.
            if (!aboutWhoRequest.HasSpouse && !aboutWhoRequest.HasChild)
                return null;

            var personPart = new List<string>();
            if (aboutWhoRequest.HasDebtor)
                personPart.Add("должник");

            if (aboutWhoRequest.HasSpouse)
            {
                // Several spouses collapse into "супруги". Otherwise the current and former spouse
                // words are both chosen by FirstSpouse.Sex, with true giving the masculine form.
                // Words such as "бывший супруг" keep their inner space.
                if (aboutWhoRequest.HasManySpouses)
                    personPart.Add("супруги");
                else
                {
                    if (aboutWhoRequest.HasCurrentSpouse)
                        personPart.Add(aboutWhoRequest.FirstSpouse.Sex ? "супруг" : "супруга");

                    if (aboutWhoRequest.HasExSpouse)
                        personPart.Add(aboutWhoRequest.FirstSpouse.Sex ? "бывший супруг" : "бывшая супруга");
                }
            }

            if (aboutWhoRequest.HasChild)
                personPart.Add(aboutWhoRequest.MoreThenOneChild ? "дети" : "ребенок");

            // For example, debtor, current wife and one child give "должник_супруга_ребенок".
            return string.Join("_", personPart);
        }

        /// <summary>
        /// Предикат для одного запроса (боевой)
        /// </summary>
        internal static string GetPredicateForSingle(this RequestInfo requestInfo)
        {
            // Known request types map to fixed addressee words. Any other type uses the request's
            // own Name, prefixed with "в_" and sanitised into a file-name fragment.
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
                case "commersant":
                    return "в_Коммерсантъ";
                default:
                    return RemoveInvalidChars("в_" + requestInfo.Name);
            }
        }

        internal static string RemoveInvalidChars(string name)
        {
            if (string.IsNullOrEmpty(name))
                return string.Empty;

            // Strips every character the platform forbids in file names. The set is escaped so
            // that it can be placed inside a regex character class.
            var invalidChars = Path.GetInvalidFileNameChars();
            var invalidReStr = $@"[{Regex.Escape(new string(invalidChars))}]";
            name = Regex.Replace(name, invalidReStr, string.Empty);
            name = name.Trim();

            // Spaces, commas and dots become single underscores, and quotes and guillemets are
            // dropped. For example, "в_Управление «Север», г. Омск" becomes
            // "в_Управление_Север_г_Омск".
            var nameItems = name.Split(new[] { " ", ",", "." }, StringSplitOptions.RemoveEmptyEntries);
            name = string.Join("_", nameItems);
            name = name.Replace("\"", "");
            name = name.Replace("«", "");
            name = name.Replace("»", "");

            return name;
        }

        internal static string GetPredicateForPacket() => "Запросы";

        /// <summary>
        /// Dots are removed and spaces become underscores, so "Иванов И. И." becomes "Иванов_И_И".
        /// </summary>
        internal static string GetPersonPart(PersonInfo personInfo) => personInfo.ShortNames.Nominative.Replace(".", "").Replace(" ", "_");

        internal static string GetDebtorPart(DebtorInfo debtorInfo) => GetPersonPart(debtorInfo);

        /// <summary>
        /// A null debtor leaves the folder name ending in a bare underscore.
        /// </summary>
        internal static string GetRequestFolderName(this DebtorInfo debtorInfo) => string.Format(FOLDER_REQUEST_FORMAT, debtorInfo?.ShortNames.Nominative.Replace(" ", "_").Replace(".", string.Empty) ?? string.Empty);

        internal static string GetBankRequestFolderName(this DebtorInfo debtorInfo) => string.Format(FOLDER_BANK_FORMAT, debtorInfo?.ShortNames.Nominative.Replace(" ", "_").Replace(".", string.Empty) ?? string.Empty);

        /// <summary>
        /// Генерит название из части и допа в стиле "в Росгвардию по должнику и супруге должника"
        /// </summary>
        internal static string GetMailOutName(this RequestInfo requestInfo, AboutWhoRequest aboutWhoRequest = null)
        {
            var name = string.Empty;

            if (aboutWhoRequest == null)
                aboutWhoRequest = AboutWhoRequestHelper.GetAboutWhoRequest(requestInfo);

            switch (requestInfo.Type)
            {
                case "rosvardia":
                    name = "Запрос в Росгвардию";
                    break;
                case "egrn":
                case "egrn_full":
                    name = "Запрос в ЕГРН";
                    break;
                case "debtor":
                    // A request to the debtor returns at once, without the "по ..." list of
                    // persons.
                    return "Запрос должнику";
                case "unknownAccounts":
                    name = requestInfo.Predicate + "банк";
                    break;
                default:
                    name = requestInfo.Predicate + requestInfo.Name;
                    break;
            }

            name += " по";

            if (aboutWhoRequest.HasDebtor)
                name += " должнику";

            if (aboutWhoRequest.HasSpouse)
            {
                if (aboutWhoRequest.HasDebtor)
                {
                    // The debtor is followed by a comma when more persons come after the spouse,
                    // and by "и" otherwise. For example, debtor plus wife gives "по должнику и
                    // супруге", while debtor, wife and child gives "по должнику, супруге, и
                    // ребенку".
                    if (aboutWhoRequest.HasCurrentSpouse && aboutWhoRequest.HasExSpouse || aboutWhoRequest.HasChild)
                        name += ",";
                    else
                        name += " и";
                }

                if (aboutWhoRequest.HasCurrentSpouse)
                {
                    name += aboutWhoRequest.FirstSpouse.Sex ? " супругу" : " супруге";

                    if (aboutWhoRequest.HasExSpouse && !aboutWhoRequest.HasChild)
                        name += " и";
                    else if (aboutWhoRequest.HasChild)
                        name += ",";
                }

                if (aboutWhoRequest.HasExSpouse)
                {
                    if (aboutWhoRequest.HasMoreThenOneExSpouse)
                        name += " бывшим супругам";
                    else
                        name += aboutWhoRequest.FirstSpouse.Sex ? " бывшему супругу" : " бывшей супруге";
                }
            }

            if (aboutWhoRequest.HasChild)
            {
                if (aboutWhoRequest.HasDebtor || aboutWhoRequest.HasSpouse)
                    name += " и";

                name += aboutWhoRequest.MoreThenOneChild ? " детям" : " ребенку";
            }

            // Without the debtor, the persons are named as the debtor's relatives, as in "по
            // супруге должника".
            if (!aboutWhoRequest.HasDebtor)
                name += " должника";

            return name;
        }

        /// <summary>
        /// Проверить путь
        /// </summary>
        /// <param name="filePath">Путь до файла, нужно указывать с расширением</param>
        /// <returns>Возвращает свободный путь с нужным номером</returns>
        internal static string CheckFilePathExist(string filePath)
        {
            var i = 0;
            var localFilePath = filePath;
            var extension = Path.GetExtension(filePath);
            // Matches an underscore and digits just before the extension. The dot in the lookahead
            // is unescaped, so it matches any character.
            var regex = new Regex(@"_\d+(?=.\w+$)");

            while (File.Exists(localFilePath))
            {
                i++;

                // Without a counter, or when the trailing number is today's date, "_i" is inserted
                // before every occurrence of the extension text. Any other trailing number is
                // overwritten with i, which counts from 1 regardless of the old value. For
                // example, an existing "Запросы_15032024.docx" gives "Запросы_15032024_1.docx",
                // and if that exists too, "Запросы_15032024_2.docx".
                localFilePath = !regex.IsMatch(localFilePath) || (regex.Match(localFilePath).Value ?? "") == ("_" + DateTimeNow.ToString(DATE_FORMAT))
                    ? localFilePath.Replace(extension, string.Format("_{0}{1}", i, extension))
                    : regex.Replace(localFilePath, string.Format("_{0}", i));
            }

            // An empty input never enters the loop above, since File.Exists returns false for it,
            // so it reaches this check unchanged and is rejected here.
            if (string.IsNullOrEmpty(localFilePath))
            {
                throw new Exception("Путь не может быть пустым");
            }

            // Paths longer than 254 characters are refused after the free name is found, so the
            // added suffix counts toward the limit.
            if (localFilePath.Length > 254)
            {
                throw new PathTooLongException("Слишком длиный путь : " + localFilePath + ". Выберите более короткий путь до папки.");
            }

            return localFilePath;
        }
    }
}
