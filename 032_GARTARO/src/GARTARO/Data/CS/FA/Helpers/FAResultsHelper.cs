using OBVEVO.Domain.FA;

namespace GARTARO.Data.CS.FA.Helpers {
    
    public static class FAResultsHelper {
        
        /// <summary>
        /// Index 0 of each array is the Неопределено placeholder whose text is the open question shown
        /// before a choice is made; the remaining entries are the answers in display order.
        /// </summary>
        public static readonly Readable<Средств>[] Варианты_средств = new Readable<Средств>[] {
                new Readable<Средств>(Средств.Неопределено, "достаточно или недостаточно?"),
                new Readable<Средств>(Средств.Достаточно, "достаточно"),
                new Readable<Средств>(Средств.Недостаточно, "недостаточно") };

        public static readonly Readable<Восстановить>[] Варианты_восстановить = new Readable<Восстановить>[] {
                new Readable<Восстановить>(Восстановить.Неопределено, "возможно или невозможно?"),
                new Readable<Восстановить>(Восстановить.Возможно, "возможно"),
                new Readable<Восстановить>(Восстановить.Невозможно, "невозможно") };

        /// <summary>
        /// Средства_должника and Не_средства_должника map to "средства должника" and "НЕ средства должника", so
        /// the readable text negates rather than names the other source.
        /// </summary>
        public static readonly Readable<Источник>[] Варианты_источника = new Readable<Источник>[] {
                new Readable<Источник>(Источник.Неопределено, "средства должника или другие?"),
                new Readable<Источник>(Источник.Средства_должника, "средства должника"),
                new Readable<Источник>(Источник.Не_средства_должника, "НЕ средства должника") };

        /// <summary>
        /// Ходатайствовать.О_переходе_к_процедуре appears four times, told apart only by Тип_процедуры; any lookup
        /// must match on both values, while the other motions pair with Тип_процедуры.Неопределено.
        /// Observation and competitive proceedings apply to a debtor company, debt restructuring
        /// and asset sale to a citizen, which the texts reflect.
        /// </summary>
        public static readonly ReadableTo[] Варианты_ходатайствовать = new ReadableTo[] {
                new ReadableTo(Ходатайствовать.Неопределено, Тип_процедуры.Неопределено, "о переходе к другой процедуре или завершении текущей?"),
                new ReadableTo(Ходатайствовать.Нет, Тип_процедуры.Неопределено, "Нет, ходатайствавать о чём то нецелесообразно"),
                new ReadableTo(Ходатайствовать.О_продлении_текущей_процедуры, Тип_процедуры.Неопределено, "о продлении текущей процедуры"),
                new ReadableTo(Ходатайствовать.О_завершении_процедуры, Тип_процедуры.Неопределено, "о завершении процедуры"),
                new ReadableTo(Ходатайствовать.О_переходе_к_процедуре, Тип_процедуры.Н, "о переходе к процедуре наблюдения"),
                new ReadableTo(Ходатайствовать.О_переходе_к_процедуре, Тип_процедуры.КП, "о признании должника банкротом и переходе к процедуре конкурсного производства"),
                new ReadableTo(Ходатайствовать.О_переходе_к_процедуре, Тип_процедуры.РД, "о переходе к процедуре реструктуризация долгов"),
                new ReadableTo(Ходатайствовать.О_переходе_к_процедуре, Тип_процедуры.РИ, "о признании гражданина банкротом и переходе к процедуре реализации имущества") };

        /// <summary>
        /// The text of the variant that holds the value; a petition variant that names a procedure
        /// must name the given one too. A value no variant holds gives the placeholder's text.
        /// </summary>
        public static string GetEnumDes<T>(T value, Readable<T>[] variants, Тип_процедуры procedure)
        {
            foreach (var variant in variants)
            {
                var to = variant as ReadableTo;
                if (Equals(variant.Value, value) && (to == null || to.Procedure == Тип_процедуры.Неопределено || to.Procedure == procedure))
                    return variant.text;
            }
            return variants[0].text;
        }
    }
}
