/*
 * Builds the fixed list of request types offered by default. Each call returns a new two-entry
 * result object, so callers may change it freely without affecting later calls.
 */
using System.Collections.Generic;
using valvinia.evrono.Models;

namespace valvinia.evrono.Data
{
    public static class PTypeRepository
    {
        /// <summary>
        /// Типы запросов по умолчанию
        /// </summary>
        public static JSONServicePType GetDefaultPType()
        {
            return new JSONServicePType
            {
                results = new List<JSONPType>
                {
                    new JSONPType { id = "f", text = "свободная форма" },
                    new JSONPType { id = "r", text = "стандартный запрос АУ о должнике в банк" }
                }
            };
        }
    }
}
