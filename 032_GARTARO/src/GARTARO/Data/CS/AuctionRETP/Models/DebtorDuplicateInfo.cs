using System;

namespace GARTARO.Data.CS.AuctionRETP.Models
{
    /// <summary>
    /// Информация о найденном дубликате должника
    /// </summary>
    public class DebtorDuplicateInfo
    {
        /// <summary>
        /// ID дубликата должника
        /// </summary>
        public Guid DebtorId { get; set; }

        /// <summary>
        /// ID конкурсного управляющего дубликата
        /// </summary>
        public Guid? ManagerId { get; set; }

        /// <summary>
        ///  Id связи с процедурой
        /// </summary>
        public Guid? ManProcId { get; set; }


        /// <summary>
        /// Наименование дубликата
        /// </summary>
        public string DebtorName { get; set; }

        /// <summary>
        /// Наименование КУ дубликата
        /// </summary>
        public string ManagerName { get; set; }

        /// <summary>
        /// Является ли дубликат редактируемым (у него нет КУ, нет АЭП, нет клиента под управлением)
        /// </summary>
        public bool DebtorPropsEditable { get; set; }

        /// <summary>
        /// Является ли дубликат удаляемым (у него нет КУ, нет процедуры)
        /// </summary>
        public bool DebtorDeletable { get; set; }
    }
}
