namespace valvinia.rmyf.service
{
    using wbi = valvinia.wbi;

    public class url
    {
        /// <summary>
        /// Prefix for auth calls; function paths are appended to it.
        /// </summary>
        public string auth; // Базовый URL-прификс обращений к функциям API auth-а фрагмента РМИЯФ
        public string api; // Базовый URL-прификс обращений к функциям API планово-отчётного цикла РМИЯФ
    }

    /// <summary>
    /// Задержки между обращениями к API
    /// </summary>
    public class Пауза_секунд
    {
        /// <summary>
        /// All pauses are whole seconds; zero means no wait.
        /// </summary>
        public int после_заказа; // после заказа
        public int между_запросами_результата; // между запросами результата
        /// <summary>
        /// After this many seconds without a result, the order is marked hopeless.
        /// </summary>
        public int до_пометки_заказа_безнадёжным; // до пометки заказа безнадёжным
    }

    public class info
    {
        public url url; // сохранено в качестве постоянной части
        public brilevan.АУ ау;
        /// <summary>
        /// Token text is stored and sent back unchanged, never parsed here.
        /// </summary>
        public string access_token; // дословно сохраняется как передано в теле функций
        public string access_token_time; // дословно сохраняется как передано в теле функций

        public Пауза_секунд Пауза_секунд; // целыми числами секунд
        /// <summary>
        /// Example: with 31 here, a 40-day span is refused unless it fully contains a calendar
        /// month.
        /// </summary>
        public int Максимальное_количество_дней_в_периоде; // число календарных дней периода не может быть больше указанного, если не содержит целиком календарный месяц
    }

    /// <remarks>данные в формате, который возвращает /api/auth</remarks>
    public class auth
    {
        public string access_token; // дословно сохраняется как передано в теле функций
        public string access_token_time; // дословно сохраняется как передано в теле функций
    }
}
