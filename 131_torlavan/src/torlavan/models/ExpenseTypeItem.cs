/*
 * Serializable id and text pair, the element type of ExpenseType.results.
 */
using System;

namespace torlavan.models
{
    [Serializable]
    public class ExpenseTypeItem
    {
        public string id { get; set; }
        public string text { get; set; }
    }
}
