/*
 * Builds the Russian text of a petition to extend the property-sale procedure from a ViewFlags
 * combination. FormatEnum handles a few exact combinations directly. None gives a template filled
 * with blank dashes. Highlighted alone gives a request paragraph with the caller's reasons. Docked
 * alone gives the base paragraph with the manager-release reason, and Docked|Highlighted gives
 * both paragraphs. For other combinations, Получить_перечень_причин turns each remaining flag into
 * a reason phrase. The phrases are joined into the "not completed, namely" paragraph, and the
 * Docked paragraph and the request paragraph are appended after blank lines.
 */
namespace App.Dialogs2 {
    using System;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// Формирование текста ходатайства о продлении процедуры БПГ
    /// </summary>
    public class ExtensionReasonBuilder : App.Persistence.EnumTextBuilder<ViewFlags>
    {   
        /// <summary>
        /// Its {0} takes a phrase in the instrumental case, to follow "в связи с". Here it is
        /// filled only with the manager-release phrase for the Docked flag.
        /// </summary>
        private const string Базовый_текст = 
            "До настоящего времени не все мероприятия процедуры реализации имущества гражданина," +
            " предусмотренные Федеральным законом от 26.10.2002 N 127-ФЗ «О несостоятельности (банкротстве)», завершены в связи с {0}.";
        /// <summary>
        /// {0} receives either "Настоящим" or "Также настоящим", depending on whether the request
        /// stands alone. {1} receives the caller's reasons, or dashes when they are blank.
        /// </summary>
        private const string Текст_При_установленной_уважительной_причине = @"{0} заявлением прошу продлить срок процедуры " +
            "реализации имущества гражданина в связи с {1}.";
        /// <summary>
        /// {0} receives the joined reason list, or dashes when the list is empty.
        /// </summary>
        private const string Текст_При_не_установленной_уважительной_причине = 
            "До настоящего времени не все мероприятия процедуры реализации имущества гражданина," +
            " предусмотренные Федеральным законом от 26.10.2002 N 127-ФЗ «О несостоятельности (банкротстве)»," +
            " завершены, а именно: {0}.";
        private const string Текст_Б = "Кроме того, необходимость продления срока процедуры реализации имущества гражданина обусловлена тем, что {0}.";
        /// <summary>
        /// Placed only before the last reason of a list with two or more items. The earlier items
        /// use the caller's separator.
        /// </summary>
        private const string Соединитель = ", а также в связи с ";
        private const string Текст_Уважительность_причин = "Настоящим";
        private const string Текст_Без_уважительных_причин = "Также настоящим";
        /// <summary>
        /// Blank line for hand filling, used wherever no reason text is available.
        /// </summary>
        private const string Прочерки_для_звержки = "____________________________________";

        /// <summary>
        /// Each phrase is in the instrumental case so it reads correctly after "в связи с" or the
        /// caller's separator.
        /// </summary>
        private const string Непредоставлением_государственными_органами_всех_ответов_на_запросы_финансового_управляющего = "непредоставлением государственными органами всех ответов на запросы финансового управляющего";
        private const string Необходимость_проведения_мероприятий_по_розыску_имущества = "необходимостью проведения мероприятий по розыску имущества";
        private const string Необходимость_проведения_мероприятий_по_оценке_имущества_должника = "необходимостью проведения оценки имущества должника";
        private const string Необходимость_рассмотрения_дела_о_разделе_совместно_нажитого_имущества_супругов = "необходимостью рассмотрения дела о разделе совместно нажитого имущества";
        private const string Необходимость_завершения_мероприятий_по_реализации_выявленного_имущества_должника = "необходимостью завершения мероприятий по реализации выявленного имущества должника";
        private const string Невозможность_проведения_анализа_сделок_должника_на_момент_подачи_Ходатайства = "невозможностью проведения анализа сделок должника на момент подачи настоящего Ходатайства";
        private const string Наличие_оснований_для_оспаривания_сделок_должника = "наличием оснований для оспаривания сделок должника";
        private const string Необходимость_проведения_собрания_кредиторов = "необходимостью проведения собрания кредиторов, назначенного на ___________";
        private const string Необходимость_рассмотрения_заявленного_кредитором_требования = "необходимостью рассмотрения заявленного кредитором требования";
        private const string Необходимость_завершения_расчетов_с_кредиторами = "необходимостью завершения расчетов с кредиторами";
        private const string Ходатайство_об_освобождении_финансового_управляющего_от_исполнения_возложенных_на_него_обязанностей = "подачей в Арбитражный суд ходатайства об освобождении финансового управляющего от исполнения возложенных на него обязанностей в деле о банкротстве";

