/*
 * Signature result: signer certificate id, signature, ok flag and message, held as fields.
 */
using Newtonsoft.Json;

namespace valvinia.evrono.Models
{
    public class JSONTextSign
    {
        public string id_certificate_signer;
        public string подпись;
        public bool ok;
        public string message;
    }
}
