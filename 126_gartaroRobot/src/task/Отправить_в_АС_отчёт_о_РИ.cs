/*
 * Fixed-text task to send the court a report on РИ, with a two-line description.
 */
namespace GARTARO.Robot.task
{
    class Отправить_в_АС_отчёт_о_РИ : AЗадача_для_процедуры
    {
        public override string Формулировка { get { return "Отправить в АС отчёт о РИ"; } }

        public override string КраткаяФормулировка => "отчёт в АС";

        public override string ОписаниеЗадачи { get { 
                // \r\n breaks the description into two lines.
                return "Сформировать отчет Финансового управляющего можно в разделе Печать документов пункт 17 Провести собрание кредиторов.\r\nНазвание пункта может смутить вас, раздел в доработке, однако отчет соответствует всем требованиям.";
            } }
    }
}
