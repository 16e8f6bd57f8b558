using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Domain.Converters.JsonConverters;
using OBVEVO.SharpUtils.Actions;
using Newtonsoft.Json;
using System;

namespace GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Models
{
    /// <summary>
    /// Модель отвечает за информацию о процедуре
    /// </summary>
    public class ManagerProcedureInfo
    {
        /// <summary>
        /// id процедуры
        /// </summary>
        public Guid ManProcId { get; set; }
        
        /// <summary>
        /// id Должника
        /// </summary>
        public Guid DebtorId { get; set; }
        
        /// <summary>
        /// Название должник
        /// </summary>
        public string DebtorName { get; set; }
        
        /// <summary>
        /// ИНН должника
        /// </summary>
        public string DebtorINN { get; set; }
        
        /// <summary>
        /// id процедуры
        /// </summary>
        public Guid ProcedureId { get; set; }
        
        /// <summary>
        /// Сокращённое название процедуры
        /// </summary>
        public string ProcedureShortName { get; set; }
        
        /// <summary>
        /// Дата начала процедуры
        /// </summary>
        [JsonConverter(typeof(DateConverter))]
        public DateTime ProcedureStartDate { get; set; }
        
        /// <summary>
        /// Дата вынесения резолюции, когда процедура была открыта
        /// </summary>
        [JsonConverter(typeof(DateConverter))]
        public DateTime? ProcedureStartResoluteDate { get; set; }
        
        /// <summary>
        /// Дата назначения АУ на процедуру
        /// </summary>
        [JsonConverter(typeof(DateConverter))]
        public DateTime AssignedManagerDate { get; set; }
        
        /// <summary>
        /// Значение резолюции, когда был назначен АУ
        /// </summary>
        [JsonConverter(typeof(DateConverter))]
        public DateTime? AssignedManagerResoluteDate { get; set; }

        /// <summary>
        /// Время выполнения процедуры превышает настройки интервала и требует публикацию сообщения ЕФРСБ
        /// </summary>
        public bool IsLate => GetIsLate(AssignedManagerResoluteDate ?? AssignedManagerDate, ProcedureId);

        /// <summary>
        /// Время выполнения процедуры превышает настройки интервала и требует публикацию сообщения ЕФРСБ
        /// </summary>
        public static bool GetIsLate(DateTime date, Guid procedureId)
        {
            // With no procedure type there is no deadline, so the item is never late.
            if (procedureId == Guid.Empty)
                return false;

            var manager = new WorkCalendarManager(Settings.Instance.AConnectedFMRoot);
            // The deadline is counted in work days from the manager's assignment, using the work
            // calendar.
            var needOccurrenceDate = manager.GetLastWorkDateForPeriod(date, GetLatePeriod(procedureId));

            return needOccurrenceDate < DateTime.Now;
        }

        /// <summary>
        /// Criticizing procedures allow 7 days; every other type allows 2.
        /// </summary>
        private static int GetLatePeriod(Guid procedureId)
            => (procedureId == DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring))
                ? 7
                : 2;

        /// <summary>
        /// Спрогнозировать дату публикации сообщений по процедуре
        /// </summary>
        /// <param name="NeedOccurrenceDate"></param>
        /// <param name="period"></param>
        /// <returns></returns>
        public static DateTime GetEstimatedDate(DateTime NeedOccurrenceDate, int period)
        {
            // Same work calendar calculation as GetIsLate, with the period given by the caller.
            var manager = new WorkCalendarManager(Settings.Instance.AConnectedFMRoot);
            return manager.GetLastWorkDateForPeriod(NeedOccurrenceDate, period);
        }
    }
}
