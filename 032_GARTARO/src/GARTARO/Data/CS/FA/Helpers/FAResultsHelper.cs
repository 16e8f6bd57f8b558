using OBVEVO.Domain.FA;

namespace GARTARO.Data.CS.FA.Helpers {
    
    public static class FAResultsHelper {
        
        /// <summary>
        /// Index 0 of each array is the Пусто placeholder whose text is the open question shown
        /// before a choice is made; the remaining entries are the answers in display order.
        /// </summary>
        public static readonly Readable<Средств>[] Варианты_средств = new Readable<Средств>[] {
                new Readable<Средств>(Средств.Пусто, "достаточно или недостаточно?"),
                new Readable<Средств>(Средств.Достаточно, "достаточно"),
                new Readable<Средств>(Средств.Недостаточно, "недостаточно") };

        public static readonly Readable<Восстановить>[] Варианты_восстановить = new Readable<Восстановить>[] {
                new Readable<Восстановить>(Восстановить.Пусто, "возможно или невозможно?"),
                new Readable<Восстановить>(Восстановить.Возможно, "возможно"),
                new Readable<Восстановить>(Восстановить.Невозможно, "невозможно") };

        /// <summary>
        /// Средства_должника and Другие map to "средства должника" and "НЕ средства должника", so
        /// the readable text negates rather than names the other source.
        /// </summary>
        public static readonly Readable<Источник>[] Варианты_источника = new Readable<Источник>[] {
                new Readable<Источник>(Источник.Пусто, "средства должника или другие?"),
                new Readable<Источник>(Источник.Средства_должника, "средства должника"),
                new Readable<Источник>(Источник.Другие, "НЕ средства должника") };

        /// <summary>
        /// Ходатайствовать.Ввести appears four times, told apart only by Тип_процедуры; any lookup
        /// must match on both values, while the other motions pair with Тип_процедуры.Пусто.
        /// Observation and competitive proceedings apply to a debtor company, debt restructuring
        /// and asset sale to a citizen, which the texts reflect.
        /// </summary>
        public static readonly ReadableTo[] Варианты_ходатайствовать = new ReadableTo[] {
                new ReadableTo(Ходатайствовать.Пусто, Тип_процедуры.Пусто, "о переходе к другой процедуре или завершении текущей?"),
                new ReadableTo(Ходатайствовать.Нет, Тип_процедуры.Пусто, "Нет, ходатайствавать о чём то нецелесообразно"),
                new ReadableTo(Ходатайствовать.Продлить, Тип_процедуры.Пусто, "о продлении текущей процедуры"),
                new ReadableTo(Ходатайствовать.Завершить, Тип_процедуры.Пусто, "о завершении процедуры"),
                new ReadableTo(Ходатайствовать.Ввести, Тип_процедуры.Наблюдение, "о переходе к процедуре наблюдения"),
                new ReadableTo(Ходатайствовать.Ввести, Тип_процедуры.КонкурсноеПроизводство, "о признании должника банкротом и переходе к процедуре конкурсного производства"),
                new ReadableTo(Ходатайствовать.Ввести, Тип_процедуры.РеструктуризацияДолгов, "о переходе к процедуре реструктуризация долгов"),
                new ReadableTo(Ходатайствовать.Ввести, Тип_процедуры.РеализацияИмущества, "о признании гражданина банкротом и переходе к процедуре реализации имущества") };
    }
}
