/*
 * Serializable wrapper for a results list of ExpenseTypeItem id and text pairs.
 */
using System;
using System.Collections.Generic;

namespace torlavan.models
{
    [Serializable]
    public class ExpenseType
    {
        public IList<ExpenseTypeItem> results { get; set; }
    }
}
