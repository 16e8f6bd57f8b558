/*
 * Looks up subdivisions for a passport form, combining a remote provider with an in-memory cache
 * keyed by city name or code. Search is the entry point: a filter matching codePattern is split
 * into a code part and a name part and resolved through Filter, which reads matching cache keys or
 * asks the provider and caches the answer grouped by code. Otherwise Search narrows a city list
 * from GetSubdivisions, or narrows lastResult when the new filter extends the previous one, and
 * finally falls back to the provider. Because lastResult keeps the latest filter and its matches,
 * results depend on earlier calls on the same instance. CopyPassportFrom separately copies
 * passport fields into Passport.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using AmaCore;
using App.Resources;
using OBVEVO.Domain.PassportDocument;

namespace App.Dialogs2
{
    /// <summary>
    /// Справочник подразделений
    /// </summary>
	public class SubdivisionSearch
    {
        /// <summary>
        /// Данные паспорта
        /// </summary>
        public PassportInfo Passport { get; set; } = new PassportInfo();

        /// <summary>
        /// Created once in the constructor and queried whenever neither the cache nor lastResult
        /// yields a match.
        /// </summary>
        private readonly SubdivisionProvider provider;
        /// <summary>
        /// A filter matching this is taken to contain a subdivision code; the matched text becomes
        /// the code and the rest a name fragment.
        /// </summary>
        private readonly System.Text.RegularExpressions.Regex codePattern = new(StringTable.SubdivisionCodePattern());
        /// <summary>
        /// Checked before codePattern; its matched text is used as a city key for GetSubdivisions
        /// and the remainder as the filter.
        /// </summary>
        private readonly System.Text.RegularExpressions.Regex fullCodePattern = new(StringTable.FullCodePattern());

        /// <summary>
        /// Кэш списков подразделений по ключу поиска
        /// </summary>
        private System.Collections.Generic.Dictionary<string, System.Collections.Generic.IEnumerable<OBVEVO.Domain.PassportDocument.SubdivisionInfo>> cache = new();
        /// <summary>
        /// Latest filter and its matches; the default value has a null Key, so the IsNullOrEmpty
        /// checks skip it (and its null Value) until a first result is stored.
        /// </summary>
        private System.Collections.Generic.KeyValuePair<string, System.Collections.Generic.IEnumerable<OBVEVO.Domain.PassportDocument.SubdivisionInfo>> lastResult;

        /// <summary>
		/// Конструктор
        /// </summary>
        public SubdivisionSearch(string? cityFilter)
        {
            // The provider gets the support website from the shared AppConfig instance and the
            // optional city filter as given.
            provider = new SubdivisionProvider(AppConfig.GetInstance().SupportWebsite, cityFilter);
        }

        /// <summary>
        /// Выбор списка подразделений из кэша, если не найден - у поставщика
        /// </summary>
        public System.Collections.Generic.IEnumerable<OBVEVO.Domain.PassportDocument.SubdivisionInfo> GetSubdivisions(string cityName)
        {
            // Exact-key hit; once a key is cached it never reaches the provider again.
            if (cache.ContainsKey(cityName))
            {
                return cache[cityName];
            }
            var subdivisions = provider.GetSubdivisions(cityName);
            // Empty answers are not cached, so a name with no subdivisions is asked of the
            // provider on every call.
            if (subdivisions.Any())
            {
                cache.Add(cityName, subdivisions);
            }
            return subdivisions;
        }

        /// <summary>
        /// Выбор списка подразделений по фильтру
        /// </summary>
        public System.Collections.Generic.IEnumerable<OBVEVO.Domain.PassportDocument.SubdivisionInfo> Search(string? filter, string? cityName = null)
        {
            var newCityName = cityName;
            // Null or blank filters skip the code branch entirely.
            if (!string.IsNullOrWhiteSpace(filter) && codePattern.IsMatch(filter))
            {
                if (fullCodePattern.IsMatch(filter))
                {
                    var fullCode = fullCodePattern.Match(filter).Value;
                    filter = fullCodePattern.Replace(filter, string.Empty).Trim();
                    // Recurses with the full code as the city key; the stripped filter re-enters
                    // the code branch only if it still matches codePattern, otherwise it narrows
                    // GetSubdivisions(fullCode) by name.
                    return Search(filter, fullCode);
                }
                var code = codePattern.Match(filter).Value;
                var flt = codePattern.Replace(filter, string.Empty).Trim();
                // True when text other than the code remains; that text is then matched
                // case-insensitively against Name.
                var isFilter = flt.Length > 0;
                var subdivisions = Filter(code);
                if (isFilter)
                {
                    subdivisions = subdivisions.Where(e => e.Name.ToLower().Contains(flt!.ToLower().Trim()));
                }
                if (subdivisions.Any())
                {
                    // Stores the whole original filter, code plus text, so a later filter that
                    // extends it can narrow these matches.
                    lastResult = new(filter, subdivisions);
                    return subdivisions;
                }
                // When the code lookup finds nothing, the previous result is narrowed by code
                // prefix and, if present, the name fragment.
                if (!string.IsNullOrEmpty(lastResult.Key) && lastResult.Value.Any())
                {
                    var res = isFilter ? lastResult.Value.Where(e => e.Code.StartsWith(code) && e.Name.ToLower().Contains(flt!.ToLower().Trim())) : lastResult.Value.Where(e => e.Code.StartsWith(code));
                    if (res.Any())
                    {
                        return res;
                    }
                }
            }
            // Reached when the filter has no code or the code paths found nothing; a city name or
            // code scopes the search.
            if (!string.IsNullOrEmpty(newCityName))
            {
                if (string.IsNullOrWhiteSpace(filter))
                {
                    // A blank filter returns the whole list for that city.
                    return GetSubdivisions(newCityName!);
                }
                var searchCityText = filter!.ToLower().Trim();
                var oneCity = GetSubdivisions(newCityName!).Where(e => e.Name.ToLower().Contains(searchCityText));
                if (oneCity.Any())
                {
                    return oneCity;
                }
            }
            // Without a city match, a blank filter yields nothing and makes no provider call.
            if (string.IsNullOrWhiteSpace(filter))
            {
                return System.Linq.Enumerable.Empty<OBVEVO.Domain.PassportDocument.SubdivisionInfo>();
            }
            if (!string.IsNullOrEmpty(lastResult.Key) && lastResult.Value.Any())
            {
                // The last result is reused only when the user types more, so the new filter
                // extends the previous one.
                if (filter.StartsWith(lastResult.Key, StringComparison.InvariantCultureIgnoreCase))
                {
                    var exceptFirstResults = lastResult.Value;
                    var searchSubdivText = filter!.ToLower().Trim();
                    exceptFirstResults = exceptFirstResults.Where(e => e.Name.ToLower().Contains(searchSubdivText));
                    if (exceptFirstResults.Any())
                    {
                        // The first match's Code is used as the city key. If every match shares
                        // that code, the search restarts scoped to it, unless it is already scoped to it.
                        newCityName = exceptFirstResults.First().Code;
                        if (newCityName != cityName && exceptFirstResults.All(e => e.Code == newCityName))
                        {
                            return Search(filter, newCityName);
                        }
                        // Stored with the longer filter, so the next extension narrows from this
                        // smaller set.
                        lastResult = new(filter, exceptFirstResults);
                        return exceptFirstResults;
                    }
                }
            }
            // Last resort: the raw filter goes to the provider, and its answer replaces lastResult
            // even when empty, but it is not cached.
            var subdivs = provider.GetSubdivisions(filter);
            lastResult = new(filter, subdivs);
            return subdivs;
        }

        /// <summary>
        /// Поиск подразделений по коду
        /// </summary>
        private System.Collections.Generic.IEnumerable<OBVEVO.Domain.PassportDocument.SubdivisionInfo> Filter(string filter)
        {
            // Every cached key starting with the code, ordered by key, so lists stored under
            // longer codes are gathered together.
            var searchKeysText = cache.Where(e => e.Key.StartsWith(filter)).OrderBy(e => e.Key);
            if (searchKeysText.Any())
            {
                var first = searchKeysText.First();
                var firstKey = first.Key;
                // Short form: a code without the separator, or one ending in either short suffix
                // from StringTable.
                var isMinSearch = !filter.Contains(StringTable.CodeSeparator()) || filter.EndsWith(StringTable.ShortCodeSuffix()) || filter.EndsWith(StringTable.AltShortCodeSuffix());
                // The cache answers only when the first key's ending fits the code's form;
                // otherwise the provider is asked again.
                if ((isMinSearch && firstKey.EndsWith(StringTable.ShortKeySuffix())) || (!isMinSearch && firstKey.EndsWith(StringTable.LocalText511())))
                {
                    var subs = new List<OBVEVO.Domain.PassportDocument.SubdivisionInfo>();
                    foreach (var searchText in searchKeysText)
                    {
                        subs.AddRange(searchText.Value);
                    }
                    return subs;
                }
            }
            var result = provider.GetSubdivisions(filter);
            if (result.Any())
            {
                // Provider results are grouped by Code, in order of first appearance.
                var dicts = result.GroupBy(e => e.Code);
                var lastCode = dicts.Last().Key;
                List<OBVEVO.Domain.PassportDocument.SubdivisionInfo> subs = new();
                // True when the provider returned more than one code.
                var isMultiset = dicts.Count() > 1;
                foreach (var dict in dicts)
                {
                    // Groups whose code does not contain the searched code are returned but not
                    // cached.
                    if (!dict.Key.Contains(filter))
                    {
                        subs.AddRange(dict);
                        continue;
                    }
                    // An already cached code contributes its cached list in place of the
                    // provider's group.
                    if (cache.ContainsKey(dict.Key))
                    {
                        subs.AddRange(cache[dict.Key]);
                        continue;
                    }
                    // With several codes, the last group is fetched by its code through
                    // GetSubdivisions, which may query the provider again and caches a non-empty
                    // answer.
                    if (dict.Key == lastCode && isMultiset)
                    {
                        subs.AddRange(GetSubdivisions(lastCode));
                        continue;
                    }
                    cache.Add(dict.Key, dict);
                    subs.AddRange(dict);
                }
                return subs;
            }

            return System.Linq.Enumerable.Empty<OBVEVO.Domain.PassportDocument.SubdivisionInfo>();
        }

        /// <summary>
        /// Скопировать значения из выбранного паспорта
        /// </summary>
        public void CopyPassportFrom(OBVEVO.Domain.PassportDocument.PassportInfo passportInfo)
        {
            // Copies field by field into the existing Passport instance rather than replacing it.
            Passport.Serial = passportInfo.Serial;
            Passport.Number = passportInfo.Number;
            Passport.GivenCode = passportInfo.GivenCode;
            Passport.GivenBy = passportInfo.GivenBy;
            Passport.GivenDate = passportInfo.GivenDate;
            Passport.BirthDate = passportInfo.BirthDate;
            Passport.BirthPlace = passportInfo.BirthPlace;
        }
    }
}
