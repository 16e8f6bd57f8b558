/*
 * Works as the HTTP client for a letter-sending service. It places a letter as a multipart POST,
 * reads a letter's status and its access code, and downloads closing-document zip archives for an
 * INN over a date range. Each public method checks its input and stores the credentials through
 * use_auth. It then sets the request options inherited from valvinia.Client, builds the URL with
 * combine_url and hands the response text to a parse_* helper that unwraps the ApiResponse
 * envelope. HTTP error responses and valvinia.Client.Exception become a result with ok = false and
 * a message; ArgumentException from input checks reaches the caller.
 */
using valvinia;
using log4net;
using System;
using System.Linq;
using System.Text;
using System.Net;
using System.Web.Script.Serialization;
using System.IO;
using System.Globalization;
using System.Collections.Generic;
using System.Xml.XPath;

namespace valvinia.mod.rpss
{
	public class Client : valvinia.Client, IRpssClient
	{
		/// <summary>
		/// Used when the constructor gets a null or empty base_url.
		/// </summary>
		private const string default_base_url = "https://letters.example/api/ama/";

		/// <summary>
		/// Credentials kept by the last use_auth call on this instance; encode_basic_credential
		/// reads them when the Authorization header is built, so use_auth must run before each
		/// authenticated request.
		/// </summary>
		private Данные_авторизации m_авторизация;

		/// <summary>
		/// When non-empty, combine_url appends use-test-time with this escaped value to every
		/// request URL, unless the base URL's query already carries that parameter (matched
		/// case-insensitively).
		/// </summary>
		public string UseTestTime;

		private static ILog log = LogManager.GetLogger( typeof( Client ) );

		/// <summary>
		/// An empty string falls back to default_base_url just as null does.
		/// </summary>
		public Client( string base_url = null )
			: base( !string.IsNullOrEmpty( base_url ) ? base_url : default_base_url )
		{
			// Routes the base class's error text to log4net Error and its verbose text to Debug.
			write_to_error_log = (txt) => log.Error( txt );
			write_to_verbose_log = (txt) => log.Debug( txt );
		}

		protected override string ServiceName()
		{
			return "rpss";
		}

		/// <summary>
		/// Validation and auth errors are thrown as ArgumentException and are not caught here.
		/// HttpResponseException is turned into a message by ParseErrorResponse; other
		/// valvinia.Client.Exception errors get a fixed prefix.
		/// </summary>
		public На_заказ Заказать_отправку( На_отправку задание, Данные_авторизации авторизация )
		{
			var ret = new На_заказ();

			try
			{
				validate_send_task( задание );
				use_auth( авторизация );

				var url = combine_url( "letter-send" );

				// The boundary is chosen inside build_multipart_body and must be the same string
				// placed in the Content-Type header below.
				string boundary;
				var body = build_multipart_body( задание, out boundary );

				Method = "POST";
				ContentType = "multipart/form-data; boundary=" + boundary;
				// This delegate writes the Basic Authorization header from m_авторизация, which
				// use_auth has just set.
				PrepareHeaders = prepare_auth_headers;

				HttpStatusCode status;
				var res_body = HttpPost( url, body, out status );

				return parse_send_response( url, status, res_body );
			}
			catch( HttpResponseException ex )
			{
				ret.ok = false;
				ret.message = ParseErrorResponse( ex.response_body, ex.status );
				return ret;
			}
			catch( valvinia.Client.Exception ex )
			{
				ret.ok = false;
				ret.message = "Ошибка получения данных: " + ex.Message;
				return ret;
			}
		}

		/// <summary>
		/// Sends no credentials. PrepareHeaders is reset to null so that a header delegate left by
		/// an earlier authenticated call on this instance is not applied to this request.
		/// </summary>
		public Об_отправке Проверить_отправку( string id_Letter_Message )
		{
			var ret = new Об_отправке();

			try
			{
				// An empty id gives a failed result instead of an exception.
				if( string.IsNullOrEmpty( id_Letter_Message ) )
				{
					ret.ok = false;
					ret.message = "не указан id_Letter_Message";
					return ret;
				}

				// Escaping keeps the id to one path segment; for example "a/b" is sent as "a%2Fb".
				var url = combine_url( "letter/" + Uri.EscapeDataString( id_Letter_Message ) + "/info" );

				PrepareHeaders = null;
				HttpStatusCode status;
				var res_body = HttpGet( url, out status );

				return parse_status_response( url, status, res_body );
			}
			catch( HttpResponseException ex )
			{
				ret.ok = false;
				ret.message = ParseErrorResponse( ex.response_body, ex.status );
				return ret;
			}
			catch( valvinia.Client.Exception ex )
			{
				ret.ok = false;
				ret.message = "Ошибка получения данных: " + ex.Message;
				return ret;
			}
		}

