/*
 * Two plain holders for a measure taken: kind, measure, optional date and result; the classes
 * differ only in property naming.
 */
using System;
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class Мера
    {
        public string Вид_меры {get;set;}
        public string Принятая_мера {get;set;}
        public DateTime? Дата_принятой_меры {get;set;}
        public string Результат {get;set;}
    }

    public class МераМодель
    {
        public string ВидМеры {get;set;}
        public string ПринятаяМера {get;set;}
        public DateTime? ДатаПринятойМеры {get;set;}
        public string Результат {get;set;}
    }
}
