/*
 * One article row for the mass registration page, serialized by Json.NET under the names given in
 * JsonProperty. Each property is a plain wrapper over its backing field, and the three dates go
 * through DateConverter.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace GARTARO.Data.CS.RegisterInfo.Models.kommersant
{
    public class RegisterKommersantModel
    {
        /// <summary>
        /// Value-type fields left unset stay at Guid.Empty or DateTime.MinValue and are serialized
        /// with those values.
        /// </summary>
        Guid _id;
        Guid _managerId;
        string _managerFullname;
        string _inn;
        string _procedureFullname;
        string _procedureShortname;
        DateTime _procedureStart;
        DateTime _procedureFinish;
        DateTime _publicationDate;
        string _publicationNumber;
        string _publicationNewspaper;

        [JsonProperty("id")]
        public Guid Id { get { return _id; } set { _id = value; } }

        [JsonProperty("managerId")]
        public Guid ManagerId { get { return _managerId; } set { _managerId = value; } }

        /// <summary>
        /// The JSON name managerName differs from the property name.
        /// </summary>
        [JsonProperty("managerName")]
        public string ManagerFullname { get { return _managerFullname; } set { _managerFullname = value; } }

        [JsonProperty("inn")]
        public string INN { get { return _inn; } set { _inn = value; } }

        [JsonProperty("procedureFullname")]
        public string ProcedureFullname { get { return _procedureFullname; } set { _procedureFullname = value; } }

        [JsonProperty("procedureShortname")]
        public string ProcedureShortname { get { return _procedureShortname; } set { _procedureShortname = value; } }

        /// <summary>
        /// The JSON key is procedureDate, not procedureStart, so the page and any input being
        /// deserialized must use that key.
        /// </summary>
        [JsonConverter(typeof(DateConverter))]
        [JsonProperty("procedureDate")]
        public DateTime ProcedureStart { get { return _procedureStart; } set { _procedureStart = value; } }

        [JsonConverter(typeof(DateConverter))]
        [JsonProperty("procedureFinish")]
        public DateTime ProcedureFinish { get { return _procedureFinish; } set { _procedureFinish = value; } }

        [JsonConverter(typeof(DateConverter))]
        [JsonProperty("publicationDate")]
        public DateTime PublicationDate { get { return _publicationDate; } set { _publicationDate = value; } }

        [JsonProperty("publicationNumber")]
        public string PublicationNumber { get { return _publicationNumber; } set { _publicationNumber = value; } }

        [JsonProperty("publicationNewspaper")]
        public string PublicationNewspaper { get { return _publicationNewspaper; } set { _publicationNewspaper = value; } }
    }
}
