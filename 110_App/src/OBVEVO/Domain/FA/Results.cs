/*
 * Holds the conclusions of an analysis. These are whether funds suffice, whether restoring is
 * possible, what to petition for, the funding source, the procedure to move to, and a free-text
 * other source. The class maps procedure names to Тип_процедуры and fills defaults for a given
 * procedure. It copies results, merges an analysis result into a report result, checks
 * completeness, and round-trips through a flat string dictionary serialized as JSON.
 * Что_после_анализа performs the merge and tells the caller whether the report now needs saving,
 * and whether confirmation is needed first.
 */
using System;
using System.Collections.Generic;
using System.Web.Script.Serialization;

namespace OBVEVO.Domain.FA
{
    /// 
    /// Результаты анализа отчёта о ходе реализации имущества
    /// 
    public class Результаты
    {
        public Средств средств;
        public Восстановить восстановить;
        public Ходатайствовать ходатайствовать;
        public Источник источник;
        public Тип_процедуры перейти_к;
        public String другой_источник;

        /// <summary>
        /// Matches the exact procedure name, including case and spaces. Any other text, including
        /// null, returns Неопределено instead of throwing.
        /// </summary>
        public static Тип_процедуры По_названию(String name)
        {
            switch (name)
            {
                case "Наблюдение":
                    return Тип_процедуры.Н;
                case "Конкурсное производство":
                    return Тип_процедуры.КП;
                case "Реструктуризация долгов":
                    return Тип_процедуры.РД;
                case "Реализация имущества":
                    return Тип_процедуры.РИ;
                case "Внешнее управление":
                    return Тип_процедуры.ВУ;
            }
            return Тип_процедуры.Неопределено;
        }

        /// <summary>
        /// The next procedure comes from Следующая_процедура. Passing Неопределено or an unlisted
        /// type therefore throws after the other five fields have already been overwritten.
        /// </summary>
        public void Указать_по_умолчанию_для_процедуры(Тип_процедуры тип)
        {
            средств = Средств.Достаточно;
            восстановить = Восстановить.Невозможно;
            ходатайствовать = Ходатайствовать.О_переходе_к_процедуре;
            источник = Источник.Неопределено;
            другой_источник = "";
            перейти_к = Следующая_процедура(тип);
        }

        /// <summary>
        /// Copies all six fields. Both arguments must be non-null, and passing the same instance
        /// twice changes nothing.
        /// </summary>
        public static void CopyFromTo(Результаты from, Результаты to)
        {
            to.средств = from.средств;
            to.восстановить = from.восстановить;
            to.ходатайствовать = from.ходатайствовать;
            to.источник = from.источник;
            to.другой_источник = from.другой_источник;
            to.перейти_к = from.перейти_к;
        }

        /// <summary>
        /// Н and ВУ lead to КП, and РД leads to РИ. КП and РИ map to themselves. Неопределено and
        /// any other value fall to the default branch and throw.
        /// </summary>
        public static Тип_процедуры Следующая_процедура(Тип_процедуры тип)
        {
            switch (тип)
            {
                case Тип_процедуры.Н:
                    return Тип_процедуры.КП;
                case Тип_процедуры.КП:
                    return Тип_процедуры.КП;
                case Тип_процедуры.РД:
                    return Тип_процедуры.РИ;
                case Тип_процедуры.РИ:
                    return Тип_процедуры.РИ;
                case Тип_процедуры.ВУ:
                    return Тип_процедуры.КП;
                default:
                    throw new Exception(string.Format("неизвестный тип процедуры {0}", тип));
            }
        }

        /// <summary>
        /// The result of a merge: save after confirmation, save without it, or nothing changed and
        /// there is nothing to save.
        /// </summary>
        public enum после_анализа
        {
            сохранить_после_подтверждения,
            сохранить_без_подтверждения,
            не_сохранять
        };

        /// <summary>
        /// Once confirmation is required it stays required. The result is
        /// сохранить_после_подтверждения if подтвердить is true or r already asks for it, otherwise
        /// сохранить_без_подтверждения. This upgrades an earlier не_сохранять to a save.
        /// </summary>
        private static после_анализа сохранить_подтвердив_если(bool подтвердить, после_анализа r)
        {
            if (подтвердить || r == после_анализа.сохранить_после_подтверждения)
                return после_анализа.сохранить_после_подтверждения;
            else
                return после_анализа.сохранить_без_подтверждения;
        }

