/*
 * Fixed-text task to give the court a report on КУ activity, with an empty description.
 */
namespace GARTARO.Robot.task
{
    class Отправить_отчёт_в_АС : AЗадача_для_процедуры
    {
        public override string Формулировка { get { return "Предоставить в АС отчёт о результатах деятельности КУ"; } }

        /// <summary>
        /// string.Format with no arguments returns the literal as is.
        /// </summary>
        public override string КраткаяФормулировка => string.Format("Отчет в АС о результатах деятельности КУ");

        public override string ОписаниеЗадачи { get { return ""; } }
    }
}
