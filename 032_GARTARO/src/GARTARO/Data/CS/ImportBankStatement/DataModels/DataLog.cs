/*
 * Carries one change-log record as settable properties with no logic; nothing here sets LogsId or
 * DateChange.
 */
using System;
using System.ComponentModel;

namespace GARTARO.Data.CS.ImportBankStatement.DataModels
{
    public class DataLog
    {
        public Guid LogsId { get; set; }
        public DateTime DateChange { get; set; }
        public string ActEvent { get; set; }
        /// <summary>
        /// Author and ManprocId may be null, but IdRecord cannot.
        /// </summary>
        public Guid? Author { get; set; }
        public Guid? ManprocId { get; set; }
        public string Description { get; set; }
        public string NameSection { get; set; }
        public Guid IdRecord { get; set; }
        public string NameTable { get; set; }
    }
}
