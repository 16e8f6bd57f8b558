/*
 * Fixed-text task to send the СРО the temporary manager's activity report.
 */
namespace GARTARO.Robot.task
{
	class Отправить_отчёт_в_СРО : AЗадача_для_процедуры
    {
        /// <summary>
        /// Evaluating the format argument calls процедура.Чего_процедуры(), so процедура must be
        /// set before this property is read.
        /// </summary>
        public override string Формулировка { get { return string.Format("Отправить в СРО отчёт временного управляющего о своей деятельности", процедура.Чего_процедуры()); } }

        public override string КраткаяФормулировка => string.Format("отчёт в СРО");

        public override string ОписаниеЗадачи { get {
                return "Сформировать отчет о результатах Наблюдения можно в разделе Печать документов пункт 31 \"Отчет в СРО\"";
            } }
    }
}
