/*
 * Two template-based tasks for a debtor's bank cards: one to block operations on the cards, one to
 * collect them from the citizen. Each returns only fixed texts, so neither reads процедура or
 * шаблон_исходящего.
 */
using static GARTARO.Robot.Исходящее;

namespace GARTARO.Robot.task
{
    internal class Заблокировать_банковские_карты : AЗадача_по_шаблону_исходящего
    {
        public override string Формулировка => "Принять меры по блокированию операций с полученными банковскими картами";

        public override string КраткаяФормулировка => "заблокировать банк.карты";

        public override string ОписаниеЗадачи => "Для блокировки банковских карт должника Вам потребуется направить в банк запрос о необходимости блокировки";

    }

    internal class Принять_банковские_карты : AЗадача_по_шаблону_исходящего
    {
        public override string Формулировка => "Получить у гражданина все банковские карты";

        public override string КраткаяФормулировка => "получить банк.карты";

        /// <summary>
        /// The embedded \r\n splits the instructions into two lines wherever the description is
        /// shown.
        /// </summary>
        public override string ОписаниеЗадачи => "Получив банковские карты у должника, необходимо внести данные этих карт в программу, для этого зайдите в Свойства гражданина,\r\nдалее вкладка Счета, кнопка Карты. Внесите данные полученных карт и распечатайте Акт приема –передачи банковских карт. ";


    }
}
