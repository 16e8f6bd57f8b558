/*
 * Holds one page of CaseBookInfo results with its page number, page size, total count and page
 * count, all set by callers.
 */
using System.Collections.Generic;

namespace OBVEVO.CaseBook
{
    public class CaseBookPageData
    {
        public int Page { get; set; }
        public int PageSize { get; set; }
        public int TotalCount { get; set; }
        public int PagesCount { get; set; }
        public IEnumerable<CaseBookInfo> Items { get; set; }

        public CaseBookPageData()
        { }
    }
}
