/*
 * Holds the data shapes the datamart client sends to its server and receives back, plus the
 * encryption and decryption some of them need. Client fills request models such as UploadInfo,
 * MeetingInfo and Auth_info and turns them into query strings, form bodies or tokens.
 * JavaScriptSerializer fills response models from server JSON by field name. GalteNorAccount and
 * Auth_info serialize themselves to JSON, encrypt it with TripleDES in ECB mode, then Base64- and
 * URL-encode the result so it can go straight into a query or form. UploadResponce and
 * SubLevelResponce parse server text; for uploads this also means decrypting an inner answer
 * carried in the Signature field before copying its fields.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Collections;
using System.Web;
using System.Security.Cryptography;
using System.Runtime.Serialization;
using System.Web.Script.Serialization;

using App.Resources;

namespace gartaro.datamart
{
	public partial class Client
	{
		/// <summary>
		/// Account data that reaches the server only in encrypted form; AppendUploadParameters adds
		/// the Encrypt output when a Manager has an instance set.
		/// </summary>
		public class GalteNorAccount
		{
			public string login;
			public string password;
			public string domain_name;

			/// <summary>
			/// Serializes the three public fields to JSON and encodes it as UTF-8. It then encrypts
			/// with TripleDES under the ASCII bytes of the account key from StringTable, and
			/// Base64- and URL-encodes the ciphertext. The key string must yield 16 or 24 bytes, or
			/// setting Key throws.
			/// </summary>
			public string Encrypt()
			{
				JavaScriptSerializer serializer = new JavaScriptSerializer();
				string data_as_string = serializer.Serialize( this );
				TripleDESCryptoServiceProvider des = new TripleDESCryptoServiceProvider();
				des.Key = System.Text.Encoding.ASCII.GetBytes( StringTable.AccountEncryptionKey() );
				// ECB uses no IV, so the receiver can decrypt with the key alone.
				des.Mode = CipherMode.ECB;
				byte[] data_as_bytes = System.Text.Encoding.UTF8.GetBytes( data_as_string );

				// TransformFinalBlock encrypts the whole buffer in one call and pads it, so the
				// ciphertext is the next multiple of 8 bytes above the input: 20 bytes of JSON
				// become 24, and 24 become 32. The result is already URL-safe, so callers must not
				// encode it again.
				return HttpUtility.UrlEncode( Convert.ToBase64String( des.CreateEncryptor().TransformFinalBlock( data_as_bytes, 0, data_as_bytes.Length ) ) );
			}
		}
		/// <summary>
		/// Identity fields sent inside license tokens and in upload queries; Manager extends it
		/// with optional account data.
		/// </summary>
		public class Manager_for_auth
		{
			public string name;
			public string surname;
			public string patronymic;
			public string efrsb_number;
			public string inn;
		}

		/// <summary>
		/// Manager used in uploads; GalteNorAccount stays null unless set, and then the upload
		/// query leaves out the account parameter.
		/// </summary>
		public class Manager : Manager_for_auth
		{
			public GalteNorAccount GalteNorAccount;
		}

		/// <summary>
		/// DataContract marks fields for DataContractSerializer; JavaScriptSerializer, used
		/// elsewhere in this code, serializes public fields regardless of these attributes.
		/// </summary>
		[DataContract]
		public class Идентифицирующие_реквизиты_должника
		{
			[DataMember]
			public String ИНН;

			[DataMember]
			public String СНИЛС;

			[DataMember]
			public String ОГРН;
			/// <summary>
			/// Копирование реквизитов. Источник - первый параметр.
			/// </summary>
			public static void CopyFrom( Идентифицирующие_реквизиты_должника obj_in, Идентифицирующие_реквизиты_должника obj_out )
			{
				// Overwrites all three fields of obj_out, nulls included; both arguments must be
				// non-null.
				obj_out.ИНН = obj_in.ИНН;
				obj_out.СНИЛС = obj_in.СНИЛС;
				obj_out.ОГРН = obj_in.ОГРН;
			}
		}
		[DataContract]
		public class Должник : Идентифицирующие_реквизиты_должника
		{
			[DataMember]
			public String Наименование;
			/// <summary>
			/// Копирование реквизитов. Источник - первый параметр.
			/// </summary>
			public static void CopyFrom( Должник obj_in, Должник obj_out )
			{
				// Copies the identifying fields through the base method first, then the name, so
				// the copy covers all four fields.
				Идентифицирующие_реквизиты_должника.CopyFrom( obj_in, obj_out );
				obj_out.Наименование = obj_in.Наименование;
			}
		}
		/// <summary>
		/// Item shape of the JSON array returned by ReadLastSequence; inherits the debtor fields
		/// and adds case and court data, filled by field name.
		/// </summary>
		public class ProcedureStart : Должник
		{
			public String CaseNumber;
			public String Адрес;
			public string Суд;
			public string m_INN;
			public string m_efrsbNumber;
		}
		[DataContract]
		public class Процедура
		{
			[DataMember]
			public String Номер_дела;
			[DataMember]
			public String Тип;
			/// <summary>
			/// Копирование реквизитов. Источник - первый параметр.
			/// </summary>
			public static void CopyFrom( Процедура obj_in, Процедура obj_out )
			{
				// Copies both fields; the same null rules hold as for the other CopyFrom methods.
				obj_out.Номер_дела = obj_in.Номер_дела;
				obj_out.Тип = obj_in.Тип;
			}
		}
		/// <summary>
		/// Plain-field counterparts used in upload queries, meeting forms and constraint answers.
		/// </summary>
		public class Debtor_id_info
		{
			public String inn;
			public String ogrn;
			public String snils;
		}
		public class Debtor : Debtor_id_info
		{
			public String name;
		}
		public class Procedure
		{
			public String case_number;
			public String type;
		}
		/// <summary>
		/// The nested objects are created up front so AppendUploadParameters can read their fields
		/// without null checks; setting one to null would make that method throw.
		/// </summary>
		public class UploadInfo_base
		{
			/// <summary>
			/// Appended to the upload query only when non-empty, and without URL encoding.
			/// </summary>
			public string AmaVersion;
			public Manager manager = new Manager();
			public Debtor debtor = new Debtor();
			public Procedure procedure = new Procedure();
		}
		public class UploadInfo : UploadInfo_base
		{
			/// <summary>
			/// allow_ctb picks one of two flag strings in the upload query. zipped_content becomes
			/// the POST body and decides the content type. Content_hash is added only when
			/// non-empty.
			/// </summary>
			public bool allow_ctb;
			public byte[] zipped_content;
			public string Content_hash;
		}

		public class UploadResponce
		{
			public string login;
			public string password;
			public string error_text;
			public Constraints constraints;

			/// <summary>
			/// Parses in two stages. The outer JSON supplies only Signature, which is
			/// Base64-decoded and decrypted with the response key in ECB mode. That yields UTF-8
			/// JSON for UploadInternalAnswer. Only the two Deserialize calls are wrapped here;
			/// Base64 or decryption errors propagate as they are, and Upload wraps every failure
			/// again.
			/// </summary>
			public UploadResponce( String formstr )
			{
				JavaScriptSerializer serializer = new JavaScriptSerializer();
				UploadInternalResponseBody body;
				try
				{
					body = serializer.Deserialize<UploadInternalResponseBody>( formstr );
				}
				catch ( System.Exception ea )
				{
					// The raw server text goes into the message so a failed parse can be traced.
					throw new System.Exception( "Сервер вернул ошибочный результат:" + formstr, ea );
				}

				TripleDESCryptoServiceProvider des = new TripleDESCryptoServiceProvider();
				des.Key = System.Text.Encoding.ASCII.GetBytes( StringTable.ResponseDecryptionKey() );
				des.Mode = CipherMode.ECB;
				byte[] toDecrypt = Convert.FromBase64String( body.Signature );
				byte[] c = des.CreateDecryptor().TransformFinalBlock( toDecrypt, 0, toDecrypt.Length );
				String responce = System.Text.Encoding.UTF8.GetString( c );
				UploadInternalAnswer answ;
				try
				{
					answ = serializer.Deserialize<UploadInternalAnswer>( responce );
				}
				catch ( System.Exception ea )
				{
					throw new System.Exception( "Сервер вернул ошибочный результат:" + responce, ea );
				}
				// Fields are mapped across names: digest becomes login, subject becomes password
				// and text becomes error_text.
				login = answ.digest;
				password = answ.subject;
				error_text = answ.text;
				constraints = answ.constraints;
			}
		}

		/// <summary>
		/// Outer envelope of the upload answer, holding only the encrypted inner JSON in Base64.
		/// </summary>
		public class UploadInternalResponseBody
		{
			public string Signature;
		}
		public class Constraints_problem
		{
			public string type;
			public string details;
		}
		public class Constraints_parameters
		{
			public Manager_for_auth manager = new Manager_for_auth();
			public Debtor debtor = new Debtor();
			public Procedure procedure = new Procedure();
		}
		/// <summary>
		/// Part of the upload answer: manager, debtor and procedure data plus a list of problems,
		/// each with a type and details.
		/// </summary>
		public class Constraints
		{
			public Constraints_parameters parameters;
			public List<Constraints_problem> problems;
		}

		/// <summary>
		/// Decrypted inner answer; its field names must match the server's JSON keys to be filled.
		/// </summary>
		public class UploadInternalAnswer
		{
			public string digest;
			public string subject;
			public string text;
			public Constraints constraints;
		}

		/// <summary>
		/// Query input for SubmitSubLevel, where both values are URL-encoded.
		/// </summary>
		public class SubLevelInfo
		{
			public string addres;
			public string start_date;
		}
		/// <summary>
		/// Sums stay as the strings the server sends, with no numeric parsing.
		/// </summary>
		public class SubLevelBase
		{
			public string common_sum;
			public string employable_sum;
			public string infant_sum;
			public string pensioner_sum;

			public SubLevel_Reglament[] reglament;
		}
		public class SubLevelResponce : SubLevelBase
		{
			public string region;
			/// <summary>
			/// Deserializes one body and maps it through the constructor; a parse failure becomes a
			/// System.Exception carrying the raw text.
			/// </summary>
			public static SubLevelResponce Parse( string formstr )
			{
				JavaScriptSerializer serializer = new JavaScriptSerializer();
				SubLevelInternalResponseBody body;
				try
				{
					body = serializer.Deserialize<SubLevelInternalResponseBody>( formstr );
				}
				catch ( System.Exception ea )
				{
					throw new System.Exception( "Сервер вернул ошибочный результат:" + formstr, ea );
				}
				return new SubLevelResponce( body );
			}
			/// <summary>
			/// Builds a region-keyed map from a JSON array of bodies. Dictionary.Add throws on a
			/// repeated Region and on a null one, so each region must appear once; for example, two
			/// bodies both with Region "X" make the second Add fail.
			/// </summary>
			public static IDictionary<string, SubLevelBase> ParseDictionary( string formstr )
			{
				JavaScriptSerializer serializer = new JavaScriptSerializer();
				SubLevelInternalResponseBody[] bodies;
				try
				{
					bodies = serializer.Deserialize<SubLevelInternalResponseBody[]>( formstr );
				}
				catch ( System.Exception ea )
				{
					throw new System.Exception( "Сервер вернул ошибочный результат:" + formstr, ea );
				}
				Dictionary<string, SubLevelBase> result = new Dictionary<string, SubLevelBase>( );
				foreach ( SubLevelInternalResponseBody body in bodies )
				{
					result.Add( body.Region, new SubLevelResponce( body ) );
				}
				return result;
			}
			/// <summary>
			/// Copies fields across names, such as Common into common_sum; the Reglaments array
			/// reference is shared, not duplicated.
			/// </summary>
			public SubLevelResponce( SubLevelInternalResponseBody body )
			{
				common_sum = body.Common;
				employable_sum = body.Employable;
				infant_sum = body.Infant;
				pensioner_sum = body.Pensioner;
				reglament = body.Reglaments;
				region = body.Region;
			}
		}
		public class SubLevel_Reglament
		{
			public string title;
			public string date;
			public string url;

		}
		/// <summary>
		/// Wire shape of one sub-level answer, named as the server names its keys.
		/// </summary>
		public class SubLevelInternalResponseBody
		{
			public string Common;
			public string Employable;
			public string Infant;
			public string Pensioner;
			public SubLevel_Reglament[] Reglaments;
			public string Region;
		}
		/// <summary>
		/// Common answer shape; CheckResponse throws Failed_to_execute when ok is false.
		/// </summary>
		public class BaseResponse
		{
			public bool ok;
			public string message;
		}
		/// <summary>
		/// Answer to SelectNodes, where only ok is checked.
		/// </summary>
		public class DeleteAssemblyResponse : BaseResponse
		{
			public bool id_Meeting_can_be_forgotten;
		}
		/// <summary>
		/// Answer to ScheduleMeeting, which hands id_Meeting to its caller.
		/// </summary>
		public class CreateAssemblyResponse : BaseResponse
		{
			public string id_Meeting;
		}

		/// <summary>
		/// Payload of the token built by MakeAuthToken; time holds a UTC timestamp already
		/// formatted as text.
		/// </summary>
		public class Auth_info
		{
			public string license_token;
			public string ContractNumber;
			public string time;
			public Manager_for_auth manager;

			/// <summary>
			/// Uses the same JSON, TripleDES-ECB, Base64 and URL encoding as
			/// GalteNorAccount.Encrypt, but with the caller's key, so Authorize and BuildAuthToken
			/// can use different keys. A null manager is serialized as JSON null.
			/// </summary>
			public string Encrypt( String private_key )
			{
				JavaScriptSerializer serializer = new JavaScriptSerializer();
				string data_as_string = serializer.Serialize( this );
				TripleDESCryptoServiceProvider des = new TripleDESCryptoServiceProvider();
				des.Key = System.Text.Encoding.ASCII.GetBytes( private_key );
				des.Mode = CipherMode.ECB;
				byte[] data_as_bytes = System.Text.Encoding.UTF8.GetBytes( data_as_string );

				return HttpUtility.UrlEncode( Convert.ToBase64String( des.CreateEncryptor().TransformFinalBlock( data_as_bytes, 0, data_as_bytes.Length ) ) );
			}
		}

		public class Регламентирующий_документ
		{
			public String Текстом;
			public String Название_номер;
			public String Дата;
			public String URL;
		}
		/// <summary>
		/// start and end are plain strings, sent as separate escaped form fields by
		/// ScheduleMeeting.
		/// </summary>
		public class Timespan
		{
			public string start;
			public string end;
		}
		public class ReviewData
		{
			public string date;
			public Timespan time = new Timespan();
			public string address;
		}
		public class Review
		{
			public ReviewData data = new ReviewData();
			public ReviewData result = new ReviewData();
		}
		/// <summary>
		/// Input to ScheduleMeeting. debtor and review, and through them ReviewData and Timespan,
		/// are created eagerly so the chained reads there succeed on a new instance; unset strings
		/// go out as empty form values.
		/// </summary>
		public class MeetingInfo
		{
			public string date;
			public string time;
			public string procedure_type;
			public string case_number;
			public string debtor_address;
			public string manager_phone;
			public Debtor debtor = new Debtor();
			public Review review = new Review();
		}
		public class День_рабочего_календаря
		{
			public string день;
			public string рабочий;
		}
		public class Регион
		{
			public string ОКАТО;
			public string Наименование;
		}
		/// <summary>
		/// One array per month, filled by field name from the work calendar JSON; a month absent
		/// from the JSON stays null.
		/// </summary>
		public class Дни_рабочего_календаря
		{
			public День_рабочего_календаря[] Январь;
			public День_рабочего_календаря[] Февраль;
			public День_рабочего_календаря[] Март;
			public День_рабочего_календаря[] Апрель;
			public День_рабочего_календаря[] Май;
			public День_рабочего_календаря[] Июнь;
			public День_рабочего_календаря[] Июль;
			public День_рабочего_календаря[] Август;
			public День_рабочего_календаря[] Сентябрь;
			public День_рабочего_календаря[] Октябрь;
			public День_рабочего_календаря[] Ноябрь;
			public День_рабочего_календаря[] Декабрь;
		}
		/// <summary>
		/// Element type of the array GetWorkCalendar returns.
		/// </summary>
		public class Рабочий_календарь
		{
			public int Год;
			public Регион Регион;
			public int Revision;
			public Дни_рабочего_календаря Дни_календаря;
		}
	}	
}
