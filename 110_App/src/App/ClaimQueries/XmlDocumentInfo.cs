/*
 * Shapes XML for XmlSerializer. XmlDocumentInfo is the BankruptcyData root element, and each
 * public property becomes a child element named after that property. Asset lists are arrays
 * wrapped in holder classes, and the filing facts sit in FilingDetails.
 */
using App.Records;
using System;
using System.Xml.Serialization;

namespace App.ClaimQueries
{
    [Serializable]
    [XmlRoot("BankruptcyData")]
    public class XmlDocumentInfo
    {
        /// <summary>
        /// A property left null is omitted when writing, and it stays null after reading a document
        /// that lacks that element.
        /// </summary>
        public PropertyAssetList PropertyAssets { get; set; }

        public CashAssetList CashAssets { get; set; }

        public FilingDetails Filing { get; set; }

        public Catalog Catalog { get; set; }

        public ExemptionSchedule Exemptions { get; set; }

        public ClaimsSchedule Claims { get; set; }

        public SummarySchedule Summary { get; set; }
    }

    public class RecordBase
    {
        public string Text { get; set; }

        public string Name { get; set; }

        public string Description { get; set; }

        public DerivedRecord Record { get; set; }

        public string Notes { get; set; }

        public decimal Balance { get; set; }

        public decimal Amount { get; set; }
    }

    public class PropertyAssetList
    {
        public PropertyAsset[] Items { get; set; }
    }

    public class CashAssetList
    {
        public CashAsset[] Items { get; set; }
    }

    public class FilingDetails
    {
        public RecordBase2 Utility { get; set; }

        public DerivedRecord Debtor { get; set; }

        public string CaseNumber { get; set; }

        public string Judge { get; set; }

        public string Venue { get; set; }

        public string Trustee { get; set; }

        /// <summary>
        /// Unlike Petition.FilingDate, this is a DateTime, so the XML value must be a valid date
        /// and time for reading to succeed.
        /// </summary>
        public DateTime FilingDate { get; set; }

        public string District { get; set; }

        public string Division { get; set; }

        public ConnectionSettings Food { get; set; }

        public bool IsJoint { get; set; }

        public bool IsAmended { get; set; }
    }

    public class ExemptionSchedule
    {
    }

    public class ClaimsSchedule
    {
    }

    public class SummarySchedule
    {
    }
}