		/// <summary>
		/// Same request pattern as the status query, but authenticated, and it ends in
		/// parse_access_code_response.
		/// </summary>
		public Код_доступа_письма Получить_код_доступа( string id_Letter_Message, Данные_авторизации авторизация )
		{
			var ret = new Код_доступа_письма();

			try
			{
				if( string.IsNullOrEmpty( id_Letter_Message ) )
				{
					ret.ok = false;
					ret.message = "не указан id_Letter_Message";
					return ret;
				}

				use_auth( авторизация );

				var url = combine_url( "letter/" + Uri.EscapeDataString( id_Letter_Message ) + "/access-code" );

				PrepareHeaders = prepare_auth_headers;
				HttpStatusCode status;
				var res_body = HttpGet( url, out status );

				return parse_access_code_response( url, status, res_body );
			}
			catch( HttpResponseException ex )
			{
				ret.ok = false;
				ret.message = ParseErrorResponse( ex.response_body, ex.status );
				return ret;
			}
			catch( valvinia.Client.Exception ex )
			{
				ret.ok = false;
				ret.message = "Ошибка получения данных: " + ex.Message;
				return ret;
			}
		}

		public Закрывающие_документы Получить_закрывающие_документы( string inn, DateTime from, DateTime to, Данные_авторизации авторизация )
		{
			var ret = new Закрывающие_документы();
			// The dictionary is created before any check, so every early failure still returns a
			// non-null, empty map.
			ret.zip_архивы = new Dictionary<DateTime, byte[]>();

			try
			{
				if( string.IsNullOrEmpty( inn ) )
				{
					ret.ok = false;
					ret.message = "не указан inn";
					return ret;
				}

				use_auth( авторизация );

				// Eight digits in year, month, day order with no separators, as the f103 query
				// expects.
				var date_from = from.ToString( "yyyyMMdd" );
				var date_to = to.ToString( "yyyyMMdd" );

				var url = combine_url( "f103/" + Uri.EscapeDataString( inn ) );
				var query = "from=" + Uri.EscapeDataString( date_from ) + "&to=" + Uri.EscapeDataString( date_to );
				// combine_url may already have appended a query, from the base URL or from
				// use-test-time. In that case from and to are joined with "&", e.g.
				// ".../f103/123?use-test-time=T&from=...&to=...".
				url = url + ( url.IndexOf( '?' ) >= 0 ? "&" : "?" ) + query;

				Method = "GET";
				PrepareHeaders = prepare_auth_headers;

				HttpStatusCode status;
				var res_body = HttpGet( url, out status );

				return parse_f103_response( url, status, res_body );
			}
			catch( HttpResponseException ex )
			{
				ret.ok = false;
				ret.message = ParseErrorResponse( ex.response_body, ex.status );
				return ret;
			}
			catch( valvinia.Client.Exception ex )
			{
				ret.ok = false;
				ret.message = "Ошибка получения данных: " + ex.Message;
				return ret;
			}
		}

		/// <summary>
		/// An empty body yields "Ошибка HTTP" plus the numeric status, e.g. 404. Otherwise the JSON
		/// is searched in this order: error.description, error.message, message, description,
		/// error_description. For {"error":{"message":"x"},"message":"y"} the result is "x". Text
		/// that is not JSON, or has none of these keys, is returned unchanged.
		/// </summary>
		private string ParseErrorResponse( string errorText, HttpStatusCode statusCode )
		{
			if( string.IsNullOrEmpty( errorText ) )
			{
				return $"Ошибка HTTP {( int )statusCode}";
			}

			try
			{
				var serializer = new JavaScriptSerializer();
				var doc = serializer.DeserializeObject( errorText );
				var dict = doc as Dictionary<string, object>;
				if( dict != null )
				{
					if( dict.ContainsKey( "error" ) )
					{
						var err = dict[ "error" ] as Dictionary<string, object>;
						if( err != null )
						{
							if( err.ContainsKey( "description" ) ) return err[ "description" ].ToString();
							if( err.ContainsKey( "message" ) ) return err[ "message" ].ToString();
						}
					}

					if( dict.ContainsKey( "message" ) ) return dict[ "message" ].ToString();
					if( dict.ContainsKey( "description" ) ) return dict[ "description" ].ToString();
					if( dict.ContainsKey( "error_description" ) ) return dict[ "error_description" ].ToString();
				}

				return errorText;
			}
			catch
			{
				return errorText;
			}
		}

