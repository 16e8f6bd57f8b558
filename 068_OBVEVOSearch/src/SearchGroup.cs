/*
 * Collects the search results of one category for display. The title comes from the category's
 * Description attribute, and Score is the highest score among the results. The view gets the first
 * five items, a flag telling whether more exist, and a Russian caption with the total count.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using Slepov.Russian.Morpher;

namespace OBVEVO.Search
{
    public class SearchGroup : SearchResultBase
    {
        public const int TOP_COUNT = 5;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private IList _SearchResults;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private SearchResultGroup _Group;

        public IList SearchResults
        {
            get { return _SearchResults; }
            set { _SearchResults = value; }
        }

        public SearchResultGroup Group
        {
            get { return _Group; }
            set { _Group = value; }
        }

        public IList TopSearchResults
        {
            // Builds a new list on every read; with 12 results it returns items 0 to 4.
            get { return SearchResults.Cast<object>().Take(TOP_COUNT).ToList(); }
        }

        public bool IsMoreResults
        {
            // True from 6 results upward; exactly 5 results give false.
            get { return SearchResults.Count > TOP_COUNT; }
        }

        public string CountOfFound
        {
            get { return DoIt(); }
        }

        public SearchGroup(SearchResultGroup group, IList results)
            : base(Utils.FormatEnum(group))
        {
            Group = group;
            SearchResults = results;
            if (results != null)
                Score = results.OfType<SearchResultBase>().Max(s => s.Score);
        }
       
        private string DoIt() 
        {
            // Склонятель для существительных.
            Склонятель склонятель = new Склонятель();
            // Picks the form of the noun that agrees with the count, since Russian nouns change
            // form after different numbers.
            string надпись = склонятель.Согласовать((uint)SearchResults.Count, "запись");

            return string.Format("Показать {0} {1}…", SearchResults.Count, надпись);
        }
    }
}
