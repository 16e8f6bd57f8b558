/*
 * Runs single calls on the module registered as "resk". The constructor stores a connection string
 * and three collaborators. Each public method borrows the module and opens a connection from the
 * stored string. It then attaches a Tested_over_gartaro_db, built from that connection and the
 * collaborators, as связь_с_LORDATEC. Finally it calls раздел_для_процедуры and releases the
 * connection and module when it returns.
 */
using System;
using System.Windows.Forms;
using valvinia.db;
using valvinia.mod.welrinix.bind_gartaro;
using valvinia.welrinix.test.bind;

namespace valvinia.mod.welrinix {
	public class Module {

		private string _connectionString;
		private IDocumentGenerator _documentGenerator;
		private IAddressProvider _addressProvider;
		private readonly IFunctionMarker _functionMarker;

		public Module(string connectionString, IDocumentGenerator documentGenerator, IAddressProvider addressProvider, IFunctionMarker functionMarker) {
			_connectionString = connectionString;
			_documentGenerator = documentGenerator;
			_addressProvider = addressProvider;
			_functionMarker = functionMarker;
		}

		private object InvokeWelrinixMethod(string connection_string, Func<IModule, object> welrinixFunction) {
			using (var d = new Modules.disposable("resk"))
			using (IConnection connection = Connection.Create(_connectionString)) {
				// A new instance is built for each call, so nothing from one call's connection
				// carries over to the next.
				var serializator = new Tested_over_gartaro_db(connection, _documentGenerator, _addressProvider, _functionMarker);
				var welrinix = (IModule)d.module;
				welrinix.связь_с_LORDATEC = serializator;
				return welrinixFunction(welrinix);
			}
		}

		public object browser_external_ajax(string http_method, string url, object post_data) {
			// The section is cast to IМетоды_ajax_страницы, so a section that does not implement
			// it throws InvalidCastException.
			return InvokeWelrinixMethod(_connectionString, module => ((IМетоды_ajax_страницы)module.раздел_для_процедуры).browser_external_ajax(http_method, url, post_data));
		}

		public string browser_window_URL(IПроцедура процедура) {
			// The helper returns object, so the URL is cast back to string, which throws if the
			// section returns another type.
			return (string)InvokeWelrinixMethod(_connectionString, module => module.раздел_для_процедуры.browser_window_URL(процедура));
		}
	}
}
