/*
 * Reads certificates from the current user's personal X.509 store and turns them into lookups, a
 * certificate dialog and a sorted list of CertSelect rows. GetPersonalCertificates enumerates the
 * store and applies an optional predicate, and the other lookups open the same store read-only on
 * each call. GetCertificatesList runs every certificate through a validity check and fills flags
 * and Russian labels for display. By default that check requires a private key, a current validity
 * window and a signature OID under 1.2.643. INN extraction is handed to crypto.ИНН_подписанта.
 */
using System;
using System.Collections.Generic;
using System.Security.Cryptography.X509Certificates;
using System.Linq;
using System.Security.Cryptography;
using System.Security.Cryptography.Pkcs;


namespace jalrotra.ext
{

    public class certificates
    {

        /// <summary>
        /// Returns every certificate in the given store for which the predicate holds, and a null
        /// predicate keeps all of them; the defaults select the current user's personal store,
        /// which the other lookups here also use.
        /// </summary>
        public static IList<X509Certificate2> GetPersonalCertificates(
            StoreName sname = StoreName.My,
            StoreLocation location = StoreLocation.CurrentUser, 
            Func<X509Certificate2, bool> where = null
        )
        {

            using (var store = new X509Store(sname, location))
            {
                IList<X509Certificate2> result = new List<X509Certificate2>();
                // ReadOnly is enough because the store is only enumerated; nothing is added or
                // removed.
                store.Open(OpenFlags.ReadOnly);

                var certEnumerator = store.Certificates.GetEnumerator();
                while (certEnumerator.MoveNext())
                {
                    var cert = certEnumerator.Current;
                    if (where == null || where(cert))
                    {
                        result.Add(cert);
                    }
                }

                return result;
            }

        }


        public static void ShowCertificateByThumbprint(string thumbprint, IntPtr Handle)
        {
            // Thumbprints copied from certificate dialogs often contain spaces and lowercase hex,
            // so "ab 12 cd" becomes "AB12CD" before the search.
            thumbprint = thumbprint.Replace(" ", "").ToUpper();

            using (var store = new X509Store(StoreName.My, StoreLocation.CurrentUser))
            {

                store.Open(OpenFlags.ReadOnly);


                // validOnly is false, so expired or untrusted certificates are still found and
                // shown.
                var certList = store.Certificates
                                    .Find(X509FindType.FindByThumbprint, thumbprint, false);

                // When nothing matches, the method returns quietly without showing any dialog.
                if (certList.Count > 0)
                {
                    // Handle is the owner window of the dialog; only the first match is shown.
                    X509Certificate2UI.DisplayCertificate(certList[0], Handle);
                }
            }
        }
        /// <summary>
        /// True only when the certificate has a private key and the current local time lies within
        /// NotBefore..NotAfter, both ends inclusive.
        /// </summary>
        public static bool check_pk_time(X509Certificate2 cert)
        {
            return
                cert.HasPrivateKey
                && DateTime.Now >= cert.NotBefore
                && DateTime.Now <= cert.NotAfter;
        }

