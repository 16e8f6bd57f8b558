/*
 * Maps a procedure id with its debtor name and short name to and from JSON under explicit keys.
 * Absent keys leave Guid.Empty or null, and no values are checked.
 */
using System;
using Newtonsoft.Json;

namespace GARTARO.Data.CS.RegisterInfo.Models
{
    public class ProcedureModel
    {
        private Guid _procedureId;
        private string _debtorName;
        private string _shortName;

        [JsonProperty("procedureId")]
        public Guid ProcedureId
        {
            get => _procedureId;
            set => _procedureId = value;
        }

        [JsonProperty("debtorName")]
        public string DebtorName
        {
            get => _debtorName;
            set => _debtorName = value;
        }

        [JsonProperty("shortName")]
        public string ShortName
        {
            get => _shortName;
            set => _shortName = value;
        }
    }
}
