using System;
using System.ComponentModel;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.ManagerProcedure;

namespace OBVEVO.Domain.Procedures
{
    /// <summary>
    /// Информация о процедуре полученной из АМС (вспомогательный класс)
    /// </summary>
    public class CourtProcedureInfo
    {
        /// <summary>
        /// ID появляющегося в делах о банкротстве управляющего
        /// </summary>
        [Description("ID управляющего")]
        public Guid ManagerId { get; set; }

        /// <summary>
        /// Номер дела о банкротстве
        /// </summary>
        [Description("Номер дела")]
        public string OrderNumber { get; set; }

        /// <summary>
        /// ID суда, назначившего данную процедуру
        /// </summary>
        [Description("ID суда в таблице Contact")]
        public Guid CourtID { get; set; }

        /// <summary>
        /// Имя суда, назначившего данную процедуру
        /// </summary>
        [Description("Наименование суда")]
        public string CourtName { get; set; }

        /// <summary>
        /// ФИО судьи, назначившего данную процедуру
        /// </summary>
        [Description("ФИО судьи")]
        public string JudgeName { get; set; }

        /// <summary>
        /// Дата определения
        /// </summary>
        [Description("Дата определения")]
        public string OrderDate { get; set; }

        /// <summary>
        ///  Дата рассмотрения дела по существу
        /// </summary>
        [Description("Дата рассмотрения дела по существу")]
        public string NextSessionDate { get; set; }

        /// <summary>
        /// Часы рассмотрения дела по существу
        /// </summary>
        [Description("Время следующего судебного заседания, часы")]
        public string NextSessionTimeHours { get; set; }

        /// <summary>
        /// Минуты рассмотрения дела по существу
        /// </summary>
        [Description("Время следующего судебного заседания, минуты ")]
        public string NextSessionTimeMinutes { get; set; }

        /// <summary>
        /// Combines the date string with the separate hour and minute strings into one moment;
        /// DateTime.MinValue stands for "no session date".
        /// </summary>
        public DateTime NextSessionDateTime
        {
            get
            {
                if (string.IsNullOrEmpty(NextSessionDate))
                {
                    return DateTime.MinValue;
                }

                // ParseDate never throws: a string that DateTime.TryParse rejects becomes
                // DateTime.MinValue, so a bad date reads the same as a missing one.
                var nextSessionDate = ParseDate(NextSessionDate);

                // A time already present in the date string wins over the separate hour and minute
                // fields.
                if (nextSessionDate.Hour > 0 || nextSessionDate.Minute > 0)
                {
                    return nextSessionDate;
                }

                // Hours and minutes are appended only when both are filled and the date string has
                // no space, so a date like "01.02.2020 00:00" is never given a second time part.
                if (!(string.IsNullOrEmpty(NextSessionTimeHours) || string.IsNullOrEmpty(NextSessionTimeMinutes)) &&
                    NextSessionDate.Split(' ').Length == 1)
                {
                    int hours = 0;
                    int minutes = 0;

                    // A non-numeric hour or minute leaves the session at midnight of the parsed
                    // date.
                    if (!int.TryParse(NextSessionTimeHours, out hours))
                    {
                        return nextSessionDate;
                    }

                    if (!int.TryParse(NextSessionTimeMinutes, out minutes))
                    {
                        return nextSessionDate;
                    }

                    // Example: date "01.02.2020", hours "9", minutes "5" gives "01.02.2020
                    // 09:05:00"; parsing follows the current culture, the same as the first parse.
                    nextSessionDate = ParseDate($"{NextSessionDate} {hours:00}:{minutes:00}:00");
                }

                return nextSessionDate;
            }
        }

        /// <summary>
        /// Parses with the current culture and returns DateTime.MinValue when parsing fails.
        /// </summary>
        private DateTime ParseDate(string dateStr)
        {
            DateTime date = new DateTime();

            if (DateTime.TryParse(dateStr, out date))
            {
                return date;
            }

            return DateTime.MinValue;
        }

        /// <summary>
        /// Дата окончания процедуры, уст.конкурсным управляющим
        /// </summary>
        [Description("Дата окончания процедуры")]
        public string FinishDate { get; set; }

        /// <summary>
        /// Должник
        /// </summary>
        [Description("Должник")]
        public CourtDebtorInfo Debtor { get; set; }

        /// <summary>
        /// Вид процедуры
        /// </summary>
        [Description("Тип процедуры")]
        public Guid ProcedureType { get; set; }

        /// <summary>
        /// Сумма вознаграждения АУ
        /// </summary>
        [Description("Сумма вознаграждения АУ")]
        public string Cost { get; set; }

        /// <summary>
        /// Дата вынесения резолютивной части
        /// </summary>
        [Description("Дата резолютивной части")]
        public string DateResolution { get; set; }

        /// <summary>
        /// Имя файла
        /// </summary>
        [Description("Имя файла")]
        public string FileName { get; set; }

        /// <summary>
        /// Полное имя файла
        /// </summary>
        [Description("Полное имя файла с путем")]
        public string FullFileName { get; set; }

        /// <summary>
        /// Тип документа из суда где находится процедура банкротства
        /// </summary>
        [Description("Тип документа")]
        public int CourtDocumentType { get; set; }

        /// <summary>
        /// Тип основания для получения информации о процедуре в зале суда
        /// </summary>
        public DocumentOnInproductionProcedure BeginFoundationType { get; set; }

        /// <summary>
        /// ID рабочей группы
        /// </summary>
        [Description("Рабочая группа")]
        public int ProjectGroupId { get; set; }

        /// <summary>
        /// Апелляционный суд
        /// </summary>
        [Description("Суд вынесший постановление")]
        public string AppealCourt { get; set; }

        /// <summary>
        /// The only property here with no Description attribute.
        /// </summary>
        public Guid ManProcId { get; set; }
    }
}
