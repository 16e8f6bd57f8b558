/*
 * Groups the data for one worker packet request. It holds the list of workers, the debtor and
 * manager details and an untyped procedure object, along with the template type, a date kept as
 * text and a mail-out mask. Several of the JSON keys are Cyrillic.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Debtor.DebtorData;
using OBVEVO.Domain.Manager.ManagerData;
using System.Collections.Generic;

namespace OBVEVO.Domain.Workers.PacketRequest
{
    public class WorkerPacketRequestInfo
    {
        [JsonProperty("workers")]
        public List<WorkerInfo> Workers { get; set; }

        [JsonProperty("должник")]
        public DebtorFullInfo DebtorInfo { get; set; }

        [JsonProperty("управляющий")]
        public ManagerFullInfo ManagerInfo { get; set; }

        /// <summary>
        /// Declared as object, so Json.NET gives whatever JSON arrives here without binding it to a
        /// specific type.
        /// </summary>
        [JsonProperty("процедура")]
        public object ProcedureInfo { get; set; }

        [JsonProperty("типШаблона")]
        public TypeWorkerPacketRequest RequestType { get; set; }

        [JsonProperty("датаПриемаЗаявления")]
        public string DeclarationDate { get; set; }

        [JsonProperty("mailOutMask")]
        public string MailOutMask { get; set; }
    }
}
