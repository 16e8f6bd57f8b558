/*
 * Converts document type names into DataExchangeDocType codes, and codes back into names, using
 * three tables. GetTypeId first replaces a few exact aliases, then tries case-insensitive patterns
 * for resolutive-part documents. If no pattern matches, it drops a trailing bracketed suffix and
 * looks for an exact name match, falling back to 8. GetTypeNameById reads the name table directly.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using OBVEVO.DataExchange;

namespace OBVEVO.CaseBook
{
    /// <summary>
    /// Maps court-record document type names to DataExchangeDocType codes and back. All lookup tables
    /// are built once in the static constructor.
    /// </summary>
    public static class CaseBookDocTypeExtension
    {
        /// <summary>
        /// Used both ways: GetTypeId scans its values for an exact, case-sensitive match, and
        /// GetTypeNameById looks up by key.
        /// </summary>
        static Dictionary<DataExchangeDocType, string> CaseBookTypeNameDictionary = null;
        static Dictionary<string, string> PreprocessingTypeNames = null;
        /// <summary>
        /// Regex patterns checked in insertion order against the untrimmed name; the first match
        /// wins.
        /// </summary>
        static Dictionary<string, DataExchangeDocType> CaseBookTypesMapping = null;

        static CaseBookDocTypeExtension()
        {
            InitCaseBookTypeNameDictionary();
            InitPreprocessingTypeNames();
            InitCaseBookTypesMapping();
        }

        static void InitCaseBookTypeNameDictionary()
        {
            CaseBookTypeNameDictionary = new Dictionary<DataExchangeDocType, string>();
            
            CaseBookTypeNameDictionary.Add(DataExchangeDocType.Unknown, "Неизвестный тип");
            CaseBookTypeNameDictionary.Add(DataExchangeDocType.CourtRuling, "Определение");
            CaseBookTypeNameDictionary.Add(DataExchangeDocType.JudgementAndOrder, "Решения и постановления");
            CaseBookTypeNameDictionary.Add(DataExchangeDocType.Statement, "Заявление");
            CaseBookTypeNameDictionary.Add(DataExchangeDocType.Events, "События");
            CaseBookTypeNameDictionary.Add(DataExchangeDocType.Motions, "Ходатайства");
            CaseBookTypeNameDictionary.Add(DataExchangeDocType.Complaints, "Жалоба");
            CaseBookTypeNameDictionary.Add(DataExchangeDocType.PlannedMeetings, "Планируемое заседание");
            CaseBookTypeNameDictionary.Add(DataExchangeDocType.ClaimStatement, "Исковое заявление");
            CaseBookTypeNameDictionary.Add(DataExchangeDocType.Review, "Отзыв");
            CaseBookTypeNameDictionary.Add(DataExchangeDocType.Letter, "Письмо");
            CaseBookTypeNameDictionary.Add(DataExchangeDocType.OtherJuridicalDocuments, "Прочие судебные документы");
        }

        static void InitPreprocessingTypeNames()
        {
            PreprocessingTypeNames = new Dictionary<string, string>();

            // Without this alias, bracket trimming would cut the name down to the plain statement
            // name and map it to Statement instead of ClaimStatement.
            PreprocessingTypeNames.Add("Заявление (исковое заявление)", "Исковое заявление");
            PreprocessingTypeNames.Add("Отзыв на ...", "Отзыв");
        }

        static void InitCaseBookTypesMapping()
        {
            CaseBookTypesMapping = new Dictionary<string, DataExchangeDocType>();

            CaseBookTypesMapping.Add(@"решен(.*?)резолют(.*?)часть", DataExchangeDocType.JudgementAndOrderResolute);
            CaseBookTypesMapping.Add(@"опред(.*?)резолют(.*?)часть", DataExchangeDocType.CourtRulingResoulte);
        }

        static string TrimSecondPartInBrackets(string name)
        {
            // Cuts from the first '(' to the end, but only when the name ends with ')'. For
            // example, "Определение (о принятии)" becomes "Определение" with trailing whitespace
            // removed.
            if (name.EndsWith(")") && name.Contains('('))
            {
                int start = name.IndexOf('(');
                name = name.Remove(start, name.Length - start).TrimEnd();
            }
            return name;
        }

        /// <summary>
        /// Builds each Regex per call with IgnoreCase and returns Unknown when nothing matches. For
        /// example, "Решение (резолютивная часть)" matches the first pattern and gives
        /// JudgementAndOrderResolute.
        /// </summary>
        static DataExchangeDocType HandleCombinedData(string name)
        {
            foreach (var item in CaseBookTypesMapping)
            {
                System.Text.RegularExpressions.Regex rx = new System.Text.RegularExpressions.Regex(item.Key, System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                var match = rx.Match(name);

                if (match.Success)
                {
                    return item.Value;
                }
            }
            return DataExchangeDocType.Unknown;
        }

        /// <summary>
        /// typeName must not be null, since the first step is a Dictionary key check, which throws
        /// ArgumentNullException on null.
        /// </summary>
        public static int GetTypeId(string typeName)
        {
            if (PreprocessingTypeNames.ContainsKey(typeName))
                typeName = PreprocessingTypeNames[typeName];

            var typeUsingMapping = HandleCombinedData(typeName);
            // A pattern result with a non-zero value is returned before bracket trimming, so a
            // resolutive-part name keeps its own code.
            if ((int)typeUsingMapping != 0)
            {
                return (int)typeUsingMapping;
            }

            typeName = TrimSecondPartInBrackets(typeName);
            foreach (var typeKey in CaseBookTypeNameDictionary.Keys)
            {
                if (typeName.Equals(CaseBookTypeNameDictionary[typeKey]))
                    return (int)typeKey;
            }
            // Names that still match nothing after trimming get code 8.
            return 8;
        }

        public static string GetTypeNameById(int id)
        {
            // Returns null for ids with no entry, including the two resolutive-part codes, which
            // have no name in this table.
            if (CaseBookTypeNameDictionary.ContainsKey((DataExchangeDocType)id))
            {
                return CaseBookTypeNameDictionary[(DataExchangeDocType)id];
            }
            else
                return null;
        }
    }
}
