using Newtonsoft.Json;

namespace qualavik.obledor.Model
{
    /// <summary>
    /// Данные заявления
    /// </summary>
    public class DocInfo
    {
        /// <summary>
        /// Имя файла
        /// </summary>
        [JsonProperty("fileName")]
        public string FileName { get; set; }

        /// <summary>
        /// Путь до файла
        /// </summary>
        [JsonProperty("path")]
        public string Path { get; set; }
    }
}
