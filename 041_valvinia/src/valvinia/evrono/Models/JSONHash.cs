/*
 * Carries one checksum string as a public field, not a property.
 */
namespace valvinia.evrono.Models
{
    public class JSONHash
    {
        public string контрольная_сумма_ГОСТ;
    }
}
