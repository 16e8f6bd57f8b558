/*
 * Serializable id and text pair, the element type of ExpensePurpose.results.
 */
using System;

namespace torlavan.models
{
    [Serializable]
    public class ExpensePurposeItem
    {
        public string id { get; set; }
        public string text { get; set; }
    }
}
