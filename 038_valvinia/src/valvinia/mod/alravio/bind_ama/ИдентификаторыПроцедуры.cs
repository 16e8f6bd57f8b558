/*
 * Holds three Guid identifiers as public fields, with no behaviour of its own.
 */
using System;

namespace valvinia.mod.alravio.bind_ama
{
    public class ИдентификаторыПроцедуры
    {
        public Guid manager_id;
        public Guid procedure_id;
        public Guid deptor_id;
    }
}
