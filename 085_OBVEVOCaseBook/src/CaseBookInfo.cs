using System;
using System.Collections.Generic;

namespace OBVEVO.CaseBook
{
    /// <summary>
    /// Describes one court document received from CaseBook.
    /// </summary>
    public class CaseBookInfo
    {
        /// <summary>
        /// Local path of a downloaded file; it is not filled in from the API.
        /// </summary>
        public string FilePath { get; set; }
        /// <summary>
        /// Идентификатор судебного акта в CaseBook
        /// </summary>
        public Guid Id { get; set; }
        /// <summary>
        /// Дата судебного акта.
        /// </summary>
        public DateTime Date { get; set; }
        /// <summary>
        /// Дата публикации в CaseBook.
        /// </summary>
        public DateTime? PublishDate { get; set; }
        /// <summary>
        /// Тип судебного акта
        /// </summary>
        public String Type { get; set; }
        /// <summary>
        /// Список имен файлов расшифровывающих типа: ContentNames[0] = FileBody.EFIRS9912101.docx->FileBody.docx
        /// </summary>
        public List<string> ContentNames { get; set; }
        public DateTime? HearingDate { get; set; }
        public String HearingPlace { get; set; }
        public String Court { get; set; }
        public CaseBookInfo()
        {
            // Starts as an empty list, so ContentNames is never null on a new object.
            ContentNames = new List<string>();            
        }
    }
}
