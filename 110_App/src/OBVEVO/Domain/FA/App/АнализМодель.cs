/*
 * Groups the parts of one analysis under an id and a current id: the primary balances, a summary,
 * a list of conclusions and the parameters.
 */
using System.Collections.Generic;

namespace OBVEVO.Domain.FA.App
{
    public class АнализМодель
    {
        public string id {  get; set; }
        public string currentId { get; set; }
        public List<ПервичныеБалансыМодель> Первичные_балансы { get; set; }
        public СводнаяИнформацияМодель Сводная_информация { get; set; }
        public List<Вывод> Выводы { get; set; }
        public ПараметрыМодель Параметры { get; set; }
    }
}
