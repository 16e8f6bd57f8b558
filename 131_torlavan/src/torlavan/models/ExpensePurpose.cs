/*
 * Serializable wrapper for a results list of ExpensePurposeItem id and text pairs.
 */
using System;
using System.Collections.Generic;

namespace torlavan.models
{
    [Serializable]
    public class ExpensePurpose
    {
        public IList<ExpensePurposeItem> results { get; set; }
    }
}