        /// <summary>
        /// Получения текста ходатайства
        /// </summary>
        /// <param name="причина"> Причины продления процедуры </param>
        /// <param name="причины">Перечень причин, указываемых в ходатайстве</param>
        /// <param name="причиныСоединитель">Соединеитель для перечня причин</param>
        protected override string FormatEnum(ViewFlags причина, string причины = null, string причиныСоединитель = ", ")
        {
            // Exactly None ignores the caller's reasons and returns the "namely" paragraph with
            // dashes.
            if (причина == ViewFlags.None)
                return string.Format(Текст_При_не_установленной_уважительной_причине, Прочерки_для_звержки);
            var причиныТекст = string.Empty;
            // Highlighted as the only flag makes the request the whole text, opening with
            // "Настоящим". Combined with other flags, the request paragraph opens with "Также
            // настоящим" and is appended last.
            if (причина == ViewFlags.Highlighted)
                return string.Format(Текст_При_установленной_уважительной_причине, Текст_Уважительность_причин,
                    string.IsNullOrWhiteSpace(причины) ? Прочерки_для_звержки : причины);
            if (причина.HasFlag(ViewFlags.Highlighted))
                причиныТекст = string.Format(Текст_При_установленной_уважительной_причине, Текст_Без_уважительных_причин,
                    string.IsNullOrWhiteSpace(причины) ? Прочерки_для_звержки : причины);
            // Holds the Docked paragraph when Docked appears together with list flags, so it can
            // be appended after the list paragraph.
            var причиныНернакопления = string.Empty;
            if (причина == ViewFlags.Docked)
                return string.Format(Базовый_текст, Ходатайство_об_освобождении_финансового_управляющего_от_исполнения_возложенных_на_него_обязанностей);
            // Exactly Docked|Highlighted skips the reason list: the Docked paragraph comes first,
            // then the request paragraph from the step above.
            if (причина == (ViewFlags.Docked | ViewFlags.Highlighted))
            {
                причиныНернакопления = string.Format(Базовый_текст, Ходатайство_об_освобождении_финансового_управляющего_от_исполнения_возложенных_на_него_обязанностей);
                return причиныНернакопления + Environment.NewLine + Environment.NewLine + причиныТекст;
            }
            // Docked combined with list flags: this paragraph goes between the list paragraph and
            // the request paragraph.
            if (причина.HasFlag(ViewFlags.Docked))
                причиныНернакопления = string.Format(Базовый_текст, Ходатайство_об_освобождении_финансового_управляющего_от_исполнения_возложенных_на_него_обязанностей);
            // Docked and Highlighted have no entry in this list. For example, Docked|Visible
            // yields a one-item list.
            var перечислениеПричин = Получить_перечень_причин(причина);
            string окончательнаяПричина = string.Empty;
            // Example: Visible|Locked|Pinned gives [A, B, C]. C is taken off, A and B are joined
            // as "A, B", and the result is "A, B, а также в связи с C". A one-item list is used as
            // is, without the connector.
            if (перечислениеПричин.Count > 1)
            {
                окончательнаяПричина = перечислениеПричин.Last();
                перечислениеПричин.Remove(окончательнаяПричина);
            }
            var итоговоеПеречислениеПричин = string.Join(причиныСоединитель, перечислениеПричин);
            if (!string.IsNullOrEmpty(окончательнаяПричина))
                итоговоеПеречислениеПричин +=  Соединитель + окончательнаяПричина;
            // If no flag mapped to a phrase, the list is empty and the dashes fill the template.
            итоговоеПеречислениеПричин = string.Format(Текст_При_не_установленной_уважительной_причине, 
                string.IsNullOrEmpty(итоговоеПеречислениеПричин) ? Прочерки_для_звержки : итоговоеПеречислениеПричин);
            // Final order is the list paragraph, then the Docked paragraph, then the request, each
            // separated by one blank line.
            if (!string.IsNullOrEmpty(причиныНернакопления))
                итоговоеПеречислениеПричин += Environment.NewLine + Environment.NewLine + причиныНернакопления;
            if (!string.IsNullOrEmpty(причиныТекст))
                итоговоеПеречислениеПричин += Environment.NewLine + Environment.NewLine + причиныТекст;
            return итоговоеПеречислениеПричин;
        }

        /// <summary>
        /// Tests each flag independently. The phrase order follows the order of these checks, not
        /// the numeric flag values.
        /// </summary>
        private List<string> Получить_перечень_причин(ViewFlags причина)
        {
            var перечисление = new List<string>();
            if (причина.HasFlag(ViewFlags.Visible))
                перечисление.Add(Непредоставлением_государственными_органами_всех_ответов_на_запросы_финансового_управляющего);
            if (причина.HasFlag(ViewFlags.Enabled))
                перечисление.Add(Необходимость_завершения_мероприятий_по_реализации_выявленного_имущества_должника);
            if (причина.HasFlag(ViewFlags.ReadOnly))
                перечисление.Add(Необходимость_проведения_мероприятий_по_розыску_имущества);            
            if (причина.HasFlag(ViewFlags.Locked))
                перечисление.Add(Необходимость_проведения_мероприятий_по_оценке_имущества_должника);
            if (причина.HasFlag(ViewFlags.Hidden))
                перечисление.Add(Необходимость_рассмотрения_дела_о_разделе_совместно_нажитого_имущества_супругов);
            if (причина.HasFlag(ViewFlags.Selected))
                перечисление.Add(Невозможность_проведения_анализа_сделок_должника_на_момент_подачи_Ходатайства);
            if (причина.HasFlag(ViewFlags.Focused))
                перечисление.Add(Наличие_оснований_для_оспаривания_сделок_должника);
            if (причина.HasFlag(ViewFlags.Expanded))
                перечисление.Add(Необходимость_проведения_собрания_кредиторов);            
            if (причина.HasFlag(ViewFlags.Collapsed))
                перечисление.Add(Необходимость_рассмотрения_заявленного_кредитором_требования);
            if (причина.HasFlag(ViewFlags.Pinned))
                перечисление.Add(Необходимость_завершения_расчетов_с_кредиторами);
            return перечисление;
        }
    }
}