		/// <summary>
		/// data, attachment, non-empty attachment content and an attachment filename are required;
		/// signed_attachment is optional and is checked later in build_multipart_body.
		/// </summary>
		private void validate_send_task( На_отправку задание )
		{
			if( задание == null ) throw new ArgumentNullException( "задание" );
			if( задание.data == null ) throw new ArgumentException( "в задании отсутствует data" );
			if( задание.attachment == null ) throw new ArgumentException( "в задании отсутствует attachment" );
			if( задание.attachment.content == null || задание.attachment.content.Length == 0 ) throw new ArgumentException( "в задании отсутствует содержимое attachment" );
			if( string.IsNullOrEmpty( задание.attachment.filename ) ) throw new ArgumentException( "в задании отсутствует attachment.filename" );
		}

		/// <summary>
		/// Trimming is only used for the emptiness check; the caller's object is stored as it is,
		/// and encode_basic_credential trims again when encoding.
		/// </summary>
		private void use_auth( Данные_авторизации авторизация )
		{
			if( авторизация == null ) throw new ArgumentNullException( "авторизация" );
			var id = авторизация.id != null ? авторизация.id.Trim() : "";
			var token = авторизация.токен != null ? авторизация.токен.Trim() : "";
			if( id == "" || token == "" ) throw new ArgumentException( "в авторизации не указан id или токен" );
			m_авторизация = авторизация;
		}

		private string combine_url( string path )
		{
			var url = base_url ?? "";
			var query = "";

			int qpos = url.IndexOf( '?' );
			if( qpos >= 0 )
			{
				query = url.Substring( qpos + 1 );
				url = url.Substring( 0, qpos );
			}

			if( !url.EndsWith( "/" ) ) url += "/";

			if( !string.IsNullOrEmpty( UseTestTime ) && query.IndexOf( "use-test-time=", StringComparison.OrdinalIgnoreCase ) < 0 )
			{
				var ar = "use-test-time=" + Uri.EscapeDataString( UseTestTime );
				query = string.IsNullOrEmpty( query ) ? ar : query + "&" + ar;
			}

			return string.IsNullOrEmpty( query ) ? ( url + path ) : ( url + path + "?" + query );
		}

		private void prepare_auth_headers( WebHeaderCollection headers )
		{
			headers[ HttpRequestHeader.Authorization ] = "Basic " + encode_basic_credential();
		}

		/// <summary>
		/// Returns Base64 of the UTF-8 bytes of "id:token" after trimming; id "a" and token "b"
		/// give "a:b", which encodes to "YTpi".
		/// </summary>
		private string encode_basic_credential()
		{
			if( m_авторизация == null ) throw new InvalidOperationException( "не задана авторизация (Данные_авторизации)" );
			var id = m_авторизация.id != null ? m_авторизация.id.Trim() : "";
			var token = m_авторизация.токен != null ? m_авторизация.токен.Trim() : "";
			if( id == "" || token == "" ) throw new InvalidOperationException( "в авторизации не указан id или токен" );
			var pair = id + ":" + token;
			return Convert.ToBase64String( Encoding.UTF8.GetBytes( pair ) );
		}

		/// <summary>
		/// The body holds, in order, the JSON-serialized data as field "data" with filename
		/// letter_data.json, the attachment, the optional signed attachment and the closing
		/// delimiter. The boundary is built from the current clock ticks in hex.
		/// </summary>
		private byte[] build_multipart_body( На_отправку задание, out string boundary )
		{
			boundary = "----RpssFormBoundary" + DateTime.Now.Ticks.ToString( "x" );

			var serializer = new JavaScriptSerializer();
			var json = serializer.Serialize( задание.data );
			var json_bytes = Encoding.UTF8.GetBytes( json );

			using( var ms = new MemoryStream() )
			{
				write_multipart_file( ms, boundary, "data", "letter_data.json", "application/json", json_bytes );

				write_multipart_file( ms, boundary, "attachment", задание.attachment.filename, guess_content_type( задание.attachment.filename, "application/pdf" ), задание.attachment.content );

				// The signed attachment is written only when the object, non-empty content and a
				// filename are all present; otherwise the part is left out without error.
				if( задание.signed_attachment != null &&
					задание.signed_attachment.content != null &&
					задание.signed_attachment.content.Length > 0 &&
					!string.IsNullOrEmpty( задание.signed_attachment.filename ) )
				{
					write_multipart_file( ms, boundary, "signed_attachment", задание.signed_attachment.filename, guess_content_type( задание.signed_attachment.filename, "application/octet-stream" ), задание.signed_attachment.content );
				}

				// The closing delimiter is the boundary with a trailing "--", which ends the
				// multipart body.
				var end = Encoding.UTF8.GetBytes( "--" + boundary + "--\r\n" );
				ms.Write( end, 0, end.Length );

				return ms.ToArray();
			}
		}

