/*
 * A list of dynamic rows, which the query methods fill with ExpandoObject rows.
 */
using System.Collections.Generic;

namespace valvinia.db
{
    public class Rows : List<dynamic>
    {
    }
}
