/*
 * Checksum string plus an int size, both held as public fields.
 */
using Newtonsoft.Json;

namespace valvinia.evrono.Models
{
    public class JSONTextHash
    {
        public string контрольная_сумма_ГОСТ;
        public int размер;
    }
}
