using OBVEVO.Domain.FA;
using App.Resources;

namespace Persistence
{
    /// <summary>
    /// Наборы вариантов выбора для сведений об анализе финансового состояния должника
    /// </summary>
    public static class ChoiceTables
    {
        /// <summary>
        /// Варианты достаточности средств
        /// </summary>
        public static readonly LabeledOption<Средств>[] SeizableAssetOptions = new LabeledOption<Средств>[]
        {
            new LabeledOption<Средств>(Средств.Неопределено, StringTable.CYN()),
            new LabeledOption<Средств>(Средств.Достаточно, StringTable.CYn()),
            new LabeledOption<Средств>(Средств.Недостаточно, StringTable.CYO())
        };

        /// <summary>
        /// Варианты возможности восстановления платёжеспособности
        /// </summary>
        public static readonly LabeledOption<Восстановить>[] RecoveryOptions = new LabeledOption<Восстановить>[]
        {
            new LabeledOption<Восстановить>(Восстановить.Неопределено, StringTable.CYo()),
            new LabeledOption<Восстановить>(Восстановить.Возможно, StringTable.bGy()),
            new LabeledOption<Восстановить>(Восстановить.Невозможно, StringTable.bGZ())
        };

        /// <summary>
        /// Варианты источника средств
        /// </summary>
        public static readonly LabeledOption<Источник>[] AssetSourceOptions = new LabeledOption<Источник>[]
        {
            new LabeledOption<Источник>(Источник.Неопределено, StringTable.CYP()),
            new LabeledOption<Источник>(Источник.Средства_должника, StringTable.bGz()),
            new LabeledOption<Источник>(Источник.Не_средства_должника, StringTable.CYp())
        };

        /// <summary>
        /// Варианты ходатайства о процедуре
        /// </summary>
        public static readonly LabeledProcedureOption[] ProcedureRequestOptions = new LabeledProcedureOption[]
        {
            new LabeledProcedureOption(Ходатайствовать.Неопределено, Тип_процедуры.Неопределено, StringTable.CYQ()),
            new LabeledProcedureOption(Ходатайствовать.Нет, Тип_процедуры.Неопределено, StringTable.CYq()),
            new LabeledProcedureOption(Ходатайствовать.О_продлении_текущей_процедуры, Тип_процедуры.Неопределено, StringTable.CYR()),
            new LabeledProcedureOption(Ходатайствовать.О_завершении_процедуры, Тип_процедуры.Неопределено, StringTable.CYr()),
            new LabeledProcedureOption(Ходатайствовать.О_переходе_к_процедуре, Тип_процедуры.Н, StringTable.CYS()),
            new LabeledProcedureOption(Ходатайствовать.О_переходе_к_процедуре, Тип_процедуры.КП, StringTable.CYs()),
            new LabeledProcedureOption(Ходатайствовать.О_переходе_к_процедуре, Тип_процедуры.РД, StringTable.CYT()),
            new LabeledProcedureOption(Ходатайствовать.О_переходе_к_процедуре, Тип_процедуры.РИ, StringTable.CYt())
        };
    }

    /// <summary>
    /// Вариант выбора с подписью
    /// </summary>
    /// <typeparam name="T">Тип значения</typeparam>
    public class LabeledOption<T>
    {
        /// <summary>
        /// Значение
        /// </summary>
        internal T Value;
        /// <summary>
        /// Подпись
        /// </summary>
        internal string Label;

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="value">Значение</param>
        /// <param name="label">Подпись</param>
        internal LabeledOption(T value, string label)
        {
            // The fields are internal, so pages and the JSON serializer of the form never see
            // them; only the label is public, through ToString.
            this.Value = value;
            Label = label;
        }

        /// <summary>
        /// Подпись варианта
        /// </summary>
        public override string ToString()
        {
            // Lists and combo boxes show this text, and a null label shows as empty.
            return Label;
        }
    }

    /// <summary>
    /// Вариант ходатайства с типом процедуры
    /// </summary>
    public class LabeledProcedureOption : LabeledOption<Ходатайствовать>
    {
        /// <summary>
        /// Тип процедуры
        /// </summary>
        internal Тип_процедуры ProcedureType;

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="value">Ходатайство</param>
        /// <param name="procedureType">Тип процедуры</param>
        /// <param name="label">Подпись</param>
        internal LabeledProcedureOption(Ходатайствовать value, Тип_процедуры procedureType, string label)
            : base(value, label)
        {
            // The procedure type is meaningful only when the request is a transition to another
            // procedure.
            this.ProcedureType = procedureType;
        }
    }
}