        public static bool check_gost(X509Certificate2 cert)
        {
            // Compares the signature algorithm OID by prefix, so any OID under 1.2.643 counts; a
            // missing SignatureAlgorithm yields false.
            return cert.SignatureAlgorithm?.Value.StartsWith("1.2.643") ?? false;
        }
        public static bool check_pk_time_gost(X509Certificate2 cert)
        {
            return check_pk_time(cert) && check_gost(cert);
        }
        /// <summary>
        /// Builds one row per personal certificate, including invalid ones, which are kept and
        /// marked IsBad rather than dropped; a null check falls back to check_pk_time_gost.
        /// </summary>
        public static List<CertSelect> GetCertificatesList(Func<X509Certificate2, bool> check_is_valid = null)
        {
            List<CertSelect> result = new List<CertSelect>();

            var certs = certificates.GetPersonalCertificates(StoreName.My, StoreLocation.CurrentUser);

            if(check_is_valid == null)
            {
                check_is_valid = check_pk_time_gost;
            }
            foreach (var cert in certs)
            {
                // cert_valid only sets IsBad; the separate flags below are computed independently
                // so the list can show which condition failed.
                var cert_valid = check_is_valid(cert);

                {
                    var keyExists = cert.HasPrivateKey ? "Есть" : "Отсутствует";
                    var notBeforeValid = DateTime.Now >= cert.NotBefore;
                    var notAfterValid = DateTime.Now <= cert.NotAfter;
                    var springsgost = cert.SignatureAlgorithm?.Value.StartsWith("1.2.643") ?? false;
                    // Only the two OIDs below get a GOST label; any other value falls to the
                    // default branch, which appends the OID's friendly name or "Неизвестный
                    // алгоритм" when the system has none.
                    var text_sig =
                        cert.SignatureAlgorithm?.Value switch
                        {
                            "1.2.643.7.1.1.3.2" => "ГОСТ Р 34.10-2012/34.11-2012 256 бит",
                            "1.2.643.7.1.1.3.3" => "ГОСТ Р 34.10-2012/34.11-2012 512 бит",
                            _ => "Не ГОСТ - "
                                + (new Oid(cert.SignatureAlgorithm?.Value).FriendlyName ?? "Неизвестный алгоритм")
                        };

                    // Name is the subject's simple name and Issue the issuer's, selected by the
                    // second GetNameInfo argument.
                    CertSelect cs = new CertSelect
                    {
                        Name = cert.GetNameInfo(X509NameType.SimpleName, false),
                        Issue = cert.GetNameInfo(X509NameType.SimpleName, true),
                        Inn = crypto.ИНН_подписанта(cert),
                        Thumbprint = cert.Thumbprint,
                        SN = cert.SerialNumber,
                        Gost = text_sig,
                        GostFlag = springsgost,
                        Key = keyExists,
                        KeyFlag = (cert.HasPrivateKey == true),
                        TimeFrom = cert.NotBefore,
                        TimeFromFlag = notBeforeValid,
                        TimeTill = cert.NotAfter,
                        TimeTillFlag = notAfterValid,
                        DateDayTill = GetTimeTill(cert),
                        IsBad = !cert_valid
                    };
                    result.Add(cs);
                }
            }


            // Сортируем так, чтобы валидные были сверху и отсортированные по возрастанию срока действия
            return result
                    .OrderBy(c => c.IsBad)
                    .ThenBy(c => c.TimeTill)
                    .ToList();
        }
        /// <summary>
        /// TimeSpan.Days truncates the fractional day: 3 days 20 hours left gives 3 and the text
        /// "dd.MM.yyyy, осталось 3 дн.", while less than one full day remaining gives 0 and
        /// "Истекает сегодня".
        /// </summary>
        private static string GetTimeTill(X509Certificate2 cert)
        {
            var daysLeft = (cert.NotAfter - DateTime.Now).Days;

            if (daysLeft < 0)
                return "Истёк";
            if (daysLeft == 0)
                return "Истекает сегодня";

            return $"{cert.NotAfter:dd.MM.yyyy}, осталось {daysLeft} дн.";
        }


        /// <summary>
        /// Searches with the thumbprint exactly as given, without removing spaces; returns null
        /// when no certificate matches, and "—" when one matches but its subject has no recognised
        /// INN.
        /// </summary>
        public static string GetInnByThumbprint(string thumbprint)
        {
            using (var store = new X509Store(StoreName.My, StoreLocation.CurrentUser))
            {
                store.Open(OpenFlags.ReadOnly);

                var cert = store.Certificates
                              .Find(X509FindType.FindByThumbprint, thumbprint, false)
                              .OfType<X509Certificate2>()
                              .FirstOrDefault();

                return cert == null ? null : crypto.ИНН_подписанта(cert);
            }
        }


        /// <summary>
        /// Exports only the public certificate in DER form, with no private key, as Base64, and
        /// throws when the thumbprint is not in the personal store.
        /// </summary>
        public static string GetBase64CertificateByThumbprint(string thumbprint)
        {
            var store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
            store.Open(OpenFlags.ReadOnly);

            var cert = store.Certificates
                          .Find(X509FindType.FindByThumbprint, thumbprint, false)
                          .OfType<X509Certificate2>()
                          .FirstOrDefault();

            if (cert == null)
                throw new Exception("Сертификат не найден");

            return Convert.ToBase64String(cert.Export(X509ContentType.Cert));
        }
    }

}
