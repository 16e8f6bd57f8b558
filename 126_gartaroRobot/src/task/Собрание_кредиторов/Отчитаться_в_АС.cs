
/*
 * Defines the task of sending the arbitration court the protocol of a creditors' meeting. Both the
 * full wording and the description change with the procedure's type. For type Н the task also
 * covers the first meeting and the temporary manager's activity report, and every other type gets
 * the plain protocol.
 */
namespace GARTARO.Robot.task.Собрание_кредиторов
{
    class Отчитаться_в_АС : AЗадача_для_собрания
    {
        public override string Формулировка
        {
            get
            {
                // Example: with типПроцедуры equal to Н the sentence ends «…протокол первого
                // собрания кредиторов и отчёт…»; any other type gives «…протокол собрания
                // кредиторов».
                return "Отправить в арбитражный суд протокол " + (процедура.типПроцедуры == Процедура.ТипПроцедуры.Н
                     ? "первого собрания кредиторов и отчёт о деятельности временного управляющего" : "собрания кредиторов");
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                return "протокол СК в АС";
            }
        }

        public override string ОписаниеЗадачи
        {
            get
            {
                // Only type Н gets instructions, covering both the protocol and the report; every
                // other type returns an empty description.
                if(процедура.типПроцедуры == Процедура.ТипПроцедуры.Н)
                return @"Для выполнения задачи потребуется сформировать протокол собрания кредиторов, для этого в разделе Собрания, в ранее созданном собрании кредиторов необходимо перейти во вкладку Голосование и распечатать Протокол. Для формирования отчета о результатах Наблюдения необходимо перейти в раздел Печать документов и выбрать п.27 ""Отчет о деятельности временного управляющего в АС """;
                else return "";
            }
        }
    }
}
