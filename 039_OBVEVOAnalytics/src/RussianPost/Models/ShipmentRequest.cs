/*
 * Outgoing shipment body that holds recipient name parts, a destination address in the -to fields,
 * weight, mail category and type, notice options, rates and a post office code, each mapped to a
 * hyphenated wire key. The -to fields use the same address parts as CleanAddressResponse except
 * hotel, so a cleaned address can fill them one for one, with index-to needing a parse from string
 * to int. Properties without DataMember take no part in data contract serialization.
 */
using System.Runtime.Serialization;

namespace OBVEVO.Analytics.RussianPost.Models
{
    [DataContract]
    public class ShipmentRequest
    {
        /// <summary>
        /// Nullable, unlike the other flags, so leaving it unset can be told apart from an explicit
        /// false.
        /// </summary>
        [DataMember(Name = "no-return")] public bool? NoReturn { get; set; }

        [DataMember(Name = "recipient-name")] public string recipient_name { get; set; }

        /// <summary>
        /// Non-nullable flags and ints such as this one default to false or 0, and because
        /// DataMember emits default values unless told otherwise, those defaults are sent even when
        /// never set.
        /// </summary>
        [DataMember(Name = "with-simple-notice")]
        public bool with_simple_notice { get; set; }

        [DataMember(Name = "with-order-of-notice")]
        public bool with_order_of_notice { get; set; }

        [DataMember(Name = "insr-value")] public int insr_value { get; set; }

        [DataMember(Name = "envelope-type")] public string envelope_type { get; set; }

        [DataMember(Name = "payment-method")] public string payment_method { get; set; }

        [DataMember(Name = "surname")] public string surname { get; set; }

        [DataMember(Name = "given-name")] public string given_name { get; set; }

        [DataMember(Name = "middle-name")] public string middle_name { get; set; }

        [DataMember(Name = "mail-direct")] public int mail_direct { get; set; }

        [DataMember(Name = "address-type-to")] public string address_type_to { get; set; }

        [DataMember(Name = "index-to")] public int index_to { get; set; }

        [DataMember(Name = "region-to")] public string region_to { get; set; }

        [DataMember(Name = "place-to")] public string place_to { get; set; }

        [DataMember(Name = "street-to")] public string street_to { get; set; }

        [DataMember(Name = "house-to")] public string house_to { get; set; }

        [DataMember(Name = "location-to")] public string location_to { get; set; }

        [DataMember(Name = "num-address-type-to")]
        public string num_address_type_to { get; set; }

        [DataMember(Name = "letter-to")] public string letter_to { get; set; }

        [DataMember(Name = "room-to")] public string room_to { get; set; }

        [DataMember(Name = "slash-to")] public string slash_to { get; set; }

        [DataMember(Name = "office-to")] public string office_to { get; set; }

        [DataMember(Name = "building-to")] public string building_to { get; set; }

        [DataMember(Name = "corpus-to")] public string corpus_to { get; set; }

        [DataMember(Name = "area-to")] public string area_to { get; set; }

        [DataMember(Name = "mass")] public int mass { get; set; }

        [DataMember(Name = "mail-category")] public string mail_category { get; set; }

        [DataMember(Name = "mail-type")] public string mail_type { get; set; }

        [DataMember(Name = "order-num")] public string order_num { get; set; }

        /// <summary>
        /// The total rate and VAT are ints, while the per-part rates below are strings, so summing
        /// or comparing them needs a conversion first.
        /// </summary>
        [DataMember(Name = "total-rate-wo-vat")]
        public int total_rate_wo_vat { get; set; }

        [DataMember(Name = "total-vat")] public int total_vat { get; set; }

        [DataMember(Name = "barcode")] public string barcode { get; set; }

        [DataMember(Name = "ground-rate-with-vat")]
        public string ground_rate_with_vat { get; set; }

        [DataMember(Name = "mass-rate-with-vat")]
        public string mass_rate_with_vat { get; set; }

        [DataMember(Name = "notice-rate-with-vat")]
        public string notice_rate_with_vat { get; set; }

        [DataMember(Name = "postoffice-code")] public string postOfficeCode { get; set; }

        /// <summary>
        /// Has no DataMember attribute, so data contract serialization skips it and it is never
        /// written to or read from the payload.
        /// </summary>
        public string postOfficeAddress { get; set; }

        [DataMember(Name = "comment")] public string comment { get; set; }

        [DataMember(Name = "id")] public string id { get; set; }

        [DataMember(Name = "with-electronic-notice")]
        public bool with_electronic_notice { get; set; }

        [DataMember(Name = "with-uzeuv-notice")]
        public bool with_uzeuv_notice { get; set; }
    }
}
