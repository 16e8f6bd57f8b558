/*
 * Template-based inventory task with fixed texts that point the user to printable inventory lists.
 */
using static GARTARO.Robot.Исходящее;
using System.Data.SqlClient;

namespace GARTARO.Robot.task
{
    class Провести_инвентаризацию : AЗадача_по_шаблону_исходящего
    {
        public override string Формулировка => "Провести инвентаризацию";

        public override string КраткаяФормулировка => "инвентаризовать";

        public override string ОписаниеЗадачи => "Для выполнения задачи Вам необходимо распечатать инвентаризационные описи, которые Вы можете найти в разделе Печать документов п.7 «Провести инвентаризацию должника»";
    }
}
