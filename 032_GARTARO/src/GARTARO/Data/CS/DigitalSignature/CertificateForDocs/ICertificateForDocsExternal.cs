/*
 * Declares two interfaces for the certificate-for-documents window. ICertificateForDocsExternal
 * holds the view and the current certificate number, and offers content retrieval, opening a
 * folder or certificate info, saving and closing. IFormCertificateForDocs exposes only the
 * window's DialogResult.
 */
using System.Windows.Forms;

namespace GARTARO.Data.CS.DigitalSignature.CertificateForDocs
{
    public interface ICertificateForDocsExternal
    {
        #region Свойства

        IFormCertificateForDocs View { get; set; }
        /// <summary>
        /// Номер квалифицированного цифрового сертификата (для дальнейшей
        /// проверки валидности сертификата), которым осуществлено подписание документа/сообщения/др.
        /// </summary>
        string CurrentCertNumber { get; set; }

        #endregion

        #region Методы

        string GetContent();

        void OpenFolder(string folderPath);

        void OpenCertificateInfo(string certName);

        void Save(string data);
        void Close();

        #endregion
    }

    public interface IFormCertificateForDocs
    {
        DialogResult DialogResult { get; set; }
    }
}
