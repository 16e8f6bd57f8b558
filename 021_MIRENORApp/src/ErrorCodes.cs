namespace MIRENOR.App
{
    /// <summary>
    /// Коды завершения приложения.
    /// </summary>
    enum ErrorCodes : int
    {
        /// <summary>
        /// Ошибка
        /// </summary>
        Error = -1,

        /// <summary>
        /// Успешное завершение
        /// </summary>
        Success = 0,

        /// <summary>
        /// Отменено
        /// </summary>
        Cancelled = 1,

        /// <summary>
        /// Лицензия недействительна
        /// </summary>
        LicenseNotValid = 2,

        /// <summary>
        /// Закрыто, так как приложение уже запущено
        /// </summary>
        ClosedByMutex = 3,
    }
}
