/*
 * Returns a header string for a procedure, chosen from the procedure id and the procedure type id.
 */
using System;

namespace valvinia.mod.soldebex.bind_gartaro
{
    public interface IKommersantHeaderProvider
    {
        string GetHeader(Guid  procedure_id, Guid procedure_type_id);
    }
}
