/*
 * One receiver list entry: id, display text and a ReceiverData payload.
 */
using Newtonsoft.Json;

namespace valvinia.evrono.Models
{
    public class ResultReceiver
    {
        public int id { get; set; }
        public string text { get; set; }
        public valvinia.evrono.Models.ReceiverData data { get; set; }
    }
}
