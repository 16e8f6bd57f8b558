/*
 * Template-based task to sell the debtor's property, with fixed texts that point to where the sale
 * documents are produced.
 */
using System.Data.SqlClient;
using static GARTARO.Robot.Исходящее;

namespace GARTARO.Robot.task
{
	class Реализовать_имущество : AЗадача_по_шаблону_исходящего
	{
        public override string Формулировка => "Осуществить реализацию имущества должника";

        public override string КраткаяФормулировка => "реализовать имущество";

        public override string ОписаниеЗадачи => "Для выполнения задачи необходимо направить в арбитражный суд порядок продажи имущества должника.\r\nДокументы можно сформировать из раздела Конкурсная масса пункт «Торги». Также документы можно сформировать из раздела Печать документов пункт 17.";
    }
}
