using System.Xml.Serialization;

namespace OBVEVO.CaseBook.Report.Xml
{
    /// <summary>
    /// Сведения о судебном деле
    /// </summary>
    public class СуденоеДело
    {
        /// <summary>
        /// Название арбитражного суда, рассматривающего дело о банкротстве должника
        /// </summary>
        public string Суд { get; set; }
        /// <summary>
        /// Номер дела о банкротстве должника
        /// </summary>
        public string Номер { get; set; }

        /// <summary>
        /// Даты судебного дела
        /// </summary>
        public ДатыСудебногоДела Даты { get; set; }
    }

    /// <summary>
    /// Adds a free-text basis field to the court case record, while keeping the court name, case
    /// number and case dates from the base class.
    /// </summary>
    public class JudicialCaseExtended : СуденоеДело
    {
        public string Основание { get; set; }
    }

}
