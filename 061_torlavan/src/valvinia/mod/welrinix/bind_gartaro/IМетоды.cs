/*
 * Contract for manager and procedure lookups, listing signing certificates, signing a file,
 * showing a certificate, generating a document and opening a link; because it is IDisposable,
 * callers should dispose each implementation.
 */
using torlavan.models.certificate;
using torlavan.models.documents;
using torlavan.models.dosign;
using torlavan.models.manager;
using torlavan.models.procedure;
using valvinia.mod.bind_gartaro;
using System;

namespace valvinia.mod.welrinix.bind_gartaro
{
    public interface IМетоды : IГенератор_документов, IDisposable
    {
        ManagerInfo GetManagerInfo(string managerInn);

        ProcedureInfo GetProcedureInfo(string debtorInn, string deptorOgrn, string deptorSnils);

        CertificateInfo GetSigningCerts(bool ignoreValidation);

        SignatureResult DoSigning(FileInfo fileInfo);

        void ShowCertificate(string thumbprint);
        void на_генерацию_документа(DocumentInfo document);
        void OpenLink(string url);
    }
}
