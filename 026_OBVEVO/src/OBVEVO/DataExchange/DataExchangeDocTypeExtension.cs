/*
 * Converts document type names to numeric DataExchangeDocType ids and back. The static constructor
 * fills three tables: a display name per type, exact aliases that rewrite a name to a display
 * name, and case-insensitive patterns for types that have no display name. GetTypeId tries an
 * alias, then a pattern, then suffix stripping with an exact display-name match, and returns 8
 * when nothing matches. GetTypeNameById reverses only the display-name table.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;


namespace OBVEVO.DataExchange
{
    public static class DataExchangeDocTypeExtension
    {

        /// <summary>
        /// Display name per type; GetTypeId compares names against these values exactly and
        /// GetTypeNameById reads them back.
        /// </summary>
        static Dictionary<DataExchangeDocType, String> docTypesMap;
        /// <summary>
        /// Exact, case-sensitive whole-name rewrites, applied before any other matching.
        /// </summary>
        private static Dictionary<String, String> typeAliases;
        /// <summary>
        /// Maps a pattern to one of the two resolute-part types. Neither type has a display name,
        /// so GetTypeNameById returns null for their ids.
        /// </summary>
        private static Dictionary<String, DataExchangeDocType> docTypeRegexpMap;
        static DataExchangeDocTypeExtension()
        {
            InitDocTypeMap();
            InitTypeAliases();
            InitRegexpTypes();
        }

        private static void InitDocTypeMap()
        {
            docTypesMap = new Dictionary<DataExchangeDocType, String>();
            docTypesMap.Add(DataExchangeDocType.Unknown, "Неизвестный тип");
            docTypesMap.Add(DataExchangeDocType.CourtRuling, "Определение");
            docTypesMap.Add(DataExchangeDocType.JudgementAndOrder, "Решения и постановления");
            docTypesMap.Add(DataExchangeDocType.Statement, "Заявление");
            docTypesMap.Add(DataExchangeDocType.Events, "События");
            docTypesMap.Add(DataExchangeDocType.Motions, "Ходатайства");
            docTypesMap.Add(DataExchangeDocType.Complaints, "Жалоба");
            docTypesMap.Add(DataExchangeDocType.PlannedMeetings, "Планируемое заседание");
            docTypesMap.Add(DataExchangeDocType.ClaimStatement, "Исковое заявление");
            docTypesMap.Add(DataExchangeDocType.Review, "Отзыв");
            docTypesMap.Add(DataExchangeDocType.Letter, "Письмо");
            docTypesMap.Add(DataExchangeDocType.OtherJuridicalDocuments, "Прочие судебные документы");

        }

        private static void InitTypeAliases()
        {
            typeAliases = new Dictionary<String, String>();
            typeAliases.Add("Заявление (исковое заявление)", "Исковое заявление");
            typeAliases.Add("Отзыв на ...", "Отзыв");
        }

        private static void InitRegexpTypes() {
            docTypeRegexpMap = new Dictionary<String, DataExchangeDocType>();
            docTypeRegexpMap.Add("решен(.*?)резолют(.*?)часть", DataExchangeDocType.JudgementAndOrderResolute);
            docTypeRegexpMap.Add("опред(.*?)резолют(.*?)часть", DataExchangeDocType.CourtRulingResoulte);

        }




        /// <summary>
        /// Cuts everything from the first '(' when the name ends with ')'; "Определение (копия)"
        /// becomes "Определение" with trailing whitespace removed.
        /// </summary>
        private static String RemoveSuffix(String name)
        {

            if (name.EndsWith(")") && name.Contains("("))
            {
                int indOfOpen = name.IndexOf('(');
                name = name.Remove(indOfOpen, name.Length - indOfOpen).TrimEnd();
            }
            return name;

        }

        private static DataExchangeDocType FindTypeByRegexp(String sName)
        {

            foreach (var el in docTypeRegexpMap)
            {
                Regex regexp = new Regex(el.Key, RegexOptions.IgnoreCase);
                var match = regexp.Match(sName);
                if (match.Success)
                {
                    return el.Value;
                }
            }
            return DataExchangeDocType.Unknown;
        }

        public static int GetTypeId(String typeName)
        {
            // A null typeName throws here, since Dictionary keys cannot be null. The alias has to
            // run before suffix stripping: "Заявление (исковое заявление)" maps to "Исковое
            // заявление" and so to ClaimStatement, while stripping alone would leave "Заявление"
            // and give Statement.
            if (typeAliases.ContainsKey(typeName)) typeName = typeAliases[typeName];
            // Patterns are checked before RemoveSuffix because the words they need can sit inside
            // the parenthesised tail that RemoveSuffix cuts off: "Решение (резолютивная часть)"
            // matches the first pattern here, but after stripping it would be plain "Решение".
            var regexpType = FindTypeByRegexp(typeName);
            if (regexpType != DataExchangeDocType.Unknown) return (int)regexpType;

            typeName = RemoveSuffix(typeName);

            foreach (DataExchangeDocType k in docTypesMap.Keys)
            {
                if (typeName.Equals(docTypesMap[k]))
                    return (int)k;
            }

            return 8;

        }

        public static String GetTypeNameById(this int id)
        {
            if (docTypesMap.ContainsKey((DataExchangeDocType)id))
            {
                return docTypesMap[(DataExchangeDocType)id];
            }
            return null;

        }

    }
}
