/*
 * Turns incoming request data into typed values and builds the delegates that handle scripted
 * actions. A request URL is split into a file part and query arguments, and the "action" argument
 * must be present before a wparams value exists. Url_decoder fills a new object's public fields or
 * properties from form-encoded text, following bracketed names into nested objects. The static
 * helpers wrap an actions delegate as an Execute, pass its exceptions to a registrar, or reject
 * unknown actions.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Web;
using System.Web.Script.Serialization;

using valvinia.wbi.ajax;
using static valvinia.wbi.ajax.task;

namespace valvinia.wbi {

	public partial class ForScripting {
		static JavaScriptSerializer js_serializer = new JavaScriptSerializer();

		/// <summary>
		/// The input is turned into text with ToString before Newtonsoft parses it, so it may be a
		/// string or anything whose ToString yields JSON.
		/// </summary>
		public static T from_json<T>( object data) {
			return Newtonsoft.Json.JsonConvert.DeserializeObject<T>( data.ToString());
		}

		public static T from_url<T>( object data) where T:class , new() {
			return Url_decoder.from_url<T>( data);
		}

		/// <summary>
		/// Only values are URL-decoded, names are not; "action=save&amp;id=7" gives {action:
		/// "save", id: "7"}. A repeated name makes Dictionary.Add throw.
		/// </summary>
		public static Dictionary<string,string> ParseUrlArguments( string url_arguments) {
			Dictionary<string,string> res = new Dictionary<string, string>();

			String[] args = url_arguments.Split('&');

			foreach( String line in args) {
				String[] name_value = line.Split('=');
				// A piece without exactly one '=' is kept whole as the key with a null value, so
				// "flag" maps to null.
				if ( 2 != name_value.Length) {
					res.Add( line, null);
				} else {
					res.Add( name_value[0], HttpUtility.UrlDecode( name_value[1]));

				}
			}

			return res;
		}

		public class json {
			public object content;
			public static json from( object post_data) {
				var res = new json();
				res.content = post_data;
				return res;
			}
		}

		
		public delegate object actions( wparams p);

		public class wparams {
			public string file;
			public string action;
			public Dictionary<string, string> url_args;
			public object post_data;
			/// <summary>
			/// "page.aspx?action=load" gives file "page.aspx" and action "load"; a URL without
			/// exactly one '?' is rejected.
			/// </summary>
			public static wparams from( parameters p) {

				String[] file_and_args = p.url.Split( '?');
				if ( 2 != file_and_args.Length)
					throw new BadRequestException( "too many ? in url:" + p.url);

				var res = new wparams{ file = file_and_args[0], url_args = ParseUrlArguments( file_and_args[1]), post_data = p.post_data};

				// TryGetValue writes straight into res.action, and a URL lacking "action" cannot
				// produce a wparams at all.
				if ( false == res.url_args.TryGetValue( "action", out res.action))
					throw new BadRequestException( "skipped argument action in url:" + p.url);

				return res;
			}

			/// <summary>
			/// The conversion runs from, so a malformed URL throws at the point of conversion.
			/// </summary>
			public static implicit operator wparams( parameters p) {
				return from( p);
			}
		}

		protected static Execute execute_ajax( actions actions) {
			Execute feature_ajax = new Execute( ( p) => actions( p));

			return feature_ajax;
		}


		class Url_decoder {
			/// <summary>
			/// Both name and value are decoded; pieces without exactly one '=' are skipped rather
			/// than failing.
			/// </summary>
			public static T from_url<T>( object data) where T:class , new() {
				var res = new T();

				String[] args = data.ToString().Split('&');

				foreach( String line in args) {
					String[] name_value = line.Split('=');

					if ( 2 == name_value.Length) {
						var name = HttpUtility.UrlDecode( name_value[0]);
						dynamic value = HttpUtility.UrlDecode( name_value[1]);

						set_field_from_url_by_selector( res, name, value);
					}
				}

				return res;
			}

			private static void set_field_from_url_by_selector( object res, string field_selector, dynamic value) {
				if ( ']' == field_selector.Last()) {
					// "user[address][city]" splits into "user", "address]", "city]", which
					// trimming turns into user, address, city.
					var field_names = field_selector.Split( '[').Select( s => s.TrimEnd( ']'));

					using ( var efnames = field_names.GetEnumerator()) {
						// The enumerator starts before the first element, so this step puts
						// Current on the first name for the recursive walk.
						efnames.MoveNext();
						set_field_from_url_by_names( res, efnames, value);
					}
				} else {
					set_field_from_url_by_name( res, field_selector, value);
				}
			}

			private static void set_field_from_url_by_names( object res, IEnumerator<string> efnames, dynamic value) {
				string fname = efnames.Current;

				// Advancing first shows whether fname is the last name; only the last one receives
				// the value.
				if ( false == efnames.MoveNext()) {
					set_field_from_url_by_name( res, fname, value);
				} else {
					FieldInfo f = res.GetType().GetField( fname, BindingFlags.Instance | BindingFlags.Public);

					if ( null != f) {
						object field = f.GetValue( res);
						// A missing intermediate object is built with its parameterless
						// constructor and stored back, so later keys reuse it.
						if ( field == null) {
							Type t = f.FieldType;
							ConstructorInfo cinf = t.GetConstructor( new Type[] { });
							field = cinf.Invoke( null);
							f.SetValue( res, field);
						}
						set_field_from_url_by_names( field, efnames, value);
					}
				}
			}

			/// <summary>
			/// A public field wins over a property of the same name; a name matching neither is
			/// ignored, and failures are rethrown with the field and type named.
			/// </summary>
			private static void set_field_from_url_by_name( object res, string fname, dynamic value) {
				var res_type = res.GetType();

				try {
					BindingFlags flags = BindingFlags.Instance | BindingFlags.Public;

					FieldInfo f = res_type.GetField( fname, flags);

					if ( null != f) {
						f.SetValue( res, convert_value_for_type( value, f.FieldType));
					} else {
						PropertyInfo pi = res_type.GetProperty( fname, flags);
						if ( null != pi) {
							pi.SetValue( res, convert_value_for_type( value, pi.PropertyType));
						}
					}
				} catch ( Exception ex) {
					throw new Exception( "can not set field \"" + fname + "\" in type \"" + res_type.FullName + "\"", ex);
				}
			}

			private static object convert_value_for_type( dynamic value, Type type) {
				if ( typeof( bool) == type) {
					// Booleans convert only from exactly "true" or "false"; other text is returned
					// unchanged.
					if ( "true" == value || "false" == value) {
						return Convert.ToBoolean( value);
					}
				} else {
					if ( value == "") {
						// For non-bool targets an empty value is replaced by a single space.
						return " ";
					}
				}

				return value;

			}

		}//class Url_decoder
	} //public class ForScripting


	partial class ForScripting {
		/// <summary>
		/// The returned delegate runs execute, hands any exception to with before rethrowing it
		/// with "throw", which keeps the original stack trace.
		/// </summary>
		public static actions Регистрируя_Exception<TBackend>( TBackend with, actions execute) where TBackend : IРегистратор_исключений {
			return ( p) => {
				try {
					return execute( p);
				} catch ( Exception ex) {
					with.Зарегистрировать( ex);
					throw;
				}
			};
		}


	} //partial class ForScripting



	partial class ForScripting {



		public interface IРегистратор_исключений {
			void Зарегистрировать( Exception ex);
		}


		/// <summary>
		/// Every call fails with BadRequestException naming the requested action.
		/// </summary>
		public static actions throw_unexpected_action() {
			return ( p) => {
				throw new BadRequestException( "unexpected action " + p.action);
			};
		}
	}
}
