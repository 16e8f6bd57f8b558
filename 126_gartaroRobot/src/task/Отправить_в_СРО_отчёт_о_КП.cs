/*
 * Task to send the СРО a report on КП results, with an empty description.
 */
namespace GARTARO.Robot.task
{
    class Отправить_в_СРО_отчёт_о_КП : AЗадача_для_процедуры
    {
        public override string Формулировка { get { return "Отправить в СРО отчёт о результатах КП"; } }

        /// <summary>
        /// Reads процедура.тип.Кратко, so процедура and its тип must be set.
        /// </summary>
        public override string КраткаяФормулировка => "отчёт в СРО о "+процедура.тип.Кратко;

        public override string ОписаниеЗадачи { get { return ""; } }
    }
}
