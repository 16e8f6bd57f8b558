/*
 * Bundles one worker packet request into a single JSON-bound object: the workers list, debtor and
 * manager details, procedure data, template type, statement date and mail-out mask.
 */
namespace OBVEVO.Domain.Workers.PacketRequest
{
    using System.Collections.Generic;
    using Debtor.DebtorData;
    using Manager.ManagerData;
    using Newtonsoft.Json;

    public class WorkerPacketRequestInfo
    {
        [JsonProperty("workers")]
        public List<WorkerInfo> Workers { get; set; }

        /// <summary>
        /// Several keys are Cyrillic words; the JSON must use exactly these keys, or the properties
        /// stay null.
        /// </summary>
        [JsonProperty("должник")]
        public DebtorFullInfo DebtorInfo { get; set; }

        [JsonProperty("управляющий")]
        public ManagerFullInfo ManagerInfo { get; set; }

        /// <summary>
        /// Because the type is object, Newtonsoft.Json fills this with a generic token tree instead
        /// of a typed model.
        /// </summary>
        [JsonProperty("процедура")]
        public object ProcedureInfo { get; set; }

        [JsonProperty("типШаблона")]
        public TypeWorkerPacketRequest RequestType { get; set; }

        /// <summary>
        /// The date is kept as a string, with no parsing or format check here.
        /// </summary>
        [JsonProperty("датаПриемаЗаявления")]
        public string DeclarationDate { get; set; }

        [JsonProperty("mailOutMask")]
        public string MailOutMask { get; set; }
    }
}
