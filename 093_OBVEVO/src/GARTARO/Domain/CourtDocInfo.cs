using System;

namespace GARTARO.Domain
{
    /// <summary>
    /// Type and IncludeType are plain ints with no enum, so their allowed values are defined
    /// wherever records are written.
    /// </summary>
    public class CourtDocInfo
    {
        /// <summary>
        /// Код записи
        /// </summary>
        public Guid ID { get; set; }

        /// <summary>
        /// Тип содержимого (определние суть отвечат ли вообще за тип или сами БП создаваться должны
        /// </summary>
        public int Type { get; set; }
       
        /// <summary>
        /// Имя документа
        /// </summary>
        public string     Name { get; set; }

        /// <summary>
        /// Дата публикации/регистрации
        /// </summary>
        public DateTime PublishDate { get; set; }

        /// <summary>
        /// Включен ли в текущее определение или же закрыт
        /// </summary>
        public int IncludeType { get; set; }

        /// <summary>
        /// Whether a file path is used depends on InFileStorage, and callers should check the flag
        /// before relying on it.
        /// </summary>
        public string FilePath { get; set; }

        /// <summary>
        /// Код Манпроса к которому привязан процесс документ
        /// </summary>
        public Guid ManprocId { get; set; }

        public string CaseNumber { get; set; }

        public bool InFileStorage { get; set; }

        /// <summary>
        /// Links to a casebook document. CourtCreditorClaim.CasebookDocId and
        /// CreditorClaimInfo.CasebookDocId carry the same kind of key.
        /// </summary>
        public Guid CaseBookDocId { get; set; }

        /// <summary>
        /// Flags whether claims from this document were already saved, so a repeat import can skip
        /// them.
        /// </summary>
        public bool IsClaimsSaved { set; get; }
    }
}
