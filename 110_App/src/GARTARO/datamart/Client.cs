/*
 * Implements the HTTP client for the datamart server. Each public method builds a URL from BaseUrl
 * plus StringTable fragments and values, sends a GET or POST, checks the status and turns the JSON
 * answer into model objects. Authorize stores AuthToken, which later requests send as a header
 * when it is non-empty. All traffic goes through GetText, PostData or LoadRecord, which apply the
 * optional proxy and read the answer through ReadResponse or ReadBytes. Failures surface as the
 * nested Client.Exception with the status and body text, or as Failed_to_execute when a parsed
 * answer has ok false.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Web;
using System.Web.Caching;
using System.Net;
using System.IO;
using System.Web.Script.Serialization;
using App.Resources;

namespace gartaro.datamart
{
	public partial class Client : App.Clients.IDatamartGateway, App.Bridge.IExposureService
	{
		/// <summary>
		/// Set only by RequestAuthToken; while empty, requests go out without the auth header.
		/// </summary>
		public string AuthToken;
		/// <summary>
		/// Proxy settings read by ApplyProxy for each new request, so a change affects only later
		/// requests.
		/// </summary>
		public string ProxyHost;
		public int ProxyPort;
		public string ProxyUser;
		public string ProxyPassword;
		/// <summary>
		/// Changes the URL and the time handling of the license-based Authorize.
		/// </summary>
		public bool test_mode;
		/// <summary>
		/// Default server root, replaced in the constructor when a non-empty source is given; every
		/// URL built in this class starts with it.
		/// </summary>
		public String BaseUrl = StringTable.GetString23574();

		public Client( string _uploading_source = null )
		{
			if ( !String.IsNullOrEmpty( _uploading_source ) )
			{
				BaseUrl = _uploading_source;
			}
		}

		/// <summary>
		/// Posts the form without an auth header, expects a JSON object, and stores the string
		/// under the StringTable key as AuthToken. A non-200 status, unparsable JSON, a non-object
		/// answer, a missing key or a non-string value each throw Client.Exception with the body.
		/// In those cases AuthToken keeps its old value.
		/// </summary>
		private void RequestAuthToken( string url, string form )
		{
			// ASCII is enough because the variable part of each form is URL-encoded by the
			// callers.
			byte[] content = new ASCIIEncoding().GetBytes( form );
			HttpStatusCode http_status_code;
			string json = this.PostData( url, content, out http_status_code, StringTable.FormContentType(), null );
			// GetResponse itself throws WebException for 4xx and 5xx statuses, so this check
			// catches the remaining non-200 codes such as 201 or 204.
			if ( HttpStatusCode.OK != http_status_code )
			{
				throw new Exception( StringTable.GetString23575(), http_status_code, json );
			}
			JavaScriptSerializer serializer = new JavaScriptSerializer();
			Dictionary<string, object> values = null;
			try
			{
				// A JSON array deserializes to object[] and fails this cast, which the catch turns
				// into a Client.Exception.
				values = (Dictionary<string, object>)serializer.DeserializeObject( json );
			}
			catch ( System.Exception ea )
			{
				throw new Exception( StringTable.GetString23576(), http_status_code, json, ea );
			}
			object token;
			if ( values == null || !values.TryGetValue( StringTable.GetString23577(), out token ) || token.GetType() != typeof( string ) )
			{
				throw new Exception( StringTable.GetString23578(), http_status_code, json );
			}
			AuthToken = (string)token;
		}

		/// <summary>
		/// Login-and-password flow: login and domain go unescaped into the URL through the format
		/// string, and the password is URL-encoded into the form body.
		/// </summary>
		public void Authorize( string login, string password, string domain )
		{
			string url = String.Format( StringTable.GetString23579(), BaseUrl, login, domain );
			string form = StringTable.GetString23580() + HttpUtility.UrlEncode( password );
			RequestAuthToken( url, form );
		}

		/// <summary>
		/// License flow: encrypts an Auth_info token with the authorize key and posts it as a form
		/// field. In test_mode, time must be given, because time.Value on null throws
		/// InvalidOperationException. Its UTC value then also goes into the URL, in the same format
		/// used inside the token.
		/// </summary>
		public void Authorize( string license_token, string contract_number, Manager_for_auth manager = null, DateTime? time = null )
		{
			string token = MakeAuthToken( license_token, contract_number, manager, time, StringTable.GetString23581() );
			string url;
			if ( test_mode )
			{
				// ConvertTimeToUtc treats a value of Unspecified Kind as local time.
				DateTime utc_time = TimeZoneInfo.ConvertTimeToUtc( time.Value );
				url = String.Format( StringTable.GetString23582(), BaseUrl, utc_time.ToString( StringTable.GetString23583() ) );
			}
			else
			{
				url = String.Format( StringTable.GetString23584(), BaseUrl );
			}
			string form = StringTable.GetString23585() + HttpUtility.UrlEncode( token );
			RequestAuthToken( url, form );
		}

		/// <summary>
		/// Year and region parts are appended only when given, so a call without arguments uses
		/// just the base path; the answer must be a JSON array of calendars.
		/// </summary>
		public Рабочий_календарь[] GetWorkCalendar( int? year = null, int? region = null )
		{
			StringBuilder sb = new StringBuilder();
			sb.AppendFormat( StringTable.GetString23586(), BaseUrl );
			if ( year.HasValue )
			{
				sb.AppendFormat( StringTable.GetString23587(), year );
			}
			if ( region.HasValue )
			{
				sb.AppendFormat( StringTable.GetString23588(), region );
			}
			HttpStatusCode http_status_code;
			string json = GetText( sb.ToString(), out http_status_code, AuthToken );
			if ( HttpStatusCode.OK != http_status_code )
			{
				throw new Exception( StringTable.GetString23589(), http_status_code, json );
			}
			JavaScriptSerializer serializer = new JavaScriptSerializer();
			return serializer.Deserialize<Рабочий_календарь[]>( json );
		}

		/// <summary>
		/// Builds its own GET instead of using GetText because the body is returned as raw bytes
		/// through ReadBytes; id is inserted unescaped.
		/// </summary>
		public byte[] LoadRecord( string id )
		{
			HttpWebRequest request = (HttpWebRequest)WebRequest.Create( String.Format( StringTable.GetString23590(), BaseUrl, id ) );
			ApplyProxy( request );
			request.Method = StringTable.HttpGetMethod();
			if ( !String.IsNullOrEmpty( AuthToken ) )
			{
				request.Headers.Add( StringTable.AuthHeaderName(), AuthToken );
			}
			return ReadBytes( request );
		}

		/// <summary>
		/// Returns the server's JSON array as AnketaNP items; a non-200 status throws with the
		/// body.
		/// </summary>
		public AnketaNP[] GetIgnoredNames( string id )
		{
			HttpStatusCode http_status_code;
			string json = GetText( String.Format( StringTable.GetString23591(), BaseUrl, id ), out http_status_code, AuthToken );
			if ( HttpStatusCode.OK != http_status_code )
			{
				throw new Exception( StringTable.GetString23592(), http_status_code, json );
			}
			JavaScriptSerializer serializer = new JavaScriptSerializer();
			return serializer.Deserialize<AnketaNP[]>( json );
		}

		/// <summary>
		/// Same GET-and-deserialize pattern with no parse-error wrapper, so malformed JSON surfaces
		/// as the serializer's own exception.
		/// </summary>
		public ProcedureStart[] ReadLastSequence()
		{
			HttpStatusCode http_status_code;
			string json = GetText( String.Format( StringTable.GetString23593(), BaseUrl ), out http_status_code, AuthToken );
			if ( HttpStatusCode.OK != http_status_code )
			{
				throw new Exception( StringTable.GetString23592(), http_status_code, json );
			}
			JavaScriptSerializer serializer = new JavaScriptSerializer();
			return serializer.Deserialize<ProcedureStart[]>( json );
		}

		/// <summary>
		/// Appends the shared manager, debtor and procedure parameters in a fixed order. UrlEncode
		/// returns null for null input, and appending null adds nothing, so an unset field still
		/// produces its parameter name with an empty value. AmaVersion and manager inn are instead
		/// skipped when empty.
		/// </summary>
		private void AppendUploadParameters( UploadInfo_base info, StringBuilder sb )
		{
			if ( !String.IsNullOrEmpty( info.AmaVersion ) )
			{
				sb.Append( StringTable.GetString23594() ).Append( info.AmaVersion );
			}
			sb.Append( StringTable.GetString23595() ).Append( HttpUtility.UrlEncode( info.manager.name ) );
			sb.Append( StringTable.GetString23596() ).Append( HttpUtility.UrlEncode( info.manager.surname ) );
			sb.Append( StringTable.ManagerPatronymicParam() ).Append( HttpUtility.UrlEncode( info.manager.patronymic ) );
			sb.Append( StringTable.ManagerEfrsbNumberParam() ).Append( HttpUtility.UrlEncode( info.manager.efrsb_number ) );
			if ( !String.IsNullOrEmpty( info.manager.inn ) )
			{
				sb.Append( StringTable.ManagerInnParam() ).Append( HttpUtility.UrlEncode( info.manager.inn ) );
			}
			if ( info.manager.GalteNorAccount != null )
			{
				// Encrypt already URL-encodes its output, so it is appended without another
				// UrlEncode.
				sb.Append( StringTable.GalteNorAccountParam() ).Append( info.manager.GalteNorAccount.Encrypt() );
			}
			sb.Append( StringTable.DebtorNameParam() ).Append( HttpUtility.UrlEncode( info.debtor.name ) );
			sb.Append( StringTable.DebtorInnParam() ).Append( HttpUtility.UrlEncode( info.debtor.inn ) );
			sb.Append( StringTable.DebtorOgrnParam() ).Append( HttpUtility.UrlEncode( info.debtor.ogrn ) );
			sb.Append( StringTable.DebtorSnilsParam() ).Append( HttpUtility.UrlEncode( info.debtor.snils ) );
			sb.Append( StringTable.ProcedureTypeParam() ).Append( HttpUtility.UrlEncode( info.procedure.type ) );
			sb.Append( StringTable.CaseNumberParam() ).Append( HttpUtility.UrlEncode( info.procedure.case_number ) );
		}

		/// <summary>
		/// Puts all metadata in the query string and the zipped bytes, if any, in the POST body.
		/// Any failure while decoding the encrypted answer in UploadResponce is rethrown as
		/// Client.Exception with the raw body.
		/// </summary>
		public UploadResponce Upload( UploadInfo info )
		{
			StringBuilder sb = new StringBuilder();
			sb.Append( BaseUrl ).Append( StringTable.GetString23597() ).Append( info.allow_ctb ? StringTable.FlagOn() : StringTable.FlagOff() );
			AppendUploadParameters( info, sb );
			if ( !String.IsNullOrEmpty( info.Content_hash ) )
			{
				sb.Append( StringTable.GetString23598() ).Append( info.Content_hash );
			}
			// A null zipped_content selects the other content type, and PostData then sends an
			// empty body with ContentLength 0.
			string content_type = info.zipped_content == null ? StringTable.GetString23600() : StringTable.GetString23599();
			string query = sb.ToString();
			HttpStatusCode http_status_code;
			string json = this.PostData( query, info.zipped_content, out http_status_code, content_type, AuthToken );
			if ( HttpStatusCode.OK != http_status_code )
			{
				throw new Exception( StringTable.GetString23601(), http_status_code, json );
			}
			try
			{
				return new UploadResponce( json );
			}
			catch ( System.Exception ea )
			{
				throw new Exception( StringTable.GetString23576(), http_status_code, json, ea );
			}
		}

		/// <summary>
		/// Posts the property as UTF-8 JSON and returns the parsed BaseResponse as it is; unlike
		/// CheckResponse it does not throw when ok is false, so callers must test ok.
		/// </summary>
		public BaseResponse UploadProperty( string id, Имущество_для_экспозиции property )
		{
			StringBuilder sb = new StringBuilder();
			sb.Append( BaseUrl ).Append( StringTable.GetString23602() ).Append( id );
			string content_type = StringTable.JsonContentType();
			JavaScriptSerializer serializer = new JavaScriptSerializer();
			byte[] content = Encoding.UTF8.GetBytes( serializer.Serialize( property ) );
			HttpStatusCode http_status_code;
			string json = this.PostData( sb.ToString(), content, out http_status_code, content_type, AuthToken );
			if ( HttpStatusCode.OK != http_status_code )
			{
				throw new Exception( StringTable.GetString23603(), http_status_code, json );
			}
			try
			{
				return serializer.Deserialize<BaseResponse>( json );
			}
			catch ( System.Exception ea )
			{
				throw new Exception( StringTable.GetString23576(), http_status_code, json, ea );
			}
		}

		/// <summary>
		/// Asks for up to count entries, 100 by default, continuing from start when given; start is
		/// appended unescaped and the procedure goes as the JSON body.
		/// </summary>
		public Имущество_для_экспозиции_digest GetPropertyDigest( Процедура_над_должником procedure, string start = null, int count = 100 )
		{
			StringBuilder sb = new StringBuilder();
			sb.Append( BaseUrl ).Append( StringTable.GetString23604() ).Append( count );
			if ( !String.IsNullOrEmpty( start ) )
			{
				sb.Append( StringTable.GetString23605() ).Append( start );
			}
			string content_type = StringTable.JsonContentType();
			JavaScriptSerializer serializer = new JavaScriptSerializer();
			byte[] content = Encoding.UTF8.GetBytes( serializer.Serialize( procedure ) );
			HttpStatusCode http_status_code;
			string json = this.PostData( sb.ToString(), content, out http_status_code, content_type, AuthToken );
			if ( HttpStatusCode.OK != http_status_code )
			{
				throw new Exception( StringTable.GetString23606(), http_status_code, json );
			}
			try
			{
				return serializer.Deserialize<Имущество_для_экспозиции_digest>( json );
			}
			catch ( System.Exception ea )
			{
				throw new Exception( StringTable.GetString23576(), http_status_code, json, ea );
			}
		}

		/// <summary>
		/// Sends the document bytes as the body, with the object id and the escaped filename in the
		/// query. CheckResponse throws unless the status is 200 and ok is true.
		/// </summary>
		public void UploadDocument( string id, Документ_для_экспозиции_на_загрузку document )
		{
			StringBuilder sb = new StringBuilder();
			sb.Append( BaseUrl ).Append( StringTable.GetString23607() ).Append( id );
			sb.Append( StringTable.GetString23608() ).Append( document.ID_Object );
			sb.Append( StringTable.GetString23609() ).Append( HttpUtility.UrlEncode( document.filename ) );
			string content_type = StringTable.GetString23610();
			HttpStatusCode http_status_code;
			string json = this.PostData( sb.ToString(), document.content, out http_status_code, content_type, AuthToken );
			CheckResponse( http_status_code, json, StringTable.GetString23611() );
		}

		/// <summary>
		/// The file list goes as a JSON array of strings, such as ["a","b"] for two entries.
		/// </summary>
		public void AttachFiles( string id, string object_id, List<string> files )
		{
			StringBuilder sb = new StringBuilder();
			sb.Append( BaseUrl ).Append( StringTable.GetString23612() ).Append( id );
			sb.Append( StringTable.GetString23608() ).Append( object_id );
			string content_type = StringTable.JsonContentType();
			JavaScriptSerializer serializer = new JavaScriptSerializer();
			byte[] content = Encoding.UTF8.GetBytes( serializer.Serialize( files ) );
			HttpStatusCode http_status_code;
			string json = this.PostData( sb.ToString(), content, out http_status_code, content_type, AuthToken );
			CheckResponse( http_status_code, json, StringTable.GetString23613() );
		}

		/// <summary>
		/// value5 is always appended; the others are appended unescaped only when non-empty, in the
		/// order 4, 3, 2, 1, 6. The answer body is read but not parsed, so only a non-200 status
		/// raises.
		/// </summary>
		public void Register( string value1, string value2, string value3, string value4, string value5, string value6 )
		{
			StringBuilder sb = new StringBuilder();
			sb.Append( BaseUrl ).Append( StringTable.GetString23614() ).Append( value5 );
			if ( !String.IsNullOrEmpty( value4 ) )
			{
				sb.Append( StringTable.RegisterParam4() ).Append( value4 );
			}
			if ( !String.IsNullOrEmpty( value3 ) )
			{
				sb.Append( StringTable.RegisterParam3() ).Append( value3 );
			}
			if ( !String.IsNullOrEmpty( value2 ) )
			{
				sb.Append( StringTable.RegisterParam2() ).Append( value2 );
			}
			if ( !String.IsNullOrEmpty( value1 ) )
			{
				sb.Append( StringTable.RegisterParam1() ).Append( value1 );
			}
			if ( !String.IsNullOrEmpty( value6 ) )
			{
				sb.Append( StringTable.RegisterParam6() ).Append( value6 );
			}
			HttpStatusCode http_status_code;
			string json = GetText( sb.ToString(), out http_status_code, AuthToken );
			if ( HttpStatusCode.OK != http_status_code )
			{
				throw new Exception( StringTable.GetString23615(), http_status_code, json );
			}
		}

		/// <summary>
		/// GET with the escaped address and start date; the answer goes through
		/// SubLevelResponce.Parse, and any parse failure is wrapped again with the raw body.
		/// </summary>
		public SubLevelResponce SubmitSubLevel( SubLevelInfo info )
		{
			StringBuilder sb = new StringBuilder();
			sb.Append( BaseUrl ).Append( StringTable.GetString23616() );
			sb.Append( StringTable.GetString23617() ).Append( HttpUtility.UrlEncode( info.addres ) );
			sb.Append( StringTable.GetString23618() ).Append( HttpUtility.UrlEncode( info.start_date ) );
			HttpStatusCode http_status_code;
			string json = GetText( sb.ToString(), out http_status_code, AuthToken );
			if ( HttpStatusCode.OK != http_status_code )
			{
				throw new Exception( StringTable.GetString23592(), http_status_code, json );
			}
			try
			{
				return SubLevelResponce.Parse( json );
			}
			catch ( System.Exception ea )
			{
				throw new Exception( StringTable.GetString23576(), http_status_code, json, ea );
			}
		}

		/// <summary>
		/// Same start-date parameter as SubmitSubLevel, but the answer is an array turned into a
		/// region-keyed map; a repeated region fails in ParseDictionary and is reported as a parse
		/// error.
		/// </summary>
		public IDictionary<string, SubLevelBase> MigrateSection( string start_date )
		{
			StringBuilder sb = new StringBuilder();
			sb.Append( BaseUrl ).Append( StringTable.GetString23619() );
			sb.Append( StringTable.GetString23618() ).Append( HttpUtility.UrlEncode( start_date ) );
			HttpStatusCode http_status_code;
			string json = GetText( sb.ToString(), out http_status_code, AuthToken );
			if ( HttpStatusCode.OK != http_status_code )
			{
				throw new Exception( StringTable.GetString23592(), http_status_code, json );
			}
			try
			{
				return SubLevelResponce.ParseDictionary( json );
			}
			catch ( System.Exception ea )
			{
				throw new Exception( StringTable.GetString23576(), http_status_code, json, ea );
			}
		}

		/// <summary>
		/// Plain GET returning the recipient list; parse failures keep the raw body in the
		/// exception.
		/// </summary>
		public List<ExposureRecipientPro> GetExposureRecipients()
		{
			string url = BaseUrl + StringTable.GetString23620();
			HttpStatusCode http_status_code;
			string json = GetText( url, out http_status_code, AuthToken );
			if ( HttpStatusCode.OK != http_status_code )
			{
				throw new Exception( StringTable.GetString23592(), http_status_code, json );
			}
			try
			{
				JavaScriptSerializer serializer = new JavaScriptSerializer();
				return serializer.Deserialize<List<ExposureRecipientPro>>( json );
			}
			catch ( System.Exception ea )
			{
				throw new Exception( StringTable.GetString23576(), http_status_code, json, ea );
			}
		}

		/// <summary>
		/// Sends every meeting field URL-encoded in a UTF-8 form body and returns id_Meeting from
		/// the CreateAssemblyResponse; unset fields go out as empty values.
		/// </summary>
		public string ScheduleMeeting( MeetingInfo meeting )
		{
			string url = String.Format( StringTable.GetString23621(), BaseUrl );
			StringBuilder sb = new StringBuilder();
			Debtor debtor = meeting.debtor;
			sb.Append( StringTable.GetString23622() ).Append( HttpUtility.UrlEncode( debtor.name ) );
			sb.Append( StringTable.GetString23623() ).Append( HttpUtility.UrlEncode( debtor.inn ) );
			sb.Append( StringTable.GetString23624() ).Append( HttpUtility.UrlEncode( debtor.ogrn ) );
			sb.Append( StringTable.GetString23625() ).Append( HttpUtility.UrlEncode( debtor.snils ) );
			sb.Append( StringTable.GetString23626() ).Append( HttpUtility.UrlEncode( meeting.review.data.date ) );
			sb.Append( StringTable.GetString23627() ).Append( HttpUtility.UrlEncode( meeting.review.data.time.start ) );
			sb.Append( StringTable.GetString23628() ).Append( HttpUtility.UrlEncode( meeting.review.data.time.end ) );
			sb.Append( StringTable.GetString23629() ).Append( HttpUtility.UrlEncode( meeting.review.data.address ) );
			sb.Append( StringTable.GetString23630() ).Append( HttpUtility.UrlEncode( meeting.review.result.date ) );
			sb.Append( StringTable.GetString23631() ).Append( HttpUtility.UrlEncode( meeting.review.result.time.start ) );
			sb.Append( StringTable.GetString23632() ).Append( HttpUtility.UrlEncode( meeting.review.result.time.end ) );
			sb.Append( StringTable.GetString23633() ).Append( HttpUtility.UrlEncode( meeting.review.result.address ) );
			sb.Append( StringTable.GetString23634() ).Append( HttpUtility.UrlEncode( meeting.date ) );
			sb.Append( StringTable.GetString23635() ).Append( HttpUtility.UrlEncode( meeting.time ) );
			sb.Append( StringTable.GetString23636() ).Append( HttpUtility.UrlEncode( meeting.procedure_type ) );
			sb.Append( StringTable.GetString23637() ).Append( HttpUtility.UrlEncode( meeting.case_number ) );
			sb.Append( StringTable.GetString23638() ).Append( HttpUtility.UrlEncode( meeting.debtor_address ) );
			sb.Append( StringTable.GetString23639() ).Append( HttpUtility.UrlEncode( meeting.manager_phone ) );
			string content_type = StringTable.FormContentType();
			byte[] content = Encoding.UTF8.GetBytes( sb.ToString() );
			HttpStatusCode http_status_code;
			string json = this.PostData( url, content, out http_status_code, content_type, AuthToken );
			return CheckResponse<CreateAssemblyResponse>( http_status_code, json, StringTable.GetString23640() ).id_Meeting;
		}

		/// <summary>
		/// Three failure paths, checked in order. A non-200 status throws Client.Exception.
		/// Unparsable JSON throws Client.Exception with the parse error as inner. ok false throws
		/// Failed_to_execute carrying the parsed answer. description is inserted into both message
		/// formats.
		/// </summary>
		private V CheckResponse<V>( HttpStatusCode http_status_code, String json, string description ) where V : BaseResponse
		{
			if ( HttpStatusCode.OK != http_status_code )
			{
				throw new Exception( String.Format( StringTable.GetString23641(), description ), http_status_code, json );
			}
			JavaScriptSerializer serializer = new JavaScriptSerializer();
			V response;
			response = null;
			try
			{
				response = serializer.Deserialize<V>( json );
			}
			catch ( System.Exception ea )
			{
				throw new Exception( String.Format( StringTable.GetString23642(), description ), http_status_code, json, ea );
			}
			if ( !response.ok )
			{
				throw new Failed_to_execute( response );
			}
			return response;
		}
		/// <summary>
		/// Shorthand for callers that need only the ok check and not a derived answer type.
		/// </summary>
		private BaseResponse CheckResponse( HttpStatusCode http_status_code, String json, string description )
		{
			return CheckResponse<BaseResponse>( http_status_code, json, description );
		}

		/// <summary>
		/// Posts with no body and reads the answer as DeleteAssemblyResponse; only ok is checked,
		/// and id_Meeting_can_be_forgotten is not returned.
		/// </summary>
		public void SelectNodes( string id_Meeting )
		{
			StringBuilder sb = new StringBuilder();
			sb.Append( BaseUrl ).Append( StringTable.GetString23643() );
			sb.Append( StringTable.GetString23644() ).Append( id_Meeting );
			string content_type = StringTable.GetString23600();
			byte[] content = null;
			HttpStatusCode http_status_code;
			string json = this.PostData( sb.ToString(), content, out http_status_code, content_type, AuthToken );
			CheckResponse<DeleteAssemblyResponse>( http_status_code, json, StringTable.GetString23645() );
		}

		/// <summary>
		/// Public static form of the license token, with its key read from a different StringTable
		/// entry than the one Authorize uses.
		/// </summary>
		public static string BuildAuthToken( string license_token, string contract_number, Manager_for_auth manager = null, DateTime? time = null )
		{
			return MakeAuthToken( license_token, contract_number, manager, time, StringTable.GetString23646() );
		}

		/// <summary>
		/// A missing time defaults to DateTime.Now, whose Kind is Local, so ConvertTimeToUtc shifts
		/// it by the machine's offset: 15:00 local at UTC+3 becomes 12:00 before formatting. The
		/// token is Auth_info JSON encrypted by Auth_info.Encrypt with the given key.
		/// </summary>
		private static string MakeAuthToken( string license_token, string contract_number, Manager_for_auth manager, DateTime? time, string private_key )
		{
			if ( !time.HasValue )
			{
				time = DateTime.Now;
			}
			Auth_info info = new Auth_info();
			info.license_token = license_token;
			info.ContractNumber = contract_number;
			info.time = TimeZoneInfo.ConvertTimeToUtc( time.Value ).ToString( StringTable.GetString23583() );
			info.manager = manager;
			return info.Encrypt( private_key );
		}

		/// <summary>
		/// Does nothing when ProxyHost is empty, leaving the default proxy in place; credentials
		/// are set only when ProxyUser is non-empty.
		/// </summary>
		private void ApplyProxy( HttpWebRequest request )
		{
			if ( !String.IsNullOrEmpty( ProxyHost ) )
			{
				WebProxy proxy = new WebProxy( ProxyHost, ProxyPort );
				if ( !String.IsNullOrEmpty( ProxyUser ) )
				{
					proxy.Credentials = new NetworkCredential( ProxyUser, ProxyPassword );
				}
				request.Proxy = proxy;
			}
		}

		/// <summary>
		/// Issues a GET, adds the auth header only for a non-empty value, and returns the body text
		/// and status through ReadResponse.
		/// </summary>
		private string GetText( string url, out HttpStatusCode http_status_code, string authorization = null )
		{
			HttpWebRequest request = (HttpWebRequest)WebRequest.Create( url );
			ApplyProxy( request );
			request.Method = StringTable.HttpGetMethod();
			if ( !String.IsNullOrEmpty( authorization ) )
			{
				request.Headers.Add( StringTable.AuthHeaderName(), authorization );
			}
			return ReadResponse( request, out http_status_code );
		}

		/// <summary>
		/// ContentLength is set before the request stream is opened, as HttpWebRequest requires; a
		/// null or empty body sends ContentLength 0 and opens no stream.
		/// </summary>
		private string PostData( string url, byte[] content, out HttpStatusCode http_status_code, string content_type = "application/x-www-form-urlencoded", string authorization = null )
		{
			HttpWebRequest request = (HttpWebRequest)WebRequest.Create( url );
			ApplyProxy( request );
			request.Method = StringTable.HttpPostMethod();
			request.ContentType = content_type;
			if ( !String.IsNullOrEmpty( authorization ) )
			{
				request.Headers.Add( StringTable.AuthHeaderName(), authorization );
			}
			if ( content == null || content.Length == 0 )
			{
				request.ContentLength = 0;
			}
			else
			{
				request.ContentLength = content.Length;
				using ( Stream stream = request.GetRequestStream() )
				{
					stream.Write( content, 0, content.Length );
					stream.Flush();
					stream.Close();
				}
			}
			return ReadResponse( request, out http_status_code );
		}

		/// <summary>
		/// Returns the whole body as bytes. Without a Content-Length header the stream is copied
		/// until it ends; with one, exactly that many bytes are read, and a shorter stream throws
		/// EndOfStreamException.
		/// </summary>
		private static byte[] ReadBytes( HttpWebRequest request )
		{
			using ( HttpWebResponse response = (HttpWebResponse)request.GetResponse() )
			{
				using ( Stream stream = response.GetResponseStream() )
				{
					HttpStatusCode http_status_code = response.StatusCode;
					if ( HttpStatusCode.OK != http_status_code )
					{
						using ( StreamReader reader = new StreamReader( stream, Encoding.UTF8 ) )
						{
							// Only the first 100 lines go into the exception, which bounds the
							// size of error bodies.
							string body = ReadFirstLines( reader );
							throw new Exception( StringTable.GetString23647(), http_status_code, body );
						}
					}
					if ( string.IsNullOrEmpty( response.Headers[HttpResponseHeader.ContentLength] ) )
					{
						MemoryStream memory = new MemoryStream();
						stream.CopyTo( memory );
						return memory.ToArray();
					}
					// int.Parse throws for a header value that is not a number or exceeds
					// int.MaxValue.
					int length = int.Parse( response.Headers[HttpResponseHeader.ContentLength] );
					byte[] content = new byte[length];
					int offset = 0;
					// Read may return fewer bytes than asked, so it loops: for length 10, reads of
					// 6 and then 4 bring offset to 10 and end the loop.
					while ( offset < length )
					{
						int read = stream.Read( content, offset, length - offset );
						// Zero means the stream ended early; the check after the loop then throws.
						if ( read <= 0 )
						{
							break;
						}
						offset += read;
					}
					if ( offset < length )
					{
						throw new EndOfStreamException();
					}
					return content;
				}
			}
		}

		/// <summary>
		/// Reads the body as UTF-8 and reports the status through the out parameter; ReadBody
		/// shortens non-200 bodies.
		/// </summary>
		private static string ReadResponse( HttpWebRequest request, out HttpStatusCode http_status_code )
		{
			using ( HttpWebResponse response = (HttpWebResponse)request.GetResponse() )
			{
				using ( Stream stream = response.GetResponseStream() )
				{
					using ( StreamReader reader = new StreamReader( stream, Encoding.UTF8 ) )
					{
						http_status_code = response.StatusCode;
						return ReadBody( http_status_code, reader );
					}
				}
			}
		}

		/// <summary>
		/// Collects at most 100 lines, each ended with Environment.NewLine, and stops early at the
		/// end of the stream.
		/// </summary>
		private static string ReadFirstLines( StreamReader reader )
		{
			StringBuilder sb = new StringBuilder();
			for ( int i = 0; i < 100; i++ )
			{
				string line = reader.ReadLine();
				if ( line == null )
				{
					break;
				}
				sb.AppendLine( line );
			}
			return sb.ToString();
		}

		/// <summary>
		/// A 200 body is read whole; any other status keeps only the first lines.
		/// </summary>
		private static string ReadBody( HttpStatusCode http_status_code, StreamReader reader )
		{
			if ( HttpStatusCode.OK != http_status_code )
			{
				return ReadFirstLines( reader );
			}
			return reader.ReadToEnd();
		}

		/// <summary>
		/// Item shape of GetIgnoredNames answers, filled by field name.
		/// </summary>
		public class AnketaNP
		{
			public String Name;
			public String id_MData;
			public String SNILS;
			public String INN;
			public String Email;
		}
		/// <summary>
		/// Shadows System.Exception inside Client, which is why the code spells out
		/// System.Exception where the base type is meant. Carries the HTTP status and the body
		/// text, or only its first lines for non-200 answers.
		/// </summary>
		public class Exception : System.Exception
		{
			public HttpStatusCode status;
			public String response_body;

			public Exception( String message, HttpStatusCode status, String response_body ) : base( message )
			{
				this.status = status;
				this.response_body = response_body;
			}
			public Exception( String message, HttpStatusCode status, string response_body, System.Exception inner ) : base( message, inner )
			{
				this.status = status;
				this.response_body = response_body;
			}
		}

		/// <summary>
		/// Raised by CheckResponse when the server answers 200 with ok false; the message is the
		/// server's message, and the full answer stays in response.
		/// </summary>
		public class Failed_to_execute : System.Exception
		{
			public BaseResponse response;

			public Failed_to_execute( BaseResponse response ) : base( response.message )
			{
				this.response = response;
			}
		}
	}
}