		/// <summary>
		/// Each part is a delimiter line, a Content-Disposition line with the field name and
		/// filename, a Content-Type line, a blank line, the raw bytes and a CRLF that separates it
		/// from the next delimiter.
		/// </summary>
		private static void write_multipart_file( MemoryStream ms, string boundary, string field_name, string filename, string content_type, byte[] content )
		{
			var header =
				"--" + boundary + "\r\n" +
				"Content-Disposition: form-data; name=\"" + field_name + "\"; filename=\"" + filename + "\"\r\n" +
				"Content-Type: " + content_type + "\r\n\r\n";

			var header_bytes = Encoding.UTF8.GetBytes( header );

			ms.Write( header_bytes, 0, header_bytes.Length );
			ms.Write( content, 0, content.Length );

			var crlf = Encoding.UTF8.GetBytes( "\r\n" );
			ms.Write( crlf, 0, crlf.Length );
		}

		/// <summary>
		/// Matches the extension case-insensitively, so "scan.PDF" gives application/pdf. An
		/// unknown extension such as ".docx", or no extension, gives the caller's default.
		/// </summary>
		private static string guess_content_type( string filename, string default_content_type )
		{
			if( string.IsNullOrEmpty( filename ) ) return default_content_type;

			var ext = Path.GetExtension( filename );
			if( string.Equals( ext, ".pdf", StringComparison.OrdinalIgnoreCase ) ) return "application/pdf";
			if( string.Equals( ext, ".json", StringComparison.OrdinalIgnoreCase ) ) return "application/json";
			if( string.Equals( ext, ".sig", StringComparison.OrdinalIgnoreCase ) ) return "application/octet-stream";
			if( string.Equals( ext, ".xml", StringComparison.OrdinalIgnoreCase ) ) return "application/xml";

			return default_content_type;
		}

		/// <summary>
		/// Success needs envelope code 200, data present and id_Letter_Message &gt; 0. The
		/// deserialized data is then returned as it is, ok included. Otherwise any partial data is
		/// kept, with ok = false and the envelope's error.description or the fallback text.
		/// </summary>
		private На_заказ parse_send_response( string url, HttpStatusCode status, string response_body )
		{
			CheckStatusOK( url, status, response_body );

			var doc = DeserializeResponse<ApiResponse<На_заказ>>( url, status, response_body );

			if( doc != null && doc.code == 200 && doc.data != null && doc.data.id_Letter_Message > 0 )
			{
				return doc.data;
			}

			var ret = doc != null && doc.data != null ? doc.data : new На_заказ();
			ret.ok = false;
			ret.message = response_error_message( doc, "ошибка отправки письма" );
			return ret;
		}

		/// <summary>Переводит дату-время сервера (UTC, если пояс не указан) в локальное время в формате yyyy-MM-ddTHH:mm:ss.</summary>
		private static string api_utc_datetime_to_local( string value )
		{
			// Null or empty input is returned unchanged.
			if( string.IsNullOrEmpty( value ) ) return value;

			var invariant = CultureInfo.InvariantCulture;
			// AssumeUniversal treats a value without an offset as UTC, and AdjustToUniversal
			// shifts a value that has an offset (e.g. +03:00) to UTC first. ToLocalTime then
			// converts to the machine's zone. Text that cannot be parsed throws FormatException.
			var from_server = DateTime.Parse(
				value,
				invariant,
				DateTimeStyles.AdjustToUniversal | DateTimeStyles.AssumeUniversal
			);
			return from_server.ToLocalTime().ToString( "yyyy-MM-dd'T'HH:mm:ss", invariant );
		}