        /// <summary>
        /// For each field, copies the analysis value into для_отчёта in place when it is defined
        /// and differs from the report's value. An undefined analysis value never clears a report
        /// value. Filling a report field that was Неопределено needs no confirmation, but
        /// overwriting a defined value does. Example: the report has средств Неопределено and the
        /// analysis has Достаточно, so the result is сохранить_без_подтверждения. If another field
        /// then replaces a defined report value, the result becomes сохранить_после_подтверждения.
        /// </summary>
        public static после_анализа Что_после_анализа(Результаты из_анализа, Результаты для_отчёта)
        {
            после_анализа r = после_анализа.не_сохранять;
            if (из_анализа.средств != для_отчёта.средств && из_анализа.средств != Средств.Неопределено)
            {
                r = сохранить_подтвердив_если(для_отчёта.средств != Средств.Неопределено, r);
                для_отчёта.средств = из_анализа.средств;
            }
            if (из_анализа.восстановить != для_отчёта.восстановить && из_анализа.восстановить != Восстановить.Неопределено)
            {
                r = сохранить_подтвердив_если(для_отчёта.восстановить != Восстановить.Неопределено, r);
                для_отчёта.восстановить = из_анализа.восстановить;
            }
            if (из_анализа.ходатайствовать != для_отчёта.ходатайствовать
                && из_анализа.ходатайствовать != Ходатайствовать.Неопределено)
            {
                r = сохранить_подтвердив_если(для_отчёта.ходатайствовать != Ходатайствовать.Неопределено, r);
                для_отчёта.ходатайствовать = из_анализа.ходатайствовать;
            }
            if (из_анализа.источник != для_отчёта.источник && из_анализа.источник != Источник.Неопределено)
            {
                r = сохранить_подтвердив_если(для_отчёта.источник != Источник.Неопределено, r);
                для_отчёта.источник = из_анализа.источник;
            }
            if (из_анализа.перейти_к != для_отчёта.перейти_к
                && из_анализа.перейти_к != Тип_процедуры.Неопределено)
            {
                r = сохранить_подтвердив_если(для_отчёта.перейти_к != Тип_процедуры.Неопределено, r);
                для_отчёта.перейти_к = из_анализа.перейти_к;
            }
            // For the free-text field, null and empty both count as undefined. Text in the
            // analysis replaces a null or empty report value without confirmation, but replaces
            // non-empty report text only with confirmation.
            if (из_анализа.другой_источник != для_отчёта.другой_источник
                && !string.IsNullOrEmpty(из_анализа.другой_источник))
            {
                r = сохранить_подтвердив_если(!string.IsNullOrEmpty(для_отчёта.другой_источник), r);
                для_отчёта.другой_источник = из_анализа.другой_источник;
            }
            return r;
        }

        /// <summary>
        /// Проверить, что анализа оформлен, а значит готов к записи в БД, например.
        /// </summary>
        public bool Valid()
        {
            // перейти_к is not part of this check. The other-source text is required only when
            // источник is Не_средства_должника.
            return средств != Средств.Неопределено
                && восстановить != Восстановить.Неопределено
                && ходатайствовать != Ходатайствовать.Неопределено
                && источник != Источник.Неопределено
                && (источник != Источник.Не_средства_должника
                    || !String.IsNullOrEmpty(другой_источник));
        }

        /// <summary>
        /// Writes each enum by member name, not by number, so FromJSON can parse it back. For a
        /// value with no named member, Enum.GetName returns null, and the entry is serialized as
        /// null.
        /// </summary>
        public String ToJSON()
        {
            Dictionary<String, String> items = new Dictionary<String, String>();
            items.Add("средств", Enum.GetName(typeof(Средств), средств));
            items.Add("восстановить", Enum.GetName(typeof(Восстановить), восстановить));
            items.Add("ходатайствовать", Enum.GetName(typeof(Ходатайствовать), ходатайствовать));
            items.Add("источник", Enum.GetName(typeof(Источник), источник));
            items.Add("перейти_к", Enum.GetName(typeof(Тип_процедуры), перейти_к));
            items.Add("другой_источник", другой_источник);

            JavaScriptSerializer jss = new JavaScriptSerializer();
            return jss.Serialize(items);
        }

        /// <summary>
        /// A missing key keeps the field at its default value. Enum.TryParse is case-sensitive,
        /// accepts numeric strings, and on failure writes the enum's default value.
        /// </summary>
        public static Результаты FromJSON(String json_text)
        {
            JavaScriptSerializer jss = new JavaScriptSerializer();
            var items = jss.Deserialize<Dictionary<String, String>>(json_text);

            Результаты r = new Результаты();
            String item;
            if (items.TryGetValue("средств", out item))
                Enum.TryParse(item, out r.средств);
            if (items.TryGetValue("восстановить", out item))
                Enum.TryParse(item, out r.восстановить);
            if (items.TryGetValue("ходатайствовать", out item))
                Enum.TryParse(item, out r.ходатайствовать);
            if (items.TryGetValue("источник", out item))
                Enum.TryParse(item, out r.источник);
            if (items.TryGetValue("перейти_к", out item))
                Enum.TryParse(item, out r.перейти_к);
            // When the key is absent, TryGetValue writes null here. Valid then fails whenever
            // источник is Не_средства_должника.
            items.TryGetValue("другой_источник", out r.другой_источник);
            return r;
        }
    }
}
