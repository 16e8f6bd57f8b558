/*
 * Defines the data shapes of the exchange. ABCSJsonTask holds package metadata: creation time,
 * cover, size, signature, SHA-256 hash and certificate. ABCSCoverletter and its nested classes map
 * a конверт cover letter for XmlSerializer, where element and attribute names in the attributes
 * must match the XML exactly, and JSONReceiver wraps a list of ResultReceiver.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
namespace valvinia.evrono.Models
{
    public class ABCSJsonTask
    {
        public DateTime DateTimeCreate { get; set; }
        public string Cover { get; set; }
        public long PackageSize { get; set; }
        public string PackageSign { get; set; }
        public string PackageSHA256 { get; set; }
        public string Certificate { get; set; }
        public string CertificateId { get; set; }
    }

    // Классы для XmlSerializer
    [XmlRoot("конверт")]
    public class ABCSCoverletter
    {
        [XmlAttribute("id")]
        public string Id { get; set; }

        [XmlElement("отправитель")]
        public ABCSParty Sender { get; set; }

        [XmlElement("получатель")]
        public ABCSParty Receiver { get; set; }

        /// <summary>
        /// Debtor, procedure, AU and SRO are nested under в_рамках_процедуры_ЗОБ. EDO_XML_Main
        /// reads the letter separately with an XmlReader and looks for формализованное_содержимое
        /// rather than форма.
        /// </summary>
        [XmlElement("в_рамках_процедуры_ЗОБ")]
        public ABCSProcedureWrapper Procedure { get; set; }

        [XmlElement("форма")]
        public ABCSForm Form { get; set; }
    }

    /// <summary>
    /// Used for both sender and receiver; an attribute missing from the XML leaves its property
    /// null.
    /// </summary>
    public class ABCSParty
    {
        [XmlAttribute("id")]
        public string Id { get; set; }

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
    }

    public class ABCSProcedureWrapper
    {
        [XmlElement("должник")]
        public Debtor Debtor { get; set; }

        [XmlElement("процедура")]
        public ABCSProcedure Procedure { get; set; }

        [XmlElement("ау")]
        public ABCSAU AU { get; set; }

        [XmlElement("сро")]
        public ABCSSRO SRO { get; set; }
    }

    public class ABCSProcedure
    {
        /// <summary>
        /// Both values are kept as strings exactly as written in the attributes.
        /// </summary>
        [XmlAttribute("номер_дела")]
        public string CaseNumber { get; set; }

        [XmlAttribute("номер_сообщения_в_ефрсб")]
        public string MessageNumber { get; set; }
    }

    public class ABCSAU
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

    public class ABCSSRO
    {
        [XmlAttribute("наименование")]
        public string Name { get; set; }

        [XmlAttribute("регистрационный_номер")]
        public string RegistrationNumber { get; set; }
    }

    public class ABCSForm
    {
        [XmlAttribute("code")]
        public string Code { get; set; }

        [XmlAttribute("наименование")]
        public string Name { get; set; }
    }

    // Классы для JsonSerializer

    public class JSONReceiver
    {
        /// <summary>
        /// Stays null when the input has no results entry.
        /// </summary>
        public List<ResultReceiver> results { get; set; }
    }
}
