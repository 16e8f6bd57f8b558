/*
 * Defines the task of notifying known creditors that the procedure was introduced. Only the
 * description depends on the procedure's type, so процедура must be set before it is read.
 */
using GARTARO.Robot.task.Собрание_кредиторов;

namespace GARTARO.Robot.task.Уведомить_кредиторов
{
    class О_введении_РИ : AЗадача_для_процедуры
    {
        public override string Формулировка
        {
            get
            {
                return "Уведомить известных кредиторов о введение процедуры";
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                return "уведомить кредиторов";
            }
        }

        public override string ОписаниеЗадачи
        {
            get
            {
                // Only type РИ gets instructions; any other procedure type returns an empty
                // description.
                if (процедура.типПроцедуры == Процедура.ТипПроцедуры.РИ)
                {
                    // The verbatim literal keeps its line break and the trailing space in the
                    // returned text.
                    return @"Уведомление о введении процедуры находится в разделе Печать документов пункт 4 «Уведомить известных кредиторов о введении РИ».
В документе необходимо указать наименование кредитора и его адрес. ";
                }
                else return "";
            }
        }
    }
}