		/// <summary>
		/// The envelope's status is raw text in letter_info_wire; it is mapped through
		/// parse_статус, and the copied result is then passed through normalize_status_response.
		/// </summary>
		private Об_отправке parse_status_response( string url, HttpStatusCode status, string response_body )
		{
			CheckStatusOK( url, status, response_body );

			var doc = DeserializeResponse<ApiResponse<letter_info_wire>>( url, status, response_body );

			if( doc == null || doc.code != 200 || doc.data == null )
			{
				var err = new Об_отправке();
				err.ok = false;
				err.message = response_error_message( doc, "ошибка получения статуса" );
				return err;
			}

			var ret = new Об_отправке();
			ret.шпи = doc.data.шпи;
			ret.статус = parse_статус( doc.data.статус );
			ret.ok = doc.data.ok;
			ret.message = doc.data.message;
			ret.дата_передачи_на_почту = doc.data.дата_передачи_на_почту;
			ret.уведомления_о_вручении = doc.data.уведомления_о_вручении;
			normalize_status_response( ret );
			return ret;
		}

		/// <summary>
		/// On success ok is forced to true. On failure partial data is kept, as in
		/// parse_send_response.
		/// </summary>
		private Код_доступа_письма parse_access_code_response( string url, HttpStatusCode status, string response_body )
		{
			CheckStatusOK( url, status, response_body );

			var doc = DeserializeResponse<ApiResponse<Код_доступа_письма>>( url, status, response_body );

			if( doc == null || doc.code != 200 || doc.data == null )
			{
				var err = doc != null && doc.data != null ? doc.data : new Код_доступа_письма();
				err.ok = false;
				err.message = response_error_message( doc, "ошибка получения кода доступа" );
				return err;
			}

			var ret = doc.data;
			ret.ok = true;
			return ret;
		}

		/// <summary>
		/// Uses its own serializer with MaxJsonLength raised to int.MaxValue, because the default
		/// JavaScriptSerializer limit of 2097152 characters is small for Base64 zip archives.
		/// </summary>
		private Закрывающие_документы parse_f103_response( string url, HttpStatusCode status, string response_body )
		{
			CheckStatusOK( url, status, response_body );

			var serializer = new JavaScriptSerializer
			{
				MaxJsonLength = int.MaxValue
			};

			ApiResponse<f103_wire> doc;
			try
			{
				doc = serializer.Deserialize<ApiResponse<f103_wire>>( response_body );
			}
			catch( System.Exception ex )
			{
				throw logged( new valvinia.Client.Can_not_parse_response_Exception( url, status, response_body, ex ) );
			}

			// A failed envelope still returns a non-null, empty archive map.
			if( doc == null || doc.code != 200 || doc.data == null )
			{
				return new Закрывающие_документы
				{
					ok = false,
					message = response_error_message( doc, "ошибка получения закрывающих документов" ),
					zip_архивы = new Dictionary<DateTime, byte[]>()
				};
			}

			return new Закрывающие_документы
			{
				ok = doc.data.ok,
				message = doc.data.message ?? "",
				zip_архивы = decode_zip_archives( doc.data.zip_архивы )
			};
		}

		/// <summary>
		/// Keys must be exact yyyyMMdd dates and values either byte arrays or Base64 strings. Bad
		/// keys, nulls, empty strings and zero-length arrays are skipped. Convert.FromBase64String
		/// throws FormatException for an invalid string, and that exception leaves this method.
		/// </summary>
		private static IDictionary<DateTime, byte[]> decode_zip_archives( object raw )
		{
			var ret = new Dictionary<DateTime, byte[]>();
			if( raw == null ) return ret;

			var rawDict = raw as Dictionary<string, object>;
			if( rawDict == null ) return ret;

			foreach( var kv in rawDict )
			{
				if( string.IsNullOrEmpty( kv.Key ) || kv.Value == null ) continue;

				DateTime dateKey;
				if( false == DateTime.TryParseExact( kv.Key, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out dateKey ) )
				{
					continue;
				}

				var bytes = kv.Value as byte[];
				if( bytes == null )
				{
					var base64 = kv.Value as string;
					if( string.IsNullOrEmpty( base64 ) ) continue;
					bytes = Convert.FromBase64String( base64 );
				}

				if( bytes != null && bytes.Length > 0 ) ret[ dateKey.Date ] = bytes;
			}

			return ret;
		}

		/// <summary>
		/// Prefers the envelope's error.description when it is non-empty; otherwise uses the
		/// caller's fallback text.
		/// </summary>
		private static string response_error_message<T>( ApiResponse<T> payload, string fallback )
		{
			if( payload != null && payload.error != null && !string.IsNullOrEmpty( payload.error.description ) ) return payload.error.description;
			return fallback;
		}

