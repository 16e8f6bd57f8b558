/*
 * Wraps the current user's personal certificate store, which is opened at construction and closed
 * by Dispose. It exposes the store two ways: a lazy listing of certificate summaries, and a
 * Windows dialog for the certificates that match a serial number. One flag set in the constructor
 * drives both: it is passed as the validOnly argument of collection Find, and in the listing it
 * also drops certificates that have no private key. Don't dispose the store until any listing
 * enumeration has finished, because the enumeration reads the store only as it is iterated.
 */
using System;
using System.Collections.Generic;
using System.Security.Cryptography.X509Certificates;

namespace App.Shared
{
    class CertificateStore : IDisposable
    {
        private readonly bool _withPrivateKeys;

        private readonly X509Store _store;

        public CertificateStore(bool withPrivateKeys = true)
        {
            _withPrivateKeys = withPrivateKeys;

            _store = new X509Store();
            // OpenExistingOnly makes Open fail, rather than create the store, if the store does
            // not exist.
            _store.Open(OpenFlags.OpenExistingOnly);
        }

        /// <summary>
        /// Открыть форму сертификата через API Windows.
        /// </summary>
        /// <param name="serialNumber">Серийный номер.</param>
        /// <param name="hwndOwner">Дескриптор окна, которое будет родителем для диалогового окна.</param>
        public void ShowCertificate(string serialNumber, IntPtr hwndOwner)
        {
            var certificateCollection = _store.Certificates.Find(X509FindType.FindBySerialNumber, serialNumber, _withPrivateKeys);

            var enumerator = certificateCollection.GetEnumerator();

            while (enumerator.MoveNext())
            {
                X509Certificate2UI.DisplayCertificate(enumerator.Current, hwndOwner);
            }
        }

        /// <summary>
        /// Возвращает список существующих сертифкатов.
        /// </summary>
        /// <value>Список сертификатов.</value>
        public IEnumerable<CertificateInfo2> Certificates
        {
            get
            {
                var certificateCollection = _store.Certificates;

                if (_withPrivateKeys)
                {
                    certificateCollection = certificateCollection.Find(X509FindType.FindByTimeValid, DateTime.Now, _withPrivateKeys);
                }

                var enumerator = certificateCollection.GetEnumerator();

                while (enumerator.MoveNext())
                {
                    var certificate = enumerator.Current;

                    if (_withPrivateKeys && !certificate.HasPrivateKey)
                    {
                        continue;
                    }

                    yield return new CertificateInfo2(certificate);
                }
            }
        }

        public void Dispose()
        {
            _store.Dispose();
        }
    }
}
