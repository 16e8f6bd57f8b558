/*
 * Defines the data contracts for JSON exchanged with the Russian Post service, covering batch
 * details, batch upload errors, settings and a request counter, plus helpers that convert them to
 * and from strings. DataMember names map hyphenated JSON keys onto underscore properties, and
 * members without a name use the property name as the key. ReadFromString and WriteToString both
 * go through DataContractJsonSerializer with UTF-8 text, and the reader returns an empty instance
 * on failure instead of throwing.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using System.Text;

namespace OBVEVO.Analytics.RussianPost.Models
{
    #region Загрузка редактирование файла партии
    /// <summary>
    /// Error for one position, with a single code and details string keyed error-code and
    /// error-details.
    /// </summary>
    [DataContract]
    public class ErrorsBatch
    {
        [DataMember(Name = "error-code")]
        public string error_code { get; set; }
        [DataMember(Name = "error-details")]
        public string error_details { get; set; }
        [DataMember(Name = "position")]
        public int position { get; set; }
    }
    /// <summary>
    /// Error entry for one position, holding its list of error codes under the error-codes key.
    /// </summary>
    [DataContract]
    public class errors
    {
        [DataMember(Name = "error-codes")]
        public error_codes error_codes { get; set; }
        [DataMember(Name = "position")]
        public int position { get; set; }
    }
    [DataContract]
    public class error 
    {
        [DataMember]
        public string code { get; set; }
        [DataMember]
        public string description { get; set; }
        [DataMember]
        public string details { get; set; }
        [DataMember]
        public int position { get; set; }
    }
    /// <summary>
    /// Collection contract, so error-codes is read and written as a JSON array of error objects.
    /// </summary>
    [CollectionDataContract(ItemName = "error")]
    public class error_codes : System.Collections.ObjectModel.Collection<error>
    {
    }
    [DataContract]
    public class Batch
    {
        [DataMember(Name = "batch-name")]
        public string batch_name { get; set; }
        [DataMember(Name = "batch-status")]
        public string batch_status { get; set; }
        /// <summary>
        /// Dates stay raw strings and are never parsed into DateTime.
        /// </summary>
        [DataMember(Name = "batch-status-date")]
        public string batch_status_date { get; set; }
        [DataMember(Name = "delivery-notice-payment-method")]
        public string delivery_notice_payment_method { get; set; }
        [DataMember(Name = "international")]
        public bool international { get; set; }
        [DataMember(Name = "list-number")]
        public int list_number { get; set; }
        [DataMember(Name = "list-number-date")]
        public string list_number_date { get; set; }
        [DataMember(Name = "mail-category")]
        public string mail_category { get; set; }
        [DataMember(Name = "mail-category-text")]
        public string mail_category_text { get; set; }
        [DataMember(Name = "mail-rank")]
        public string mail_rank { get; set; }
        [DataMember(Name = "mail-type")]
        public string mail_type { get; set; }
        [DataMember(Name = "mail-type-text")]
        public string mail_type_text { get; set; }
        [DataMember(Name = "payment-method")]
        public string payment_method { get; set; }
        [DataMember(Name = "postmarks")]
        public List<string> postmarks { get; set; }
        [DataMember(Name = "postoffice-address")]
        public string postoffice_address { get; set; }
        [DataMember(Name = "postoffice-code")]
        public string postoffice_code { get; set; }
        [DataMember(Name = "postoffice-name")]
        public string postoffice_name { get; set; }
        [DataMember(Name = "shipment-avia-rate-sum")]
        public int shipment_avia_rate_sum { get; set; }
        [DataMember(Name = "shipment-count")]
        public int shipment_count { get; set; }
        [DataMember(Name = "shipment-avia-rate-vat-sum")]
        public int shipment_avia_rate_vat_sum { get; set; }
        [DataMember(Name = "shipment-insure-rate-sum")]
        public int shipment_insure_rate_sum { get; set; }
        [DataMember(Name = "shipment-insure-rate-vat-sum")]
        public int shipment_insure_rate_vat_sum { get; set; }
        [DataMember(Name = "shipment-mass")]
        public int shipment_mass { get; set; }
        [DataMember(Name = "shipment-mass-rate-sum")]
        public int shipment_mass_rate_sum { get; set; }
        [DataMember(Name = "shipment-mass-rate-vat-sum")]
        public int shipment_mass_rate_vat_sum { get; set; }
        [DataMember(Name = "shipment-sms-notice-rate-sum")]
        public int shipment_sms_notice_rate_sum { get; set; }
        [DataMember(Name = "shipment-sms-notice-rate-vat-sum")]
        public int shipment_sms_notice_rate_vat_sum { get; set; }
        [DataMember(Name = "shipping-notice-type")]
        public string shipping_notice_type { get; set; }
        [DataMember(Name = "transport-type")]
        public string transport_type { get; set; }
        [DataMember(Name = "use-online-balance")]
        public bool use_online_balance { get; set; }
    }
    #endregion
    
    #region Ограничение на количество запросов в секунду
    [DataContract]
    public class requests_count
    {
        /// <summary>
        /// Starts at the current local time with one request already counted.
        /// DataContractJsonSerializer does not run this constructor when deserializing, so
        /// instances read from JSON hold only the JSON values.
        /// </summary>
        public requests_count()
        {
            date_requests = DateTime.Now;
            count_requests = 1;
        }

        [DataMember]
        public DateTime date_requests { get; set; }
        [DataMember]
        public int count_requests { get; set; }
    }
    #endregion
    #region Настройки почта России
    /// <summary>
    /// Only the online-balance flag is mapped, and other keys in the settings JSON are ignored on
    /// read.
    /// </summary>
    [DataContract]
    public class RussianPostSettings
    {
        [DataMember(Name = "online-balance-enabled")]
        public bool OnlineBalanceEnabled { get; set; }
    }
    #endregion
    public static class JsonFunctions
    {
        static log4net.ILog _log = log4net.LogManager.GetLogger(typeof(JsonFunctions));
        /// <summary>
        /// Parses json into T. The new() constraint lets the catch hand back a default instance, so
        /// callers get an empty object rather than an exception for invalid, mismatched or null
        /// input.
        /// </summary>
        public static T ReadFromString<T>(string json) where T : class,  new()
        {
            try
            {
                T obj = new T();
                // Trimming removes surrounding whitespace before the text is encoded as UTF-8. A
                // null json throws here and lands in the catch.
                MemoryStream ms = new MemoryStream(Encoding.UTF8.GetBytes(json.Trim()));
                var serialize = new DataContractJsonSerializer(obj.GetType());
                T result = serialize.ReadObject(ms) as T;
                ms.Close();
                // The result is already a T, so the conversion hands back the same object cast to
                // T.
                return Convert.ChangeType(result, typeof(T)) as T;
            }
            catch (Exception ex)
            {
                // Empty input gets a default instance without logging, while any other failing
                // text, including null, is logged with the exception message.
                if (json != string.Empty)
                    _log.ErrorFormat("Почта России: ошибка при разборе строки, {0}, сообщение об ошибке: \"{1}\"", json, ex.Message);
                return new T() as T;
            }
        }
        /// <summary>
        /// Serializes with the contract of the declared type T and decodes the bytes as UTF-8, the
        /// same encoding ReadFromString expects.
        /// </summary>
        public static string WriteToString<T>(T license)
        {
            MemoryStream ms = new MemoryStream();
            var serialize = new DataContractJsonSerializer(typeof(T));
            serialize.WriteObject(ms, license);
            byte[] arr = ms.ToArray();
            ms.Close();
            return Encoding.UTF8.GetString(arr, 0, arr.Length);
        }
    }
}
