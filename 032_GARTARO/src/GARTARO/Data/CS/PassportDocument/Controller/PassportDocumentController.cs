/*
 * Looks up passport-issuing subdivisions by code or by free text through passportsService, and
 * holds the passport data the form saves. It keeps two caches: a dictionary from exact code to its
 * subdivisions, filled only with non-empty results, and a single pair holding the last text search
 * and its results. FindSubdivisionsByQuery pulls a code out of the query with the two regexes. A
 * complete NNN-NNN code is passed on with the rest of the text, while a partial code goes through
 * FindSubdivisionsByCodePrefix, which answers from the code cache when it can. Plain text reuses
 * the last search when the old and new queries are prefixes of each other, and otherwise asks the
 * service.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using OBVEVO.Common;
using OBVEVO.Domain.PassportDocument;
using App.Contacts;

namespace GARTARO.Data.CS.PassportDocument.Controller
{
    public class PassportDocumentController
    {
        // Загрузка паспортов, контроллер для него
        // Сервис РВПС
        private readonly PassportsService passportsService;

        /// <summary>
        /// Starts as an empty object; WritePassportInfo overwrites its fields in place, so anyone
        /// holding this object sees the saved values.
        /// </summary>
        public PassportInfo PassportInfo { get; set; } = new PassportInfo();

        // Код подразделения: три цифры-дефис-любое число цифр, либо не менее двух цифр подряд
        private readonly Regex regexForCodeSubdivision = new Regex(@"\d{3}-\d*|\d{2,}");

        // Код подразделения, содержащего ровно три цифры-дефис-3 цифры
        private readonly Regex regexForCodeCompleteSubdivision = new Regex(@"\d{3}-\d{3}");
       
        /// <summary>
        /// Keyed by exact code with the default ordinal comparer; only non-empty results are
        /// stored, so a code that returned nothing is requested again next time.
        /// </summary>
        private Dictionary<string, IEnumerable<SubdivisionInfo>> _cacheSubdivisionsByCode = new Dictionary<string, IEnumerable<SubdivisionInfo>>();
        
        /// <summary>
        /// The default struct has a null Key, which the IsNullOrEmpty checks treat as no cached
        /// search.
        /// </summary>
        private KeyValuePair<string, IEnumerable<SubdivisionInfo>> _cachedSearch;

        public PassportDocumentController(string token)
        {
            passportsService = new PassportsService(OBVEVO.Common.Settings.Instance.RvpsLink, token);
        }
        public IEnumerable<SubdivisionInfo> FindSubdivisionsByCode(string code)
        {
            // A null code throws ArgumentNullException here, from the dictionary.
            if (_cacheSubdivisionsByCode.ContainsKey(code))
            {
                return _cacheSubdivisionsByCode[code];
            }

            var result = passportsService.GetSubdivisions(code);
            if (result.Any())
            {
                _cacheSubdivisionsByCode.Add(code, result);
            }
            
            return result;
        }

        /// <summary>
        /// Поиск по переданным параметрам
        /// Кэширует результат поиска и не будет делать запрос, пока не изменится строка запроса
        /// </summary>
        /// <param name="query">Код подразделения + название подразделения</param>
        /// <param name="code">Код, по которому искать подразделения, отделенный от остального по дефису</param>
        public IEnumerable<SubdivisionInfo> FindSubdivisionsByQuery(string query, string code = null)
        {
            // A blank query skips code parsing and goes straight to the code-only branch below.
            if (!string.IsNullOrWhiteSpace(query))
            {
                // Leftmost match wins: in "770-00 ОВД" the code is "770-00", and in "7701" it is
                // "7701".
                if (regexForCodeSubdivision.IsMatch(query)) // Если в строке указан код подразделения
                {
                    var codeTemp = regexForCodeSubdivision.Match(query).Value; // Получаем код
                    // Replace removes every match, so "770-0 12 ОВД" leaves "ОВД".
                    var queryWithoutTemp = regexForCodeSubdivision.Replace(query, string.Empty).Trim(); // Получаем остаток строки, после кода

                    // For example, "770-001 Москва" recurses with code "770-001" and query
                    // "Москва", overwriting any code the caller passed.
                    if (regexForCodeCompleteSubdivision.IsMatch(query))
                    {
                        code = regexForCodeCompleteSubdivision.Match(query).Value;
                        query = regexForCodeCompleteSubdivision.Replace(query, string.Empty).Trim();
                        return FindSubdivisionsByQuery(query, code);
                    }
                    
                    var hasQuery = !string.IsNullOrWhiteSpace(queryWithoutTemp);
                    var queryLowTrim = queryWithoutTemp?.ToLower().Trim() ?? "";

                    // Partial codes such as "770" or "770-0" are resolved by prefix, from the
                    // cache or from the service.
                    var cacheResponse = FindSubdivisionsByCodePrefix(codeTemp);

                    // Если введен код и название подразделения
                    if (hasQuery)
                    {
                        cacheResponse = cacheResponse.Where(x => x.Name.ToLower().Contains(queryLowTrim));
                    }
                    
                    // A non-empty result becomes the last search, stored under the whole original
                    // query including its code.
                    if (cacheResponse.Any())
                    {
                        _cachedSearch = new KeyValuePair<string, IEnumerable<SubdivisionInfo>>(query, cacheResponse);
                        return cacheResponse;
                    }

                    // Если в кэше пусто и не найдено название
                    if (!string.IsNullOrEmpty(_cachedSearch.Key) && _cachedSearch.Value.Any())
                    {
                        // Вернем уже кэшированный результат
                        IEnumerable<SubdivisionInfo> foundEnumerable;

                        if (hasQuery)
                        {
                            foundEnumerable = _cachedSearch.Value.Where(x =>  x.Code.StartsWith(codeTemp) && x.Name.ToLower().Contains(queryLowTrim));
                        }
                        else
                        {
                            foundEnumerable = _cachedSearch.Value.Where(x => x.Code.StartsWith(codeTemp));
                        }


                        // If this is empty as well, control falls through, and with no code the
                        // whole query, digits included, reaches the text search at the end.
                        if (foundEnumerable.Any())
                        {
                            return foundEnumerable;
                        }
                    }
                }
            }

            // Если в введеном запросе только код
            if (!string.IsNullOrEmpty(code))
            {
                // An empty remainder returns every subdivision for the exact code.
                if (string.IsNullOrWhiteSpace(query))
                {
                    return FindSubdivisionsByCode(code);
                }

                var queryLowTrim = query.ToLower().Trim();
                var foundEnumerable = FindSubdivisionsByCode(code).Where(x => x.Name.ToLower().Contains(queryLowTrim));

                // If no name matches, control falls through to the text search with the remainder.
                if (foundEnumerable.Any())
                {
                    return  foundEnumerable;
                }
            }
            
            // Если нет запроса
            if (string.IsNullOrWhiteSpace(query))
            {
                return Enumerable.Empty<SubdivisionInfo>();
            }
            
            // Если есть кэш
            if (!string.IsNullOrEmpty(_cachedSearch.Key) && _cachedSearch.Value.Any())
            {
                // Если строка начинается с ключа кэша или ключ начинается со строки, получим кэшированные данные
                if (query.StartsWith(_cachedSearch.Key, StringComparison.InvariantCultureIgnoreCase) ||
                    _cachedSearch.Key.StartsWith(query, StringComparison.InvariantCultureIgnoreCase))
                {
                    var queryLowTrim = query.ToLower().Trim();
                    IEnumerable<SubdivisionInfo> foundEnumerable = _cachedSearch.Value.Where(x => x.Name.ToLower().Contains(queryLowTrim));

                    if (foundEnumerable.Any())
                    {
                        // If every match shares one code, the query is repeated with that code so
                        // the full list for the code comes from FindSubdivisionsByCode, filtered
                        // by name, and is cached per code.
                        code = foundEnumerable.First().Code;
                        if (foundEnumerable.All(x => x.Code == code))
                        {
                            return FindSubdivisionsByQuery(query, code);
                        }

                        // Otherwise the narrowed list replaces the last search, so further typing
                        // filters a smaller set.
                        _cachedSearch = new KeyValuePair<string, IEnumerable<SubdivisionInfo>>(query, foundEnumerable);
                        return foundEnumerable;
                    }
                }
            }

            // Если не найден кэш и в строке нет кода, сделаем запрос
            var result = passportsService.GetSubdivisions(query);

            _cachedSearch = new KeyValuePair<string, IEnumerable<SubdivisionInfo>>(query, result);

            return result;

        }

        /// <summary>
        /// Поиск подразделений по началу кода с использованием кэша по кодам
        /// </summary>
        /// <param name="codePrefix">Начало кода подразделения</param>
        private IEnumerable<SubdivisionInfo> FindSubdivisionsByCodePrefix(string codePrefix)
        {
            // Every cached code starting with the prefix, in key order.
            var cachedByPrefix = _cacheSubdivisionsByCode.Where(x => x.Key.StartsWith(codePrefix)).OrderBy(x => x.Key);

            if (cachedByPrefix.Any())
            {
                var firstKey = cachedByPrefix.First().Key;
                // A prefix with no hyphen, or ending in "-0" or "-00", is short: "770" is short,
                // and "770-01" is not.
                var isShortCode = !codePrefix.Contains("-") || codePrefix.EndsWith("-0") || codePrefix.EndsWith("-00");

                // Если в кэше уже есть подходящие коды, вернем их без запроса
                if (isShortCode && firstKey.EndsWith("1") || !isShortCode && firstKey.EndsWith("0"))
                {
                    var cachedResult = new List<SubdivisionInfo>();
                    // All matching cached groups are concatenated in key order, with no name
                    // filtering here.
                    foreach (var pair in cachedByPrefix)
                    {
                        cachedResult.AddRange(pair.Value);
                    }
                    return cachedResult;
                }
            }

            var found = passportsService.GetSubdivisions(codePrefix);
            if (found.Any())
            {
                // GroupBy keeps first-appearance order, so lastCode is the code of the last group
                // the service returned.
                var groupsByCode = found.GroupBy(x => x.Code);
                var lastCode = groupsByCode.Last().Key;
                var result = new List<SubdivisionInfo>();
                var hasSeveralCodes = groupsByCode.Count() > 1;

                foreach (var group in groupsByCode)
                {
                    // This test uses Contains, not StartsWith; groups whose code does not contain
                    // the prefix are returned but not cached.
                    if (!group.Key.Contains(codePrefix))
                    {
                        result.AddRange(group);
                    }
                    else if (_cacheSubdivisionsByCode.ContainsKey(group.Key))
                    {
                        result.AddRange(_cacheSubdivisionsByCode[group.Key]);
                    }
                    else if (group.Key == lastCode && hasSeveralCodes)
                    {
                        // Последний код мог прийти не полностью, запросим его отдельно
                        result.AddRange(FindSubdivisionsByCode(lastCode));
                    }
                    else
                    {
                        // Add cannot collide, because the key was checked above and group keys are
                        // distinct.
                        _cacheSubdivisionsByCode.Add(group.Key, group);
                        result.AddRange(group);
                    }
                }

                return result;
            }

            // Nothing is cached when the service finds nothing.
            return Enumerable.Empty<SubdivisionInfo>();
        }

        /// <summary>
        /// Seven fields are copied into the existing PassportInfo; any other properties keep their
        /// old values.
        /// </summary>
        public void WritePassportInfo(PassportInfo passport)
        {
            PassportInfo.Serial = passport.Serial;
            PassportInfo.Number = passport.Number;
            PassportInfo.GivenCode = passport.GivenCode;
            PassportInfo.GivenBy = passport.GivenBy;
            PassportInfo.GivenDate = passport.GivenDate;
            PassportInfo.BirthDate = passport.BirthDate;
            PassportInfo.BirthPlace = passport.BirthPlace;
        }
    }
}
