using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.ManagerProcedure;
using System;
using System.ComponentModel;

namespace OBVEVO.Domain.Procedures
{
    /// <summary>
    /// Информация о процедуре, полсенная из Web - сервиса
    /// </summary>
    public class CourtProcedureInfo
    {
        /// <summary>
        /// ID управляющего
        /// </summary>
        [Description("ID управляющего")]
        public Guid ManagerId { get; set; }

        /// <summary>
        /// Номер дела
        /// </summary>
        [Description("Номер дела")]
        public string OrderNumber { get; set; }

        /// <summary>
        /// ID суда в таблице Contact
        /// </summary>
        [Description("ID суда в таблице Contact")]
        public Guid CourtID { get; set; }

        /// <summary>
        /// Наименование суда
        /// </summary>
        [Description("Наименование суда")]
        public string CourtName { get; set; }

        /// <summary>
        /// ФИО судьи
        /// </summary>
        [Description("ФИО судьи")]
        public string JudgeName { get; set; }

        /// <summary>
        /// Дата определения
        /// </summary>
        [Description("Дата определения")]
        public string OrderDate { get; set; }

        /// <summary>
        /// Дата рассмотрения дела по существу
        /// </summary>
        [Description("Дата рассмотрения дела по существу")]
        public string NextSessionDate { get; set; }

        /// <summary>
        /// Время следующего судебного заседания, часы
        /// </summary>
        [Description("Время следующего судебного заседания, часы")]
        public string NextSessionTimeHours { get; set; }

        /// <summary>
        /// Время следующего судебного заседания, минуты 
        /// </summary>
        [Description("Время следующего судебного заседания, минуты ")]
        public string NextSessionTimeMinutes { get; set; }

        /// <summary>
        /// Как дата и время
        /// </summary>
        public DateTime NextSessionDateTime
        {
            get {
                // A missing date gives DateTime.MinValue. Callers cannot tell this apart from a
                // date that failed to parse.
                if (string.IsNullOrEmpty(this.NextSessionDate))
                    return default(DateTime);

                var dt = this.ToSmallDateTime(this.NextSessionDate);

                // If the date string already carries a non-midnight time, that time wins and the
                // hour and minute fields are ignored. An explicit "00:00" falls through to the
                // fields.
                if (dt.Hour > 0 || dt.Minute > 0)
                    return dt;

                
                // The fields are merged only when both are filled and the date string has no
                // space, meaning it has no time part of its own.
                if (!string.IsNullOrEmpty(this.NextSessionTimeHours)
                    && !string.IsNullOrEmpty(this.NextSessionTimeMinutes)
                    && this.NextSessionDate.Split(' ').Length == 1)
                {
                    int _hour = 0;
                    int _min = 0;

                    // Non-numeric hours or minutes leave the date at midnight rather than failing.
                    if (!int.TryParse(this.NextSessionTimeHours, out _hour))
                        return dt;

                    if (!int.TryParse(this.NextSessionTimeMinutes, out _min))
                        return dt;

                    // For example, "05.03.2021" with 9 and 5 becomes "05.03.2021 09:05:00".
                    // Out-of-range values such as 25 hours fail the parse and return MinValue, and
                    // the date itself is lost.
                    dt = this.ToSmallDateTime(string.Format("{0} {1:00}:{2:00}:00", this.NextSessionDate, _hour, _min));
                }

                return dt;
            }
        }

        /// <summary>
        /// Parses with the current culture. Any unparsable text yields default(DateTime) instead of
        /// throwing.
        /// </summary>
        private DateTime ToSmallDateTime(string _CourtHearingTime)
        {

            DateTime result = default(DateTime);
            
            //Тут не применяем СтоДнейВперед, так как это могут быть прошлые процедуры
            if (DateTime.TryParse(_CourtHearingTime, out result))
                return result;
            else
                return default(DateTime);
        }

        /// <summary>
        /// Дата окончания процедуры
        /// </summary>
        [Description("Дата окончания процедуры")]
        public string FinishDate { get; set; }

        /// <summary>
        /// Должник
        /// </summary>
        [Description("Должник")]
        public CourtDebtorInfo Debtor { get; set; }

        /// <summary>
        /// Тип процедуры
        /// </summary>
        [Description("Тип процедуры")]
        public Guid ProcedureType { get; set; }

        /// <summary>
        /// Сумма вознаграждения АУ
        /// </summary>
        [Description("Сумма вознаграждения АУ")]
        public string Cost { get; set; }

        /// <summary>
        /// Дата резолютивной части
        /// </summary>
        [Description("Дата резолютивной части")]
        public string DateResolution { get; set; }

        /// <summary>
        /// Имя файла
        /// </summary>
        [Description("Имя файла")]
        public string FileName { get; set; }

        /// <summary>
        /// Полное имя файла с путем
        /// </summary>
        [Description("Полное имя файла с путем")]
        public string FullFileName { get; set; }

        /// <summary>
        /// Тип документа
        /// </summary>
        [Description("Тип документа")]
        public int CourtDocumentType { get; set; }

        /// <summary>
        /// Основание открытия процедуры
        /// </summary>
        public DocumentOnInproductionProcedure BeginFoundationType { get; set; }

        /// <summary>
        /// Рабочая группа
        /// </summary>
        [Description("Рабочая группа")]
        public int ProjectGroupId { get; set; }

        /// <summary>
        /// Суд вынесший постановление
        /// </summary>
        [Description("Суд вынесший постановление")]
        public string AppealCourt { get; set; }

        public Guid ManProcId { get; set; }
    }
}
