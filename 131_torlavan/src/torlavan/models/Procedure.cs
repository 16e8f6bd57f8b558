/*
 * Serializable wrapper for a results list of ProcedureItem id and text pairs.
 */
using System;
using System.Collections.Generic;

namespace torlavan.models
{
    [Serializable]
    public class Procedure
    {
        public IList<ProcedureItem> results { get; set; }
    }
}
