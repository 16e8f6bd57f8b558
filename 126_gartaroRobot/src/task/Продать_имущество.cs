/*
 * Supplies fixed wording for a templated task to sell the debtor's property by putting a sale
 * order to the creditors' meeting.
 */
using System.Data.SqlClient;
using static GARTARO.Robot.Исходящее;

namespace GARTARO.Robot.task
{
    /// <summary>
    /// Sale task whose sale order goes to the creditors' meeting.
    /// </summary>
    class Продать_имущество : AЗадача_по_шаблону_исходящего
    {
        public override string Формулировка => "Осуществить продажу имущества";

        public override string КраткаяФормулировка => "Продать имущество";

        /// <summary>
        /// Hint names two document sources: the estate's Auctions item and print items 22 to 24.
        /// </summary>
        public override string ОписаниеЗадачи => "Для выполнения задачи необходимо представить собранию кредиторов порядок продажи имущества должника. \r\nДокументы можно сформировать из раздела Конкурсная масса пункт Торги. Также документы можно сформировать из раздела Печать документов пункты 22, 23, 24.";

    }
}
