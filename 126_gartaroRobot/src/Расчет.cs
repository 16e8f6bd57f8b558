/*
 * Balance calculator that reads nothing but the group's Начальное_сальдо.
 */
using GARTARO.Robot.Денежные_срества;

namespace GARTARO.Robot
{
    public class Расчет : IРасчёты
    {
        public decimal ТекущееСальдо(IДела дела, string manproc_id, Учётная_группа учетнаяГруппа)
        {
            return учетнаяГруппа.Начальное_сальдо;
        }
    }
}
