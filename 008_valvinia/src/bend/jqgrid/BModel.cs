/*
 * Response shapes for a grid: page, total and records counters in a base class, with rows as a
 * typed list or as dynamic db.Rows.
 */
using System.Collections.Generic;
using System.Dynamic;

namespace valvinia.bend.jqgrid
{
    public class BaseResponse
    {
        public int page;
        public long total;
        public long records;
    }

    public class TypedResponse<TRow>: BaseResponse
    {
        public List<TRow> rows;
    }

    public class Response: BaseResponse
    {
        public db.Rows rows;
    }
}
