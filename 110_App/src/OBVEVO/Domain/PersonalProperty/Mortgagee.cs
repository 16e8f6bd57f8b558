/*
 * Holds one pledge holder's name, tax number, pledge agreement, claim reference and Russian-format
 * address as JSON-mapped fields, and builds a one-line summary from them. The constructor sets
 * every string to empty and creates an address object, so MortgageeReport can run on a fresh
 * instance. The address's own fields stay unset until JSON fills them.
 */
using System.Text;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;

namespace OBVEVO.Domain.PersonalProperty
{
    public class Mortgagee
    {
        /// <summary>
        /// Наименование залогодержателя
        /// </summary>
        [JsonProperty("name")]
        public string Name { get; set; }
        /// <summary>
        /// ИНН залогодержателя
        /// </summary>
        [JsonProperty("inn")]
        public string Inn { get; set; }
        /// <summary>
        /// Реквизиты договора залога
        /// </summary>
        [JsonProperty("agreement")]
        public string Agreement { get; set; }

        /// <summary>
        /// Идентификатор требования залогодержателя
        /// </summary>
        [JsonProperty("claimId")]
        public string ClaimId { get; set; }
        /// <summary>
        /// Адрес залогодержателя
        /// </summary>
        [JsonProperty("address")]
        public AddressRu Address { get; set; }
        /// <summary>
        /// Строка с информацией о залогодержателе
        /// для того, чтобы не разбирать JSON вручную 
        /// </summary>
        /// <returns></returns>
        public string MortgageeReport()
        {
            // Joins name, agreement and full address in that order, skipping null or empty parts.
            // A ", " goes in only when something is already written, so the text never starts with
            // a comma. For example, name "A", no agreement and address "B" give "A, B", and all
            // three empty give an empty string.
            var report = new StringBuilder();
            if (!string.IsNullOrEmpty(Name))
            {
                report.Append(Name);
            }
            if (!string.IsNullOrEmpty(Agreement))
            {
                if (!string.IsNullOrEmpty(report.ToString()))
                {
                    report.Append(", ");
                }
                report.Append(Agreement);
            }
            if (!string.IsNullOrEmpty(Address.FullAddress))
            {
                if (!string.IsNullOrEmpty(report.ToString()))
                {
                    report.Append(", ");
                }
                report.Append(Address.FullAddress);
            }
            return report.ToString();
        }

        /// <summary>
        /// Конструктор
        /// </summary>
        public Mortgagee()
        {
            // A fresh AddressRu leaves FullAddress null, which the report treats the same as empty
            // and skips.
            Name = string.Empty;
            Inn = string.Empty;
            Agreement = string.Empty;
            ClaimId = string.Empty;
            Address = new AddressRu();
        }
    }
}
