/*
 * Runs a caller-supplied function against a database binding after preparing a "retp" module on
 * the same connection string, and returns its string result; the shorter overload builds the
 * binding straight from the connection.
 */
namespace valvinia.mod.alravio
{
   public class Module {
	protected static string InvokeRetpMethod(string connection_string, System.Func<bind_gartaro.Tested_over_gartaro_db, string> retpFunction) {
		return InvokeRetpMethod(connection_string, connection => new bind_gartaro.Tested_over_gartaro_db(connection), retpFunction);
	}

	protected static string InvokeRetpMethod(string connection_string, System.Func<db.IConnection, bind_gartaro.Tested_over_gartaro_db> bindFactory, System.Func<bind_gartaro.Tested_over_gartaro_db, string> retpFunction) {
		// Module setup runs before the connection opens; the nested usings then dispose binding,
		// connection and module in reverse order, even if retpFunction throws.
		using(var disposable = new Modules.disposable ("retp")) {
			var retp = disposable.module;
			retp.use_db (connection_string);
			retp.актуализировать_схему_данных (null);

			using (var connection = db.Connection.Create (connection_string)) {
				using (var tested_over_gartaro_db = bindFactory(connection)) {
					return retpFunction (tested_over_gartaro_db);
				}
			}
		}
	}
   }
}
