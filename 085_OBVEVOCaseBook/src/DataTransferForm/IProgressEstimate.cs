namespace OBVEVO.CaseBook.DataTransferForm
{
    /// <summary>
    /// Интерфейс, отвечающий за возвращение статуса обработки провайдера.
    /// </summary>
    internal interface IProgressEstimate
    {
        /// <summary>
        /// Процент прогресса обработки: от 0 до 100.
        /// </summary>
        int Progress { get; }

        /// <summary>
        /// Ожидаемое оставшееся время выполнения текущего провайдера.
        /// </summary>
        long RemainTime { get; }

        /// <summary>
        /// Метод переоценки текущих этапов обработки на основании событий,
        /// выкинутых обрабатываемыми группами.
        /// </summary>
        /// <param name="message">
        /// Сообщение, описывающее процесс, переданные вызвавшей провайдер стороной.
        /// </param>
        void EstimateProgress(string message);
    }
}
