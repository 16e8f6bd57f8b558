/*
 * Fixed-text task to give the court the rules for selling property.
 */
namespace GARTARO.Robot.task
{
    class Предоставить_в_АС_план_РИ : AЗадача_для_процедуры
    {
        public override string Формулировка { get { return "Представить в АС положение о порядке, условиях и сроках реализации имущества"; } }

        public override string КраткаяФормулировка => Формулировка;

        public override string ОписаниеЗадачи { get { return ""; } }
    }
}
