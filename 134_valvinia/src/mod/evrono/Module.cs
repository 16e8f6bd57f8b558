/*
 * Exposes the evrono module through static calls, each borrowing it from Modules.disposable for
 * the length of the call. The calls that need data use the same order: bind the module to the
 * connection string, update its data schema, open a separate connection, build the LORDATEC method
 * object from that connection, and assign it to Связь_с_LORDATEC. Only then does the operation
 * run, and the nested using blocks release these objects in reverse order. ВебСессия performs this
 * setup once and keeps the objects until Dispose, so several web calls share one module instance.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using valvinia;
using valvinia.mod;

namespace valvinia.mod.evrono {
	/// <summary>
	/// Static entry points for the "evrono" module; each call acquires the module through
	/// Modules.disposable and releases it before returning, so no module instance outlives a call
	/// except inside a ВебСессия.
	/// </summary>
	public class Module {

		static log4net.ILog log = log4net.LogManager.GetLogger(typeof(Module));
		protected static string data = null;
		protected static bool isLoad = false;

		/// <summary>
		/// If the module returns a form, показать_форму receives it. The form is disposed as soon
		/// as that delegate returns, so the delegate has to finish with it before returning.
		/// </summary>
		public static void Import(string XMLFullFilePath, bool isLoad, string connection_string, Func<valvinia.db.IConnection, IMethod> bind_gartaro_methods, Action<Form> показать_форму) {
			//Import.
			using (var d = new Modules.disposable("evrono")) {
				valvinia.mod.IModule module = d.module;
				module.use_db(connection_string);
				module.актуализировать_схему_данных(null);

				using (var connection = db.Connection.Create(connection_string)) {
					var evrono_module = (IModule)module;
					// The method object is built from the connection and released before it,
					// because this inner using block ends first.
					using (var methods = bind_gartaro_methods(connection)) {
						evrono_module.Связь_с_LORDATEC = methods;

						using (var frm = evrono_module.Import(XMLFullFilePath, isLoad)) {
							if (frm != null) {
								показать_форму(frm);
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Follows the same sequence as Import, and any returned form is likewise disposed once
		/// показать_форму returns.
		/// </summary>
		public static void Export(string XMLFullFilePath, bool isTest, string connection_string, Func<valvinia.db.IConnection, IMethod> bind_gartaro_methods, Action<Form> показать_форму) {
			//Export
			using (var d = new Modules.disposable("evrono")) {
				valvinia.mod.IModule module = d.module;
				module.use_db(connection_string);
				module.актуализировать_схему_данных(null);

				using (var connection = db.Connection.Create(connection_string)) {
					var evrono_module = (IModule)module;

					using (var methods = bind_gartaro_methods(connection)) {
						evrono_module.Связь_с_LORDATEC = methods;

						using (var frm = evrono_module.Export(XMLFullFilePath, false)) {
							if (frm != null) {
								показать_форму(frm);
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Although the return sits inside the using blocks, the methods object, connection and
		/// module are all released before the caller receives the list.
		/// </summary>
		public static List<string> EVRONODataProcess(string connection_string, Func<valvinia.db.IConnection, IMethod> bind_gartaro_methods) {
			using (var d = new Modules.disposable("evrono")) {
				valvinia.mod.IModule module = d.module;
				module.use_db(connection_string);
				module.актуализировать_схему_данных(null);

				using (var connection = db.Connection.Create(connection_string)) {
					var evrono_module = (IModule)module;
					using (var methods = bind_gartaro_methods(connection)) {
						evrono_module.Связь_с_LORDATEC = methods;
						return evrono_module.EVRONODataProcess();
					}
				}
			}
		}

		/// <summary>
		/// Needs no database, so it borrows the module only to ask for the path.
		/// </summary>
		public static string ПутьКВебРесурсам() {
			using(var m = new Modules.disposable("evrono")) {
				return ((IModule)m.module).ПутьКВебРесурсам();
			}
		}

		/// <summary>
		/// The session constructor is internal, so code outside the assembly obtains a session
		/// through this method.
		/// </summary>
		public static ВебСессия ОткрытьВебСессию(string connection_string, Func<valvinia.db.IConnection, IMethod> bind_gartaro_methods) {
			return new ВебСессия(connection_string, bind_gartaro_methods);
		}

		public class ВебСессия : IDisposable {
			private Modules.disposable m_disposable;
			private db.IConnection m_connection;
			private IMethod m_методы_LORDATEC;
			private IModule m_evrono;

			/// <summary>
			/// If any step throws, Dispose frees what was already created, skipping fields that are
			/// still null, and the exception is rethrown.
			/// </summary>
			internal ВебСессия(string connection_string, Func<valvinia.db.IConnection, IMethod> bind_gartaro_methods) {
				m_disposable = new Modules.disposable("evrono");
				try {
					valvinia.mod.IModule module = m_disposable.module;
					module.use_db(connection_string);
					module.актуализировать_схему_данных(null);
					m_connection = db.Connection.Create(connection_string);
					m_методы_LORDATEC = bind_gartaro_methods(m_connection);
					m_evrono = (IModule)module;
					m_evrono.Связь_с_LORDATEC = m_методы_LORDATEC;
				} catch {
					Dispose();
					throw;
				}
			}

			public string ПутьКВебРесурсам() {
				return m_evrono.ПутьКВебРесурсам();
			}

			public string Открыть() {
				return m_evrono.ВебСессияОткрыть();
			}

			public string Обновить(string managersJson) {
				return m_evrono.ВебСессияОбновить(managersJson);
			}

			public string Запрос(string httpMethod, string url, string postData) {
				return m_evrono.ВебЗапрос(httpMethod, url, postData);
			}

			/// <summary>
			/// Closes the web session first, logging and swallowing any error so that the method
			/// object, the connection and the borrowed module are still released in that order.
			/// Each field is set to null, so calling Dispose again does nothing.
			/// </summary>
			public void Dispose() {
				try {
					if (m_evrono != null) {
						m_evrono.ВебСессияЗакрыть();
					}
				} catch (Exception ex) {
					log.WarnFormat("Ошибка при закрытии веб-сессии АБЭДО: {0}", ex.Message);
				}
				m_evrono = null;
				if (m_методы_LORDATEC != null) {
					m_методы_LORDATEC.Dispose();
					m_методы_LORDATEC = null;
				}
				if (m_connection != null) {
					m_connection.Dispose();
					m_connection = null;
				}
				if (m_disposable != null) {
					m_disposable.Dispose();
					m_disposable = null;
				}
			}
		}

		/// <summary>
		/// Only borrows the module; no database or LORDATEC methods are attached before the check.
		/// </summary>
		public static bool FileCheck(string XMLFullFilePath) {
			log.Debug("set_xml_evrono_letter {");
			using (var d = new Modules.disposable("evrono")) {
				return ((IModule)d.module).FileCheck(XMLFullFilePath);
			}
		}

		/// <summary>
		/// Returns the module's bytes for the file, again without a database or LORDATEC methods.
		/// </summary>
		public static byte[] FilePreview(string XMLFullFilePath) {
			log.Debug("set_xml_evrono_image");
			using (var d = new Modules.disposable("evrono")) {
				return ((IModule)d.module).FilePreview(XMLFullFilePath);
			}
		}
	}
}
