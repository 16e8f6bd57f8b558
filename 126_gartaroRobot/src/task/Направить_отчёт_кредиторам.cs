/*
 * Task to send the report to creditors, whose wording depends on the procedure type.
 */
namespace GARTARO.Robot.task
{
    class Направить_отчёт_кредиторам : AЗадача_для_процедуры
    {
        public override string Формулировка { get { 
                // The check reads процедура.типПроцедуры, so процедура must be set first or a
                // NullReferenceException results; РД or РИ gives the financial manager wording,
                // any other type the generic one.
                return процедура.типПроцедуры == Процедура.ТипПроцедуры.РД || процедура.типПроцедуры == Процедура.ТипПроцедуры.РИ 
                    ? "Направить кредиторам отчет ФУ" : "Направить отчёт кредиторам"; } }

        public override string КраткаяФормулировка => "отчёт кредиторам";

        public override string ОписаниеЗадачи { get {
                return "Сформировать отчет Финансового управляющего можно в разделе Печать документов пункт 17 Провести собрание кредиторов.";
            } }
    }
}
