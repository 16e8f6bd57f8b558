namespace GARTARO.Data.CS.AnalysisOfCompletedProcedure.Model
{
    using Newtonsoft.Json;

    /// <summary>
    /// Параметры формирования pdf-файла.
    /// </summary>
    public class GenerationParametersInPdf
    {
        /// <summary>
        /// Получает или задает значение, указывающее, открывать
        /// ли pdf-файл после сохранения.
        /// </summary>
        [JsonProperty("openAfterSave")]
        public bool OpenAfterSave { get; set; }

        /// <summary>
        /// Получает или задает путь для сохранения,
        /// выбранный пользователем.
        /// </summary>
        [JsonProperty("pathToSave")]
        public string PathToSave { get; set; }

        /// <summary>
        /// Получает или задает значение, указывающее, поставить ли подпись АУ
        /// в печатную форму.
        /// </summary>
        [JsonProperty("addSignatureAU")]
        public bool AddSignatureAU { get; set; }
    }
}