		/// <summary>
		/// A non-empty шпи sets ok to true whatever the server sent. The hand-over date is
		/// converted to local time and the notice payloads are decoded to bytes.
		/// </summary>
		private static void normalize_status_response( Об_отправке data )
		{
			if( data == null ) return;

			if( !string.IsNullOrEmpty( data.шпи ) ) data.ok = true;
			data.дата_передачи_на_почту = api_utc_datetime_to_local( data.дата_передачи_на_почту );
			normalize_delivery_notice( data.уведомления_о_вручении );
		}

		/// <summary>
		/// Each of the three notice payloads is replaced by its decoded bytes, or by null when it
		/// is empty or invalid.
		/// </summary>
		private static void normalize_delivery_notice( Уведомления_о_вручении notice )
		{
			if( notice == null ) return;
			notice.уведомление_в_pdf = decode_bytes( notice.уведомление_в_pdf );
			notice.уведомление_в_xml = decode_bytes( notice.уведомление_в_xml );
			notice.подпись_уведомления_в_xml = decode_bytes( notice.подпись_уведомления_в_xml );
		}

		/// <summary>
		/// A byte array passes through, and a Base64 string is decoded. Null, an empty string or
		/// invalid Base64 gives null instead of an exception.
		/// </summary>
		private static byte[] decode_bytes( object raw )
		{
			if( raw == null ) return null;
			if( raw is byte[] ) return ( byte[] )raw;
			var s = raw as string;
			if( string.IsNullOrEmpty( s ) ) return null;
			try
			{
				return Convert.FromBase64String( s );
			}
			catch( System.FormatException )
			{
				return null;
			}
		}

		/// <summary>
		/// Surrounding spaces are trimmed but matching is case-sensitive: " ip " gives
		/// передано_почтовому_отделению_для_вручения, while "IP" gives не_определен. Both "u" and
		/// any unknown code map to не_определен.
		/// </summary>
		public static Статус_отправки parse_статус( string code )
		{
			if( string.IsNullOrEmpty( code ) ) return Статус_отправки.не_определен;

			switch( code.Trim() )
			{
				case "p": return Статус_отправки.подготовлено_к_передаче_по_pvb;
				case "d": return Статус_отправки.доставлено_на_сервер_сегмента;
				case "e": return Статус_отправки.доставлено_в_зону_ответственности_сегмента;
				case "a": return Статус_отправки.принято_к_доставке_почтальоном;
				case "ip": return Статус_отправки.передано_почтовому_отделению_для_вручения;
				case "od": return Статус_отправки.вернулось_от_почт_отделения_не_доставлено;
				case "dp": return Статус_отправки.ожидает_выдачи_длительное_хранение;
				case "f": return Статус_отправки.возвращаемое_письмо;
				case "u": return Статус_отправки.не_определен;
				default: return Статус_отправки.не_определен;
			}
		}

		/// <summary>
		/// Inverse of parse_статус. не_определен and any value not listed give "u", so an unknown
		/// code read from the server comes back as "u".
		/// </summary>
		public static string статус_to_code( Статус_отправки статус )
		{
			switch( статус )
			{
				case Статус_отправки.подготовлено_к_передаче_по_pvb: return "p";
				case Статус_отправки.доставлено_на_сервер_сегмента: return "d";
				case Статус_отправки.доставлено_в_зону_ответственности_сегмента: return "e";
				case Статус_отправки.принято_к_доставке_почтальоном: return "a";
				case Статус_отправки.передано_почтовому_отделению_для_вручения: return "ip";
				case Статус_отправки.вернулось_от_почт_отделения_не_доставлено: return "od";
				case Статус_отправки.ожидает_выдачи_длительное_хранение: return "dp";
				case Статус_отправки.возвращаемое_письмо: return "f";
				case Статус_отправки.не_определен: return "u";
				default: return "u";
			}
		}

		/// <summary>
		/// Wire shape of the status data; статус stays a string here and is converted only in
		/// parse_status_response.
		/// </summary>
		[Serializable]
		private class letter_info_wire
		{
			public string шпи;
			public string статус;
			public bool ok;
			public string message;
			public string дата_передачи_на_почту;
			public Уведомления_о_вручении уведомления_о_вручении;
		}

		/// <summary>
		/// zip_архивы is typed object so that the deserializer can hand over a dictionary whose
		/// values decode_zip_archives then checks one by one.
		/// </summary>
		[Serializable]
		private class f103_wire
		{
			public bool ok;
			public string message;
			public object zip_архивы;
		}
	}
}
