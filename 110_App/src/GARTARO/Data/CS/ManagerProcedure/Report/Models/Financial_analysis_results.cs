/*
 * Turns the saved financial-analysis results of a procedure into text for a report.
 * Загрузить_для_отчёта builds an object whose text fields are all null, reads the stored results
 * by procedure id and, if any exist, passes them to CopyFromTo. CopyFromTo maps each enum value to
 * a fixed Russian phrase and writes it into the report object. Enum values without a matching case
 * leave the field unchanged, so in the loaded object they stay null. CopyFromTo needs the target's
 * Ходатайствовать to be non-null, because it writes into it without a check.
 */
using GARTARO.Data.CS.FA.BO;
using OBVEVO.Data;
using OBVEVO.Domain.FA;
using System;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Результаты финансового анализа.
    /// </summary>
    public class РезультатыФинанализа
    {
       
        /// <summary>
        /// Покрытие расходов.
        /// </summary>
        public string Покрытие_расходов { get; set; }
      
        /// <summary>
        /// Способности должника восстановить платежеспособность.
        /// </summary>
        public string Восстановить_платежеспособность { get; set; }
       
        /// <summary>
        /// Ходатайствовать.
        /// </summary>
        public Ходатайствовать Ходатайствовать { get; set; }

        /// <summary>
        /// Загрузка сохранённых результатов ФА.
        /// </summary>
        /// <param name="manproc_id">ID процедуры.</param>
        /// <returns>Результаты.</returns>
        public static РезультатыФинанализа Загрузить_для_отчёта(Guid manproc_id)
        {
            // The nested Ходатайствовать object is created here because CopyFromTo writes into its
            // properties directly and would fail on null.
            РезультатыФинанализа рф = new РезультатыФинанализа
            {
                Покрытие_расходов = null,
                Восстановить_платежеспособность = null,
                Ходатайствовать = new Ходатайствовать 
                {
                    Введение_процедуры = null,
                    Источник_покрытия_расходов = null
                }
            };
            var рез = Storage.ReadForManProcId(DB.g_Connection, manproc_id);
            // When nothing is stored for this id, the caller still gets the object with every text
            // field null rather than a null result.
            if (рез != null)
                CopyFromTo(рез, рф);
            return рф;
        }

        /// <summary>
        /// Копирует результаты ФА в результаты для вставки в отчёт.
        /// </summary>
        /// <param name="результаты">Исходные результаты.</param>
        /// <param name="результаты_в_отчёте">Результаты в отчёте.</param>
        public static void CopyFromTo(Результаты результаты, РезультатыФинанализа результаты_в_отчёте)
        {
            // Values not listed in this switch, or in the ones below, leave the field as it was,
            // so after Загрузить_для_отчёта it remains null.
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
            // The procedure type is mapped only when the request is to move to another procedure;
            // for any other request Введение_процедуры keeps its earlier value, null when called
            // from Загрузить_для_отчёта.
            if (результаты.ходатайствовать == OBVEVO.Domain.FA.Ходатайствовать.О_переходе_к_процедуре)
            {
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
            // This switch runs whatever the request kind is, so the cost-coverage source can be
            // filled even when no transfer is requested.
            switch (результаты.источник)
            {
                case Источник.Средства_должника:
                    результаты_в_отчёте.Ходатайствовать.Источник_покрытия_расходов = "средства должника";
                    break;
                case Источник.Не_средства_должника:
                    // For a source other than the debtor's funds, the free-text value is copied
                    // unchanged, so it may itself be null or empty.
                    результаты_в_отчёте.Ходатайствовать.Источник_покрытия_расходов = результаты.другой_источник;
                    break;
            }
        }
    }
}
