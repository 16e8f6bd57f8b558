/*
 * Holds the settings for the monitoring form: manager and procedure-type filters, edition, tab
 * position and which procedures to load by closed state. The controller keeps one shared instance
 * that page calls update, and tabs get copies from Clone instead of that instance.
 */
using GARTARO.MonitoringProcedures.Seed;
using System;

namespace GARTARO.MonitoringProcedures.Main.DataModels
{
    /// <summary>
    /// Настройки формы мониторинга процедур.
    /// </summary>
    public class MonitoringProceduresSettings : IMonitoringProceduresSettings
    {
        /// <summary>
        /// Идентификатор арбитражного управляющего, по которому нужно фильтровать данные.
        /// </summary>
        public Guid? FilterByManagerId { get; set; }

        /// <summary>
        /// The copy takes four properties, but TabsPosition is not among them, so it is null in
        /// every clone.
        /// </summary>
        public MonitoringProceduresSettings Clone()
        {
            return new MonitoringProceduresSettings()
            {
                FilterByManagerId = this.FilterByManagerId,
                FilterByProcedureTypeId = this.FilterByProcedureTypeId,
                LoadProceduresByClosed = this.LoadProceduresByClosed,
                GartaroEdition = this.GartaroEdition
            };
        }
        public Guid? FilterByProcedureTypeId { get; set; }
        public GartaroEditions GartaroEdition { get; set; }
        public string TabsPosition { get; set; }
        public ProceduresCloseTypes LoadProceduresByClosed { get; set; }
    }
}
