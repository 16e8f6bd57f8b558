/*
 * Plain data classes whose public fields or properties carry contact records, account details,
 * request statuses and search results, with names spelled in lowercase and with underscores as the
 * keys they hold. Container types nest the records: StatusRequests holds a list of Request,
 * QueryContacts holds ContactLite items along with its QueryParams, and QueryContact wraps one
 * ContactFull. Message carries a text and a numeric code; SimpleRequest<T> and MimelioResponse
 * inherit them and add a status flag and a payload, so one object holds both the outcome and the
 * data. ResultRequestSearch can turn itself into JSON through JavaScriptSerializer.
 */
using System.Collections;
using System.Collections.Generic;

namespace OBVEVO.Analytics.Serialization
{
    public class AuthInfo
    {
        public string token;
        public string email;
    }


    public class Request
    {
        public string code;
        public string type;
        public string inn;
        public string ogrn;
        public string status;
        public string date_start;
        public string access;
        public string name;
    }

    public class StatusRequests
    {
        public IList<Request> requests;
        public string id;
    }

    public class DataEmail
    {
        public string email;
    }

    public class DataId
    {
        public string id;
    }

    public class Message
    {
        public string message;
        public int code;
    }


    /// <summary>
    /// T fixes the payload type per call site, for example DataEmail, DataId or UserInfo, while
    /// message and code come from the base class.
    /// </summary>
    public class SimpleRequest<T> : Message
    {
        public bool status;
        public T data;
    }
    

    /// <summary>
    /// Paging values sit next to the page of results; for example, limit 20 and offset 40 with
    /// total 95 describe items 41 to 60 out of 95.
    /// </summary>
    public class MimelioResponseData
    {
        public int limit;
        public int offset;
        public int total;
        /// <summary>
        /// Items are untyped objects, so each caller must convert them to a concrete type itself.
        /// </summary>
        public IList<object> items;
    }

    public class MimelioResponse:Message
    {
        public bool status;
        public MimelioResponseData data;
    }


    public class RequestSearch
    {
        public string status;
        public IList<ResultRequestSearch> result;

    }

    public class ResultRequestSearch
    {
        public string ogrn;
        public string inn;
        public string title;
        public string fio;
        public string address;

        /// <summary>
        /// ScriptIgnore keeps JavaScriptSerializer from reading this property while serializing;
        /// otherwise Serialize(this) would call the getter again and recurse without end.
        /// </summary>
        [System.Web.Script.Serialization.ScriptIgnore]
        public string Json
        {
            get
            {
                // A new serializer is created on each read, and the result contains only the five
                // public fields above.
                System.Web.Script.Serialization.JavaScriptSerializer jsonSerializer = new System.Web.Script.Serialization.JavaScriptSerializer();

                return jsonSerializer.Serialize(this);
            }
        }
    }



 public   class UserInfo {
	       public string name;
	       public string email;
	       public string phone;
	       /// <summary>
	       /// Held as float, so fractional amounts are kept only to single precision.
	       /// </summary>
	       public float balance;
    }

     public   class QueryContacts {
	      public string query;
	      public IList<ContactLite> items;
	      public int limit;
	      public int offset;
	      public int total;
	      /// <summary>
	      /// The @ prefix allows the C# keyword params to be used as the field name, which is still
	      /// params.
	      /// </summary>
	      public QueryParams @params;
    }

  public   class QueryParams {
	        public string title;
	        public string address;
	        public string region;
	        public string city;
    }

   /// <summary>
   /// Short form of a contact with string properties only, so dates and codes stay unparsed text.
   /// </summary>
   public class ContactLite
    {
       public string ogrn {get; set; }
       public string inn { get; set; }
       public string okpo {get; set; }
       public string stitle {get; set; }
       public string title { get; set; }
       public string fio {get; set; }
       public string address { get; set; }
       public string addressf {get; set; }
       public string date_reg {get; set; }
       public string region {get; set; }
       public string id {get; set; }
    };

   /// <summary>
   /// Every value, including coordinates, dates and the liquidated flag, is a string, so any
   /// parsing happens in the code that reads it.
   /// </summary>
   public class ContactMimelioSeparated
   {
       public string ogrn { get; set; }
       public string type { get; set; }
       public string title { get; set; }
       public string stitle { get; set; }
       public string reg_num { get; set; }
       public string inn { get; set; }
       public string address { get; set; }
       public string addressf { get; set; }
       public string phone { get; set; }
       public string email { get; set; }
       public string kpp { get; set; }
       
       public string fio { get; set; }
       public string city { get; set; }
       public string region { get; set; }
       public string date_reg { get; set; }
       public string okved { get; set; }
       public string okopf { get; set; }
       public string status { get; set; }
       public string liquidated { get; set; }
       public string liquidation_date { get; set; }
       public string longitude { get; set; }
       public string latitude { get; set; }
       public string region_code_fias { get; set; }
       public string selected_name { get; set; }
   };
   


 public class QueryContact {
        public string id;
        public ContactFull item;
    }

  /// <summary>
  /// Yearly figures are separate string fields per year, 2006 to 2012 for money, active and profit
  /// and 2008 to 2012 for the others, so covering another year means adding fields.
  /// </summary>
  public  class ContactFull {
        public string ogrn;
        public string inn;
        public string okpo;
        public string kpp;
        public string stitle;
        public string title;
        public string stitle2;
        public string fio;
        public string head_inn;
        public string date_reg;
        public string address;
        public string addressf;
        public string phone;
        public string fax;
        public string www;
        public string email;
        public string okato;
        /// <summary>
        /// A non-generic IList, so the element type is not fixed here; liqul below works the same
        /// way.
        /// </summary>
        public IList okved;
        public string money2006;
        public string money2007;
        public string money2008;
        public string money2009;
        public string money2010;
        public string money2011;
        public string money2012;
        public string active2006;
        public string active2007;
        public string active2008;
        public string active2009;
        public string active2010;
        public string active2011;
        public string active2012;
        public string profit2006;
        public string profit2007;
        public string profit2008;
        public string profit2009;
        public string profit2010;
        public string profit2011;
        public string profit2012;
        public string credit2008;
        public string credit2009;
        public string credit2010;
        public string credit2011;
        public string credit2012;
        public string debet2008;
        public string debet2009;
        public string debet2010;
        public string debet2011;
        public string debet2012;
        public string stock2008;
        public string stock2009;
        public string stock2010;
        public string stock2011;
        public string stock2012;
        public string main_funds2008;
        public string main_funds2009;
        public string main_funds2010;
        public string main_funds2011;
        public string main_funds2012;
        public string active_total2008;
        public string active_total2009;
        public string active_total2010;
        public string active_total2011;
        public string active_total2012;
        public string okfs;
        public string okopf;
        public string okogu;
        public string post;
        public string region;
        public string branch;
        public IList liqul;
        public string id;
        public string bank_name;
        public string bank_bik;
        public string bank_korrschet;
        public string ifns_code;
        public string court_code;
    };
  

}
