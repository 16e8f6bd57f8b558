/*
 * Plain data carriers for the registry-formation part of a report. The first class holds
 * publication, notice and closing-date text, claim counters and the total claim amount. The second
 * wraps one of them together with a string named for the unit of the amounts. Neither class
 * validates its values, so counters can be negative and strings null.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models {
    public class ФормированиеРеестра     {
        private Публикация _публикация_о_введении;
        private string _уведомление_кредиторов;
        /// <summary>
        /// The closing date is stored as text rather than DateTime, so its format is whatever the
        /// source supplied and nothing here parses it.
        /// </summary>
        private string _дата_закрытия_реестра;
        /// <summary>
        /// Counters are long and start at 0, so an unset counter cannot be told apart from a real
        /// zero.
        /// </summary>
        private long _всего_рассмотрено_заявленных_требований;
        private long _заявлено_и_рассмотрено_возражений;
        private long _принято_решений_о_включении;
        private long _принято_решений_об_отказе;
        private long _количество_кредиторов_включенных_в_реестр;
        /// <summary>
        /// decimal keeps the money sum exact, and the value itself carries no unit.
        /// </summary>
        private decimal _общая_сумма_требований;

        public Публикация Публикация_о_введении
        {
            get { return _публикация_о_введении; }
            set { _публикация_о_введении = value; }
        }

        public string Уведомление_кредиторов
        {
            get { return _уведомление_кредиторов; }
            set { _уведомление_кредиторов = value; }
        }

        public string Дата_закрытия_реестра
        {
            get { return _дата_закрытия_реестра; }
            set { _дата_закрытия_реестра = value; }
        }

        public long Всего_рассмотрено_заявленных_требований
        {
            get { return _всего_рассмотрено_заявленных_требований; }
            set { _всего_рассмотрено_заявленных_требований = value; }
        }

        public long Заявлено_и_рассмотрено_возражений
        {
            get { return _заявлено_и_рассмотрено_возражений; }
            set { _заявлено_и_рассмотрено_возражений = value; }
        }

        public long Принято_решений_о_включении
        {
            get { return _принято_решений_о_включении; }
            set { _принято_решений_о_включении = value; }
        }

        public long Принято_решений_об_отказе
        {
            get { return _принято_решений_об_отказе; }
            set { _принято_решений_об_отказе = value; }
        }

        public long Количество_кредиторов_включенных_в_реестр
        {
            get { return _количество_кредиторов_включенных_в_реестр; }
            set { _количество_кредиторов_включенных_в_реестр = value; }
        }

        public decimal Общая_сумма_требований
        {
            get { return _общая_сумма_требований; }
            set { _общая_сумма_требований = value; }
        }
    }

    /// <summary>
    /// Exposes public fields rather than properties; Newtonsoft.Json includes public fields by
    /// default, so both fields take part if this class is serialized.
    /// </summary>
    public class ОбновлениеДанныхОФормированииРеестра
    {
        public ФормированиеРеестра Формирование_реестра;
        public string Суммы_указаны_в;
    }
}
