/*
 * Supplies fixed full and short wording for a templated task to list and value the debtor's
 * property, plus a user hint.
 */
using static GARTARO.Robot.Исходящее;
using System.Data.SqlClient;

namespace GARTARO.Robot.task
{
    /// <summary>
    /// Asset valuation task; the hint explains where the date and values are entered.
    /// </summary>
    class Провести_оценку_имущества : AЗадача_по_шаблону_исходящего
    {
        public override string Формулировка => "Провести опись и оценку имущества должника";

        public override string КраткаяФормулировка => "опись и оценка";

        /// <summary>
        /// Date goes on the procedure's Additional tab; each estate item's value goes in its own
        /// properties.
        /// </summary>
        public override string ОписаниеЗадачи => "Для того чтобы указать дату проведения оценки имущества, необходимо открыть вкладку Дополнительно в Свойствах процедуры,\r\nи в строке «Оценка имущества проведена» указать необходимые данные. Оценочную стоимость имущества необходимо указывать в разделе Конкурсная масса в свойствах каждого объекта конкурсной массы.";


    }
}
