using System.Collections.Generic;

namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels.CurrentClaimsData
{
    /// <summary>
    /// Класс-модель данных для формирования таблицы, отображающей информацию об очередности требований текущих платежей
    /// </summary>
    public class CurrentQueueModel
    {
        /// <summary>
        /// Требования в очереди, каждое из которых является объектом класс _CurrentClaimModel_
        /// </summary>
        public List<CurrentClaimModel> ClaimsList { get; set; }
        
        /// <summary>
        /// Порядковый номер очереди
        /// </summary>
        public int QueueNum { get; set; }

        /// <summary>
        /// Сумма в очереди
        /// </summary>
        public string QueueSum { get; set; }

        /// <summary>
        /// Сумма невозбужденных требований
        /// </summary>
        public string QueueHistSum { get; set; }

        /// <summary>
        /// Сумма исполненных (погашенных) требований
        /// </summary>
        public string QueueRest { get; set; }
    }
}
