/*
 * Turns a domain Результаты record into display strings for the report's financial-analysis
 * conclusions. Both Загрузить_для_отчёта overloads build a blank object whose strings are null but
 * whose Ходатайствовать block already exists. They fill it through CopyFromTo when a record is
 * present and then return it. One overload reads the record with Storage.ReadForManProcId on the
 * shared DB.g_Connection; the other takes the record directly. Callers therefore always get a
 * non-null result, with null strings for anything unknown.
 */
using System;
using GARTARO.Data.CS.FA.BO;
using OBVEVO.Data;
using OBVEVO.Domain.FA;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class РезультатыФинанализа
    {
        public string Покрытие_расходов { get; set; }
        public string Восстановить_платежеспособность { get; set; }
        public Ходатайствовать Ходатайствовать { get; set; }

        /// <summary>
        /// Looks up the stored record by procedure id; when none is found, the blank result is
        /// returned instead of null.
        /// </summary>
        public static РезультатыФинанализа Загрузить_для_отчёта(Guid manproc_id)
        {
            // Ходатайствовать must exist before CopyFromTo runs, because CopyFromTo writes into
            // its fields without a null check.
            var результаты_в_отчёте = new РезультатыФинанализа
            {
                Покрытие_расходов = null,
                Восстановить_платежеспособность = null,
                Ходатайствовать = new Ходатайствовать
                {
                    Введение_процедуры = null,
                    Источник_покрытия_расходов = null
                }
            };
            var результаты = Storage.ReadForManProcId(DB.g_Connection, manproc_id);
            if (null != результаты)
            {
                CopyFromTo(результаты, результаты_в_отчёте);
            }
            return результаты_в_отчёте;
        }

        /// <summary>
        /// Same as the id overload, but uses an already loaded record with no database read; a null
        /// record yields the blank result.
        /// </summary>
        public static РезультатыФинанализа Загрузить_для_отчёта(OBVEVO.Domain.FA.Результаты результаты)
        {
            var результаты_в_отчёте = new РезультатыФинанализа()
            {
                Покрытие_расходов = null,
                Восстановить_платежеспособность = null,
                Ходатайствовать = new Ходатайствовать
                {
                    Введение_процедуры = null,
                    Источник_покрытия_расходов = null
                }
            };
            if (null != результаты)
            {
                CopyFromTo(результаты, результаты_в_отчёте);
            }
            return результаты_в_отчёте;
        }


        /// <summary>
        /// Maps each listed case to a fixed Russian phrase. Any value not listed in a switch leaves
        /// the target field unchanged, which is null when called from the loaders. The target's
        /// Ходатайствовать must be non-null whenever перейти_к or источник hits a handled case.
        /// </summary>
        public static void CopyFromTo(Результаты результаты, РезультатыФинанализа результаты_в_отчёте)
        {
            switch (результаты.средств)
            {
                case Средств.Достаточно:
                    результаты_в_отчёте.Покрытие_расходов = "средств достаточно";
                    break;
                case Средств.Недостаточно:
                    результаты_в_отчёте.Покрытие_расходов = "средств недостаточно";
                    break;
            }
            switch (результаты.восстановить)
            {
                case Восстановить.Возможно:
                    результаты_в_отчёте.Восстановить_платежеспособность = "возможно";
                    break;
                case Восстановить.Невозможно:
                    результаты_в_отчёте.Восстановить_платежеспособность = "невозможно";
                    break;
            }
            // Введение_процедуры is filled only for a transition request.
            // OBVEVO.Domain.FA.Ходатайствовать is written in full to tell the domain value apart
            // from the report's own Ходатайствовать type and property.
            if (результаты.ходатайствовать == OBVEVO.Domain.FA.Ходатайствовать.О_переходе_к_процедуре)
            {
                // For example, перейти_к = Тип_процедуры.КП gives "Конкурсное производство".
                switch (результаты.перейти_к)
                {
                    case Тип_процедуры.Н:
                        результаты_в_отчёте.Ходатайствовать.Введение_процедуры = "Наблюдение";
                        break;
                    case Тип_процедуры.КП:
                        результаты_в_отчёте.Ходатайствовать.Введение_процедуры = "Конкурсное производство";
                        break;
                    case Тип_процедуры.РД:
                        результаты_в_отчёте.Ходатайствовать.Введение_процедуры = "Реструктуризация долгов";
                        break;
                    case Тип_процедуры.РИ:
                        результаты_в_отчёте.Ходатайствовать.Введение_процедуры = "Реализация имущества";
                        break;
                    case Тип_процедуры.ВУ:
                        результаты_в_отчёте.Ходатайствовать.Введение_процедуры = "Внешнее управление";
                        break;
                }
            }
            // This runs regardless of the check above, so a coverage source can be set even when
            // no procedure is requested.
            switch (результаты.источник)
            {
                case Источник.Средства_должника:
                    результаты_в_отчёте.Ходатайствовать.Источник_покрытия_расходов = "средства должника";
                    break;
                case Источник.Не_средства_должника:
                    // Copies другой_источник as is, so this field can still end up null or empty.
                    результаты_в_отчёте.Ходатайствовать.Источник_покрытия_расходов = результаты.другой_источник;
                    break;
            }
        }
    }
}
