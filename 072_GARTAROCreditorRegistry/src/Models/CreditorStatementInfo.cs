using Newtonsoft.Json;
using OBVEVO.Domain.Registry;
using System;

namespace GARTARO.CreditorRegistry.Models
{
    /// <summary>
    /// Информация о заявлении кредитора.
    /// </summary>
    public class CreditorStatementInfo
    {
        /// <summary>
        /// Идентификатор заявления кредитора в учётной системе.
        /// </summary>
        [JsonProperty("id")]
        public Guid Id { get; set; }

        /// <summary>
        /// Идентификатор производства в учётной системе.
        /// </summary>
        [JsonProperty("manProcId")]
        public Guid ManProcId { get; set; }

        /// <summary>
        /// Наименование кредитора.
        /// </summary>
        [JsonProperty("creditorName")]
        public string CreditorName
        {
            get
            {
                return _creditorName;
            }
            set
            {
                // The limit is 255 characters, and over-long input is cut without any error.
                _creditorName = MaxLengthStr(value, 255);
            }
        }

        /// <summary>
        /// ИНН кредитора.
        /// </summary>
        [JsonProperty("creditorINN")]
        public string CreditorINN
        {
            get
            {
                return _creditorINN;
            }
            set
            {
                // The limit is 12 characters, and over-long input is cut without any error.
                _creditorINN = MaxLengthStr(value, 12);
            }
        }

        /// <summary>
        /// ОГРН кредитора.
        /// </summary>
        [JsonProperty("creditorOGRN")]
        public string CreditorOGRN
        {
            get
            {
                return _creditorOGRN;
            }
            set
            {
                // The limit is 15 characters, and over-long input is cut without any error.
                _creditorOGRN = MaxLengthStr(value, 15);
            }
        }

        /// <summary>
        /// Является кредитором юридическим лицом.
        /// </summary>
        [JsonProperty("creditorIsOrganization")]
        public bool CreditorIsOrganization { get; set; } = false;

        /// <summary>
        /// Дата получения заявления кредитора.
        /// </summary>
        [JsonProperty("receiptDate")]
        public DateTime ReceiptDate { get; set; }

        /// <summary>
        /// Наименование документа, являющегося основанием для заявления требования.
        /// </summary>
        [JsonProperty("reasonDocName")]
        public string ReasonDocName
        {
            get
            {
                return _reasonDocName;
            }
            set
            {
                // The limit is 255 characters, and over-long input is cut without any error.
                _reasonDocName = MaxLengthStr(value, 255);
            }
        }

        /// <summary>
        /// Номер документа, являющегося основанием для заявления требования.
        /// </summary>
        [JsonProperty("reasonDocNumber")]
        public string ReasonDocNumber
        {
            get
            {
                return _reasonDocNumber;
            }
            set
            {
                // The limit is 50 characters, and over-long input is cut without any error.
                _reasonDocNumber = MaxLengthStr(value, 50);
            }
        }

        /// <summary>
        /// Дата документа, являющегося основанием для заявления требования.
        /// </summary>
        [JsonProperty("reasonDocDate")]
        public DateTime? ReasonDocDate { get; set; }

        /// <summary>
        /// Сумма заявленных требований, $.
        /// </summary>
        [JsonProperty("claimSum")]
        public decimal ClaimSum { get; set; }

        /// <summary>
        /// Сумма требований согласно заявлению кредитора, $.
        /// </summary>
        [JsonProperty("statedClaimAmount")]
        public decimal StatedClaimAmount { get; set; }

        /// <summary>
        /// Направлено на проверку.
        /// </summary>
        [JsonProperty("reviewSent")]
        public ReviewSentStatuses ReviewSent { get; set; }

        /// <summary>
        /// Дата и время создания заявления кредитора.
        /// </summary>
        [JsonProperty("dateTimeCreated")]
        public DateTime DateTimeCreated { get; set; } = DateTime.Now;

        /// <summary>
        /// Дата отправки на проверку.
        /// </summary>
        [JsonProperty("dateReviewSent")]
        public DateTime? DateReviewSent { get; set; }

        /// <summary>
        /// The backing fields start as String.Empty, so an object that is never assigned reads as
        /// empty rather than null.
        /// </summary>
        private string _creditorName = String.Empty;

        private string _creditorINN = String.Empty;

        private string _creditorOGRN = String.Empty;

        private string _reasonDocName = String.Empty;

        private string _reasonDocNumber = String.Empty;

        /// <summary>
        /// Cuts a value to at most maxLength characters. Null or empty input is returned as is, so
        /// a setter can store null despite the String.Empty field defaults. A maxLength of zero or
        /// less always yields String.Empty.
        /// </summary>
        private string MaxLengthStr(string str, int maxLength)
        {
            if (maxLength <= 0)
            {
                return String.Empty;
            }

            // Values already within the limit are kept exactly, including any leading or trailing
            // spaces. Only over-long values are trimmed.
            if (String.IsNullOrEmpty(str) || str.Length <= maxLength)
            {
                return str;
            }

            // Trimming comes before cutting so that surrounding spaces don't use up the limit. For
            // example, with maxLength 12, "  770123456789  " (16 characters) trims to 12
            // characters and is kept whole. A 20-character value with no spaces keeps its first
            // 12.
            var trimmed = str.Trim();
            return trimmed.Length <= maxLength ? trimmed : trimmed.Substring(0, maxLength);
        }
    }
}
