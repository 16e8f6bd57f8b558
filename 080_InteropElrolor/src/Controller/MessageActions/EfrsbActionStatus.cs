namespace Interop.Elrolor.Controller.MessageActions
{
    /// <summary>
    /// Values are implicit and sequential from 0, so inserting a member renumbers every later one.
    /// The second attribute argument, true, marks only Success, AlreadyFilled and Skipped.
    /// </summary>
    public enum EfrsbActionStatus
    {
        /// <summary>
        /// Пустое, является значением по умолчанию, возвращается как признак того, что документ что-то не нашел (в lookup'ах) или вообще корявый
        /// </summary>
        [EfrsbStatus("NONE")]
        None = 0,

        /// <summary>
        /// Дейстие завершено успешно
        /// </summary>
        [EfrsbStatus("OK", true)]
        Success,

        /// <summary>
        /// Действие не выполнено, т.к. было выполнено ранее
        /// </summary>
        [EfrsbStatus("ALREADY-FILLED", true)]
        AlreadyFilled,

        /// <summary>
        /// Выполнение пропущено: ситуация предусмотренная
        /// </summary>
        [EfrsbStatus("SKIP", true)]
        Skipped,

        /// <summary>
        /// Выполнение пропущено: ситуация предусмотренная
        /// </summary>
        /// Например: нет необходимости поставить ссылку на ПЗ в поле "ссылка на ПЗ" ЗвГКИ
        [EfrsbStatus("NOT-FOUND")]
        NotFound,

        /// <summary>
        /// Ошибка: не появилось нужное сообщение в течение timeout
        /// </summary>
        [EfrsbStatus("NOT-APPEARED")]
        NotAppeared,

        /// <summary>
        /// Ошибка: не закончились срабатывания тригеров в интервале timeout
        /// </summary>
        [EfrsbStatus("TIMEOUT")]
        Timeout,

        /// <summary>
        /// Ошибка: указано некорректное значение
        /// </summary>
        [EfrsbStatus("INVALID")]
        InvalidInput,

        /// <summary>
        /// Иная ошибка, в данных ЕФРСБ или в данных Datamart или в сетевом соединении 
        /// </summary>
        [EfrsbStatus("FAIL")]
        Failed
    }
}
