/*
 * Serializable id and text pair, the element type of Procedure.results.
 */
using System;

namespace torlavan.models
{
    [Serializable]
    public class ProcedureItem
    {
        public string id { get; set; }
        public string text { get; set; }
    }
}
