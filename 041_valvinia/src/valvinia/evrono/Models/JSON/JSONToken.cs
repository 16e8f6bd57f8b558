using Newtonsoft.Json;

namespace valvinia.evrono.Models.JSON
{
    /// <summary>
    /// JSON для описания результата ответа
    /// про проверке токена авторизации
    /// </summary>
    public class JSONToken
    {
        /// <summary>
        /// When ok is false, the remaining fields are not meant to be read.
        /// </summary>
        public bool ok { get; set; }
        
        public int id_person { get; set; }
        
        public string access_token { get; set; }
        
        /// <summary>
        /// Expiry as Unix seconds; for example, 1700000000 plus 3600 gives a token that lives one
        /// hour longer.
        /// </summary>
        public long stop_unix_time { get; set; }
        
        public string for_token { get; set; }
        
        public string ui_page_url { get; set; }
    }
}
