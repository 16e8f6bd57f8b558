/*
 * Data models for an exchange package. ExchangeManifest and ExchangeManifestFile are written as
 * JSON through Newtonsoft attributes. ABRDCoverletter and its parts are written by XmlSerializer
 * under the Cyrillic element and attribute names given in the attributes. EfrsbData has no
 * serialization attributes, and its fields line up with those carried by Debtor and ABRDProcedure.
 * None of the classes validate their values.
 */
using Newtonsoft.Json;
using System;
using System.Xml.Serialization;

namespace valvinia.evrono.Models
{
    #region evrono.cs

    /// <summary>
    /// Each property is written under the JSON key named in its attribute, whatever the C# name.
    /// </summary>
    public class ExchangeManifest
    {
        [JsonProperty("DateTimeCreate")]
        public DateTime DateTimeCreate { get; set; }
        [JsonProperty("Id")]
        public string Id { get; set; }
        [JsonProperty("Coverletter")]
        public string Coverletter { get; set; }
        [JsonProperty("SenderINN")]
        public string SenderINN { get; set; }
        [JsonProperty("ReceiverINN")]
        public string ReceiverINN { get; set; }
        /// <summary>
        /// When this is null, the key is left out of the JSON entirely. The other null strings are
        /// written as null.
        /// </summary>
        [JsonProperty("ReceiverTest", NullValueHandling = NullValueHandling.Ignore)]
        public string ReceiverTest { get; set; }
        [JsonProperty("DebtorINN")]
        public string DebtorINN { get; set; }
        [JsonProperty("BankruptId")]
        public string BankruptId { get; set; }
        [JsonProperty("EFRSB")]
        public string EFRSB { get; set; }
        [JsonProperty("CaseNumber")]
        public string CaseNumber { get; set; }
        [JsonProperty("Thumbprint")]
        public string Thumbprint { get; set; }
        /// <summary>
        /// Lists each file in the package by name and its sha256 string.
        /// </summary>
        [JsonProperty("Files")]
        public ExchangeManifestFile[] Files { get; set; }
    }

    public class ExchangeManifestFile
    {
        [JsonProperty("Name")]
        public string Name { get; set; }
        [JsonProperty("sha256")]
        public string sha256 { get; set; }
    }

    /// <summary>
    /// The XML root element is конверт. XmlSerializer omits null attributes and elements, so unset
    /// parties or sections simply vanish from the output.
    /// </summary>
    [XmlRoot("конверт")]
    public class ABRDCoverletter
    {
        [XmlAttribute("id")]
        public string Id { get; set; }

        [XmlElement("отправитель")]
        public ABRDParty Sender { get; set; }

        [XmlElement("получатель")]
        public ABRDParty Receiver { get; set; }

        [XmlElement("в_рамках_процедуры_ЗОБ")]
        public ABRDProcedureWrapper Procedure { get; set; }

        [XmlElement("форма")]
        public ABRDForm Form { get; set; }
    }

    /// <summary>
    /// A plain carrier with no XML or JSON naming, so it serializes under its C# property names.
    /// </summary>
    public class EfrsbData
    {
        public string DebtorINN { get; set; }
        public string SenderINN { get; set; }
        public string CaseNumber { get; set; }
        public string MessageNumber { get; set; }
        public string BankruptId { get; set; }
        public string BankruptGuid { get; set; }
        public string EfrsbMessageGuid { get; set; }
    }

    /// <summary>
    /// Used for both sender and receiver. All values are optional string attributes.
    /// </summary>
    public class ABRDParty
    {
        [XmlAttribute("тип")]
        public string Type { get; set; }
        [XmlAttribute("ИНН")]
        public string INN { get; set; }
        [XmlAttribute("наименование")]
        public string Name { get; set; }
        [XmlAttribute("фамилия")]
        public string LastName { get; set; }
        [XmlAttribute("имя")]
        public string FirstName { get; set; }
        [XmlAttribute("отчество")]
        public string MiddleName { get; set; }
        [XmlAttribute("тест")]
        public string Test { get; set; }
    }

    public class ABRDProcedureWrapper
    {
        /// <summary>
        /// Debtor, procedure, АУ and СРО appear as child elements in that order within the wrapper
        /// element.
        /// </summary>
        [XmlElement("должник")]
        public Debtor Debtor { get; set; }
        [XmlElement("процедура")]
        public ABRDProcedure Procedure { get; set; }
        [XmlElement("ау")]
        public ABRDAU AU { get; set; }
        [XmlElement("сро")]
        public ABRDSRO SRO { get; set; }
    }

    public class Debtor
    {
        [XmlAttribute("тип")]
        public string Type { get; set; }
        [XmlAttribute("фамилия")]
        public string LastName { get; set; }
        [XmlAttribute("имя")]
        public string FirstName { get; set; }
        [XmlAttribute("отчество")]
        public string MiddleName { get; set; }
        /// <summary>
        /// Latin attribute names sit among Cyrillic ones. XML names are case-sensitive, so
        /// BankruptId and bankruptGuid must match exactly when reading.
        /// </summary>
        [XmlAttribute("BankruptId")]
        public string BankruptId { get; set; }
        [XmlAttribute("bankruptGuid")]
        public string BankruptGuid { get; set; }
        [XmlAttribute("ИНН")]
        public string INN { get; set; }
    }

    public class ABRDProcedure
    {
        [XmlAttribute("номер_дела")]
        public string CaseNumber { get; set; }
        [XmlAttribute("номер_сообщения_в_ефрсб")]
        public string MessageNumber { get; set; }
        /// <summary>
        /// Matched case-sensitively as efrsbMessageGuid, unlike the Cyrillic attributes beside it.
        /// </summary>
        [XmlAttribute("efrsbMessageGuid")]
        public string EfrsbMessageGuid { get; set; }
    }

    public class ABRDAU
    {
        [XmlAttribute("фамилия")]
        public string LastName { get; set; }
        [XmlAttribute("имя")]
        public string FirstName { get; set; }
        [XmlAttribute("отчество")]
        public string MiddleName { get; set; }
        [XmlAttribute("ИНН")]
        public string INN { get; set; }
    }

    public class ABRDSRO
    {
        [XmlAttribute("наименование")]
        public string Name { get; set; }
        [XmlAttribute("регистрационный_номер")]
        public string RegistrationNumber { get; set; }
    }

    /// <summary>
    /// The form element carries only two attributes, code and наименование.
    /// </summary>
    public class ABRDForm
    {
        [XmlAttribute("code")]
        public string Code { get; set; }

        [XmlAttribute("наименование")]
        public string Name { get; set; }
    }
    #endregion
}
