/*
 * Defines data-contract classes whose JSON member names come from their DataMember attributes,
 * covering API errors, error lists, shipment batch summaries, a request stamp and an
 * online-balance flag, along with a JSON helper and two exception types. JsonHelper turns text
 * into any of these types and back with DataContractJsonSerializer, so the Name values in the
 * attributes, not the property names, decide the JSON keys. Deserialize trims the text and reads
 * it into T. On any failure it logs the text and returns a freshly constructed T, so callers get
 * an object either way and must inspect its fields to notice a failure. HttpApiException pairs an
 * HTTP status code with a message, and ApiException2 wraps one as both its inner exception and a
 * field it can hand back.
 */
using log4net;
using System;
using System.IO;
using System.Net;
using System.Text;


namespace Api
{
    /// <summary>
    /// A single error with code, details and position, read from or written to keys "error-code",
    /// "error-details" and "position". Renaming a C# property leaves the JSON unchanged, but
    /// editing a Name value changes which key is matched. The private fields carry no DataMember,
    /// so they only back the properties.
    /// </summary>
    [System.Runtime.Serialization.DataContractAttribute()]
    public class ApiError
    {
        private string errorCode;
        
        private string errorDetails;
        
        /// <summary>
        /// An int, so when "position" is absent from the JSON it stays 0, indistinguishable from an
        /// explicit 0.
        /// </summary>
        private int position;
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="error-code")]
        public string ErrorCode
        {
            get
            {
                return this.errorCode;
            }
            set
            {
                this.errorCode = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="error-details")]
        public string ErrorDetails
        {
            get
            {
                return this.errorDetails;
            }
            set
            {
                this.errorDetails = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="position")]
        public int Position
        {
            get
            {
                return this.position;
            }
            set
            {
                this.position = value;
            }
        }
    }
    
    
    /// <summary>
    /// Groups a list of error entries under "error-codes" with a position. If the key is missing,
    /// ErrorCodes stays null rather than becoming an empty list, so callers must check before
    /// iterating.
    /// </summary>
    [System.Runtime.Serialization.DataContractAttribute()]
    public class ErrorReport
    {
        
        private ErrorList errorCodes;
        
        private int position;
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="error-codes")]
        public ErrorList ErrorCodes
        {
            get
            {
                return this.errorCodes;
            }
            set
            {
                this.errorCodes = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="position")]
        public int Position
        {
            get
            {
                return this.position;
            }
            set
            {
                this.position = value;
            }
        }
    }
    
    
    /// <summary>
    /// Its JSON keys are single letters that differ only by case ("A" and "a" are two distinct
    /// members, as are "B" and "b"). Matching is case-sensitive, so every Name must keep its exact
    /// case.
    /// </summary>
    [System.Runtime.Serialization.DataContractAttribute()]
    public class ErrorEntry
    {
        
        private string code;
        
        private string description;
        
        private string source;
        
        private int index;
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="A")]
        public string Code
        {
            get
            {
                return this.code;
            }
            set
            {
                this.code = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="a")]
        public string Description
        {
            get
            {
                return this.description;
            }
            set
            {
                this.description = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="B")]
        public string Source
        {
            get
            {
                return this.source;
            }
            set
            {
                this.source = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="b")]
        public int Index
        {
            get
            {
                return this.index;
            }
            set
            {
                this.index = value;
            }
        }
    }

    /// <summary>
    /// In JSON this collection is written and read as a plain array of ErrorEntry objects. ItemName
    /// only names the elements when the same contract is used with XML serialization.
    /// </summary>
    [System.Runtime.Serialization.CollectionDataContractAttribute(ItemName="error")]
    public class ErrorList : System.Collections.ObjectModel.Collection<ErrorEntry>
    {

    }

    /// <summary>
    /// A flat mirror of one batch record. Every field maps to one hyphenated key, and no value is
    /// checked, parsed or derived here.
    /// </summary>
    [System.Runtime.Serialization.DataContractAttribute()]
    public class ShipmentBatch
    {
        
        private string batchName;
        
        private string batchStatus;
        
        /// <summary>
        /// Dates are kept as strings, so their format is whatever the JSON carries and no parsing
        /// happens here. The same holds for list-number-date.
        /// </summary>
        private string batchStatusDate;
        
        private string deliveryNoticePaymentMethod;
        
        private bool international;
        
        private int listNumber;

        private string listNumberDate;
        
        private string mailCategory;
        
        private string mailCategoryText;
        
        private string mailRank;
        
        private string mailType;
        
        private string mailTypeText;
        
        private string paymentMethod;
        
        /// <summary>
        /// Null when "postmarks" is missing from the JSON. An empty JSON array gives an empty list
        /// instead.
        /// </summary>
        private System.Collections.Generic.List<string> postmarks;
        
        private string postofficeAddress;
        
        private string postofficeCode;
        
        private string postofficeName;
        
        /// <summary>
        /// The sums, count and mass are ints. A JSON value with a fraction, or one beyond int range
        /// (for example 3000000000), makes reading fail, and through JsonHelper.Deserialize that
        /// yields an empty ShipmentBatch instead of a partial one.
        /// </summary>
        private int shipmentAviaRateSum;
        
        private int shipmentCount;
        
        private int shipmentAviaRateVatSum;
        
        private int shipmentInsureRateSum;
        
        private int shipmentInsureRateVatSum;
        
        private int shipmentMass;
        
        private int shipmentMassRateSum;
        
        private int shipmentMassRateVatSum;
        
        private int shipmentSmsNoticeRateSum;

        private int shipmentSmsNoticeRateVatSum;
        
        private string shippingNoticeType;
        
        private string transportType;
        
        private bool useOnlineBalance;

        [System.Runtime.Serialization.DataMemberAttribute(Name="batch-name")]
        public string BatchName
        {
            get
            {
                return this.batchName;
            }
            set
            {
                this.batchName = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="batch-status")]
        public string BatchStatus
        {
            get
            {
                return this.batchStatus;
            }
            set
            {
                this.batchStatus = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="batch-status-date")]
        public string BatchStatusDate
        {
            get
            {
                return this.batchStatusDate;
            }
            set
            {
                this.batchStatusDate = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="delivery-notice-payment-method")]
        public string DeliveryNoticePaymentMethod
        {
            get
            {
                return this.deliveryNoticePaymentMethod;
            }
            set
            {
                this.deliveryNoticePaymentMethod = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="international")]
        public bool International
        {
            get
            {
                return this.international;
            }
            set
            {
                this.international = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="list-number")]
        public int ListNumber
        {
            get
            {
                return this.listNumber;
            }
            set
            {
                this.listNumber = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="list-number-date")]
        public string ListNumberDate
        {
            get
            {
                return this.listNumberDate;
            }
            set
            {
                this.listNumberDate = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="mail-category")]
        public string MailCategory
        {
            get
            {
                return this.mailCategory;
            }
            set
            {
                this.mailCategory = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="mail-category-text")]
        public string MailCategoryText
        {
            get
            {
                return this.mailCategoryText;
            }
            set
            {
                this.mailCategoryText = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="mail-rank")]
        public string MailRank
        {
            get
            {
                return this.mailRank;
            }
            set
            {
                this.mailRank = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="mail-type")]
        public string MailType
        {
            get
            {
                return this.mailType;
            }
            set
            {
                this.mailType = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="mail-type-text")]
        public string MailTypeText
        {
            get
            {
                return this.mailTypeText;
            }
            set
            {
                this.mailTypeText = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="payment-method")]
        public string PaymentMethod
        {
            get
            {
                return this.paymentMethod;
            }
            set
            {
                this.paymentMethod = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="postmarks")]
        public System.Collections.Generic.List<string> Postmarks
        {
            get
            {
                return this.postmarks;
            }
            set
            {
                this.postmarks = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="postoffice-address")]
        public string PostofficeAddress
        {
            get
            {
                return this.postofficeAddress;
            }
            set
            {
                this.postofficeAddress = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="postoffice-code")]
        public string PostofficeCode
        {
            get
            {
                return this.postofficeCode;
            }
            set
            {
                this.postofficeCode = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="postoffice-name")]
        public string PostofficeName
        {
            get
            {
                return this.postofficeName;
            }
            set
            {
                this.postofficeName = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="shipment-avia-rate-sum")]
        public int ShipmentAviaRateSum
        {
            get
            {
                return this.shipmentAviaRateSum;
            }
            set
            {
                this.shipmentAviaRateSum = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="shipment-count")]
        public int ShipmentCount
        {
            get
            {
                return this.shipmentCount;
            }
            set
            {
                this.shipmentCount = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="shipment-avia-rate-vat-sum")]
        public int ShipmentAviaRateVatSum
        {
            get
            {
                return this.shipmentAviaRateVatSum;
            }
            set
            {
                this.shipmentAviaRateVatSum = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="shipment-insure-rate-sum")]
        public int ShipmentInsureRateSum
        {
            get
            {
                return this.shipmentInsureRateSum;
            }
            set
            {
                this.shipmentInsureRateSum = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="shipment-insure-rate-vat-sum")]
        public int ShipmentInsureRateVatSum
        {
            get
            {
                return this.shipmentInsureRateVatSum;
            }
            set
            {
                this.shipmentInsureRateVatSum = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="shipment-mass")]
        public int ShipmentMass
        {
            get
            {
                return this.shipmentMass;
            }
            set
            {
                this.shipmentMass = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="shipment-mass-rate-sum")]
        public int ShipmentMassRateSum
        {
            get
            {
                return this.shipmentMassRateSum;
            }
            set
            {
                this.shipmentMassRateSum = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="shipment-mass-rate-vat-sum")]
        public int ShipmentMassRateVatSum
        {
            get
            {
                return this.shipmentMassRateVatSum;
            }
            set
            {
                this.shipmentMassRateVatSum = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="shipment-sms-notice-rate-sum")]
        public int ShipmentSmsNoticeRateSum
        {
            get
            {
                return this.shipmentSmsNoticeRateSum;
            }
            set
            {
                this.shipmentSmsNoticeRateSum = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="shipment-sms-notice-rate-vat-sum")]
        public int ShipmentSmsNoticeRateVatSum
        {
            get
            {
                return this.shipmentSmsNoticeRateVatSum;
            }
            set
            {
                this.shipmentSmsNoticeRateVatSum = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="shipping-notice-type")]
        public string ShippingNoticeType
        {
            get
            {
                return this.shippingNoticeType;
            }
            set
            {
                this.shippingNoticeType = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="transport-type")]
        public string TransportType
        {
            get
            {
                return this.transportType;
            }
            set
            {
                this.transportType = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="use-online-balance")]
        public bool UseOnlineBalance
        {
            get
            {
                return this.useOnlineBalance;
            }
            set
            {
                this.useOnlineBalance = value;
            }
        }
    }
    
    
    /// <summary>
    /// A creation time and revision number, serialized under keys "A" and "a".
    /// </summary>
    [System.Runtime.Serialization.DataContractAttribute()]
    public class RequestStamp
    {
        private System.DateTime createdAt;
        private int revision;

        /// <summary>
        /// Runs only when the object is built in code. DataContractJsonSerializer does not call
        /// constructors when deserializing a data contract, so a read object whose JSON lacks "A"
        /// has CreatedAt set to DateTime.MinValue, not the current time.
        /// </summary>
        public RequestStamp()
        {
            // Local time. The serializer writes a local DateTime in its
            // "/Date(milliseconds+offset)/" form with the machine's UTC offset attached.
            this.CreatedAt = DateTime.Now;
            // A newly built stamp starts at revision 1. Nothing in this class increments it.
            this.Revision = 1;
        }


        [System.Runtime.Serialization.DataMemberAttribute(Name="A")]
        public System.DateTime CreatedAt
        {
            get
            {
                return this.createdAt;
            }
            set
            {
                this.createdAt = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="a")]
        public int Revision
        {
            get
            {
                return this.revision;
            }
            set
            {
                this.revision = value;
            }
        }
    }
    
    
    /// <summary>
    /// Carries the single "online-balance-enabled" flag, which is false when the key is absent.
    /// </summary>
    [System.Runtime.Serialization.DataContractAttribute()]
    public class OnlineBalanceStatus
    {
        
        private bool onlineBalanceEnabled;
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="online-balance-enabled")]
        public bool OnlineBalanceEnabled
        {
            get
            {
                return this.onlineBalanceEnabled;
            }
            set
            {
                this.onlineBalanceEnabled = value;
            }
        }
    }
    
    public static class JsonHelper
    {
        /// <summary>
        /// One logger shared by all calls. It is used only by Deserialize, to record input that
        /// could not be read.
        /// </summary>
        private static ILog log = LogManager.GetLogger(typeof(JsonHelper));



        /// <summary>
        /// The class and new() constraints exist because the failure path returns new T(). The
        /// method never throws: malformed JSON, wrong types, empty text and even null text all end
        /// in the catch block.
        /// </summary>
        public static T Deserialize<T>(string
            text) where T : class, new()
        {
            try
            {
                // Built only to obtain its runtime type. Since new T() creates exactly T, this
                // equals typeof(T), so the serializer uses T's own contract.
                T instance = new T();
                // Trimming drops surrounding whitespace before the UTF-8 bytes are read. A null
                // text throws NullReferenceException here, which the catch below turns into a
                // logged default T.
                MemoryStream stream = new MemoryStream(Encoding.UTF8.GetBytes(text.Trim()));
                // A JSON literal null reads as a null object. The "as T" cast then leaves null,
                // and no exception is raised.
                T result = (new System
                    .Runtime.Serialization.Json.DataContractJsonSerializer(instance.GetType())).ReadObject(stream) as T;
                stream.Close();
                // The result is already of type T, so this returns the same object. For a null
                // result, ChangeType to a reference type also returns null, meaning the text
                // "null" yields null and not new T().
                return (T)(Convert.ChangeType(result, typeof(T)));
            }
            catch (Exception ex)
            {
                // Only exactly empty text skips the log. For example, "" throws while reading and
                // returns silently, while "   " trims to the same empty input but differs from
                // string.Empty, so it is logged.
                if (text != string.Empty)
                {
                    // Writes the whole input text and only the exception message, so the stack
                    // trace and exception type are not recorded.
                    log.ErrorFormat("Error in deserialiation of string {0} msg {1}", text, ex.Message);
                }
                // Runs T's constructor, unlike a successful read. A failed RequestStamp therefore
                // comes back with the current time and revision 1, which can look like valid data.
                return new T();
            }
        }

        /// <summary>
        /// The contract is taken from the static type T, not the runtime type of value. The
        /// serializer rejects a derived instance whose type is not declared as known, and unlike
        /// Deserialize, any exception here reaches the caller.
        /// </summary>
        public static string Serialize<T>(T value)
        {
            MemoryStream stream = new MemoryStream();
            new System.Runtime.Serialization.Json.DataContractJsonSerializer(typeof(T)).WriteObject(stream, value);
            byte[] jsonBytes = stream.ToArray();
            stream.Close();
            // DataContractJsonSerializer writes UTF-8 by default, so decoding the full buffer as
            // UTF-8 reproduces the JSON text. A null value gives the text "null".
            return Encoding.UTF8.GetString(jsonBytes, 0, jsonBytes.Length);
        }
    }
    

    
    /// <summary>
    /// An exception holding an HTTP status code and a separate message string. The inherited
    /// Exception.Message returns the reason passed to the base constructor, while GetMessage
    /// returns the message argument, so the two can differ.
    /// </summary>
    public class HttpApiException : System.Exception
    {
        
        private System.Net.HttpStatusCode statusCode;
        
        private string message;
        
        public System.Net.HttpStatusCode GetStatusCode()
        {
            return this.statusCode;
        }
        
        public void SetStatusCode(System.Net.HttpStatusCode value)
        {
            this.statusCode = value;
        }
        
        public string GetMessage()
        {
            return this.message;
        }
        
        public void SetMessage(string value)
        {
            this.message = value;
        }
        
        /// <summary>
        /// Passes a null reason, so the inherited Exception.Message falls back to the framework's
        /// default text naming the exception type. The status and message are reachable only
        /// through GetStatusCode and GetMessage.
        /// </summary>
        public HttpApiException(HttpStatusCode statusCode, string message) : 
                this(null, null, statusCode, message)
        {
        }
        
        public HttpApiException(string reason, HttpStatusCode statusCode, string message) : 
                this(reason, null, statusCode, message)
        {
        }
        
        /// <summary>
        /// Every other constructor chains here. The reason and inner exception go to the base
        /// class, and the status and message are stored through the setters.
        /// </summary>
        public HttpApiException(string reason, System.Exception innerException, HttpStatusCode statusCode, 
                    string message) : 
                base(reason, innerException)
        {
            this.SetStatusCode(statusCode);
            this.SetMessage(message);
        }
    }
    
    /// <summary>
    /// Wraps an HttpApiException. The wrapped exception becomes InnerException and is also returned
    /// by GetApiError, so callers can read its status code without casting.
    /// </summary>
    public class ApiException2 : System.Exception
    {
        
        private HttpApiException apiError;
        
        public HttpApiException GetApiError()
        {
            return this.apiError;
        }
        
        /// <summary>
        /// Private, so the wrapped error is fixed once the constructor has run.
        /// </summary>
        private void SetApiError(HttpApiException value)
        {
            this.apiError = value;
        }
        
        public ApiException2(string message, HttpApiException apiError) : 
                base(message, apiError)
        {
            this.SetApiError(apiError);
        }
    }
}
