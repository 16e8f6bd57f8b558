namespace MIRENOR.App.Domain
{
    /// <summary>
    /// The flags are independent; for example IsCancelled may be set while IsExtracted stays false.
    /// </summary>
    class ZipExtractResult
    {
        /// <summary>
        /// Архив был извлечён.
        /// </summary>
        public bool IsExtracted { get; set; }

        /// <summary>
        /// Путь к zip файлу
        /// </summary>
        public string ZipFilePath { get; set; }

        /// <summary>
        /// Архив готов к отправке.
        /// </summary>
        public bool IsReadyForSend { get; set; }

        /// <summary>
        /// Операция была отменена.
        /// </summary>
        public bool IsCancelled { get; set; }
    }
}
