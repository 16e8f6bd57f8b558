using OBVEVO.Domain.MassReport;
using System;
using System.Collections.Generic;
using System.Data;

namespace OBVEVO.Domain.BackgroundTasks.Operation
{
    /// <summary>
    /// Операция - формирование отчётов АУ
    /// </summary>
    public class GenerationReportAU
    {
        /// <summary>
        /// Количество секунд - за которое предполагаем ориентировочно выполнить задания.
        /// </summary>
        public const byte PLANNED_COMPLETION_TIME = 5;

        /// <summary>
        /// Данные для формирования отчётов
        /// - Id досье
        /// - Параметры управляющего, при котором не найдены отчёты 
        /// </summary>
        public Dictionary<Guid, ManagerProcedureInfo> ManagerProcedures { get; set; }

        /// <summary>
        /// Год формирования отчётов
        /// </summary>
        public DateTime ReportDate { get; set; }

        /// <summary>
        /// Вариант выполнения задачи
        /// 1 - с редактированием отчётов
        /// 2 - без редактирования отчётов
        /// </summary>
        public ReportStatus AssignedReportStatus { get; set; }
    }

    /// <summary>
    /// Информация по каждому управляющему
    /// </summary>
    public class ManagerProcedureInfo
    {
        /// <summary>
        /// Идентификатор регистрации А/У
        /// </summary>
        public Guid ManProcId { get; set; }

        /// <summary>
        /// Статус выполнения формирования
        /// </summary>
        public GenerationReportStatusType GenerationReportStatus { get; set; }

        /// <summary>
        /// Starts non-null, so the manager can be filled in without a null check.
        /// </summary>
        public ManagerInfo Manager { get; set; } = new ManagerInfo();
    }

    /// <summary>
    /// Интересующая информация по управляющему
    /// - Идентификатор
    /// - Сокращённое наименование
    /// </summary>
    public class ManagerInfo
    {
        public Guid ManagerId { get; set; }

        public string ShortName { get; set; }

        /// <summary>
        /// Reads every remaining row into a ManagerInfo.
        /// </summary>
        public static List<ManagerInfo> GetItems(IDataReader reader)
        {
            var items = new List<ManagerInfo>();
            while (reader.Read())
            {
                items.Add(ParseItem(reader));
            }
            return items;
        }
        /// <summary>
        /// Only "manager_id" and "shortname" are read; null or other columns leave the defaults.
        /// </summary>
        public static ManagerInfo ParseItem(IDataReader reader)
        {
            var info = new ManagerInfo();
            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i)) { continue; }

                string colName = reader.GetName(i);
                switch (colName)
                {
                    case "manager_id":
                        info.ManagerId = reader.GetGuid(i);
                        break;
                    case "shortname":
                        info.ShortName = reader.GetString(i);
                        break;
                }
            }
            return info;
        }
    }
}
