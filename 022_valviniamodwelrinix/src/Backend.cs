/*
 * Forwards each ajax backend call to the injected bind_gartaro.IМетоды object, unpacking the typed
 * argument objects into their plain fields and returning that object's result unchanged.
 * ForScripting's dispatcher calls these methods, and Module builds a new Backend whenever its
 * binding is replaced. Зарегистрировать only writes the exception to the log.
 */
using System;

namespace valvinia.mod.welrinix {
	public interface IBackend : valvinia.wbi.ForScripting.IРегистратор_исключений {
		void document_save(Args_document post_data);
		torlavan.models.manager.ManagerInfo GetManagerInfo(Args_ИНН agrs);
        torlavan.models.procedure.ProcedureInfo GetProcedureInfo(Args_Должник agrs);
        torlavan.models.certificate.CertificateInfo GetSigningCerts(Args_ИгнорВалидации args);
        torlavan.models.dosign.SignatureResult DoSigning(Args_FileInfo post_data);
        void ShowCertificate(Args_Thumbprint args_Thumbprint);
		void OpenLink(Args_OpenLink args_OpenLink);
	}
	
	public class Backend : IBackend, valvinia.wbi.ForScripting.IРегистратор_исключений {
		
		static log4net.ILog log = log4net.LogManager.GetLogger(typeof(Backend));
		
		bind_gartaro.IМетоды m_external_methods;
		/// <summary>
		/// With this constructor m_external_methods stays null, so any forwarding method called on
		/// such an instance throws NullReferenceException.
		/// </summary>
		public Backend() {
		}
		public Backend(bind_gartaro.IМетоды external_methods) {
			m_external_methods = external_methods;
		}

		public void document_save(Args_document post_data) {
			m_external_methods.на_генерацию_документа(post_data.document);
		}

		public torlavan.models.manager.ManagerInfo GetManagerInfo(Args_ИНН agrs) {
			return m_external_methods.GetManagerInfo(agrs.ИНН);
		}

        public torlavan.models.certificate.CertificateInfo GetSigningCerts( Args_ИгнорВалидации args) {
            return m_external_methods.GetSigningCerts( args.ИгнорироватьВалидацию );
        }

        public torlavan.models.procedure.ProcedureInfo GetProcedureInfo(Args_Должник agrs) {
			// The arguments are passed as ИНН, Огрн, Снилс, which is not the order the fields are
			// declared in Args_Должник.
			return m_external_methods.GetProcedureInfo(agrs.ИНН, agrs.Огрн, agrs.Снилс);
		}

		public void OpenLink(Args_OpenLink args_OpenLink) {
			m_external_methods.OpenLink(args_OpenLink.url);
		}

        /// <summary>
        /// This is the registrar that ForScripting hands to Регистрируя_Exception. It logs the
        /// exception at error level with its stack trace.
        /// </summary>
        public void Зарегистрировать(Exception ex) {
            log.Error("Uncatched exception", ex);
        }

        public torlavan.models.dosign.SignatureResult DoSigning(Args_FileInfo post_data) {
			return m_external_methods.DoSigning(post_data.fileInfo);
		}

        /// <summary>
        /// This is an explicit interface implementation, so it can only be reached through an
        /// IBackend reference, as the dispatcher does.
        /// </summary>
        void IBackend.ShowCertificate(Args_Thumbprint args_Thumbprint) {
			m_external_methods.ShowCertificate(args_Thumbprint.thumbprint);
        }
    }
}
