/*
 * Task to send the court a report on the results of КП, whose short text names the procedure type.
 */
namespace GARTARO.Robot.task
{
    class Отправить_в_АС_отчёт_о_КП : AЗадача_для_процедуры
    {
        public override string Формулировка { get { return "Отправить в АС отчёт о результатах КП"; } }

        /// <summary>
        /// Appends процедура.тип.Кратко, so процедура and its тип must be set before this is read.
        /// </summary>
        public override string КраткаяФормулировка => "Отчёт в АС о "+процедура.тип.Кратко;

        public override string ОписаниеЗадачи {get{
                return "Сформировать отчет Финансового управляющего можно в разделе Печать документов пункт 16 Провести собрание кредиторов.\r\nНазвание пункта может смутить вас, раздел в доработке, однако отчет соответствует всем требованиям.";
            } }
    }
}
