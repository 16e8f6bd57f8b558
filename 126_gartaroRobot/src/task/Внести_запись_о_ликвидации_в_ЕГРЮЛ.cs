/*
 * Fixed-text task to record the debtor's liquidation in the register, with an empty description
 * and a short form equal to the full one.
 */
namespace GARTARO.Robot.task
{
    class Внести_запись_о_ликвидации_в_ЕГРЮЛ : AЗадача_для_процедуры
    {
        public override string Формулировка { get { return "Внести запись о ликвидации должника в ЕГРЮЛ"; } }

        public override string КраткаяФормулировка => Формулировка;

        public override string ОписаниеЗадачи { get { return ""; } }
    }
}
