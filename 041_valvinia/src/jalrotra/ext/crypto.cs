/*
 * Signing, verification and hashing helpers built on CMS/PKCS#7 (SignedCms), the Windows CryptoAPI
 * reached through WinApi, and the CAdES library. Signing starts at sign(data, thumbprint), where a
 * setting picks plain BES (SignedCms with a signing-time attribute), CAdES-BES or CAdES-XLT1, the
 * last using time-stamp servers from GetTSPList. Every path resolves the certificate through
 * find_cert_to_sign. On the reading side a signature is decoded, required to have exactly one
 * signer, and queried for signer name and signing time, with find_attr locating attributes by OID.
 * Name and INN come from the certificate subject through regular expressions, and the hash helpers
 * return raw bytes or lowercase hex.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Pkcs;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using CAdES;

namespace jalrotra.ext
{
    public class crypto
    {
        /// <summary>
        /// Tried in this order and the first match wins, so a subject holding both ИНН= and INNFL=
        /// yields the ИНН value; each pattern captures everything up to the next comma.
        /// </summary>
        private static readonly string[] s_inn_masks = new[]
            {
                "ИНН=([^,]+)",
                "INN=([^,]+)",
                "INNFL=([^,]+)",
                "1.2.643.3.131.1=([^,]+)"
            };

        /// <summary>
        /// Takes the CN from the subject: a CN of exactly three space-separated words is shortened
        /// to the first word plus initials, e.g. "A Bc Cd" becomes "A B.C.", any other CN is
        /// returned trimmed, and a subject without CN gives "—".
        /// </summary>
        public static string подписант(X509Certificate cert)
        {
            var m = Regex.Match(cert.Subject, "CN=([^,]+)");
            if (!m.Success)
            {
                return "—";
            }

            var name = m.Groups[1].Value.Trim();
            // Splitting on single spaces keeps empty entries, so a double space changes the word
            // count and the name is returned unshortened.
            var fio = name.Split(' ');
            return (fio.Length == 3) ? $"{fio[0]} {fio[1][0]}.{fio[2][0]}." : name;
        }
        /// <summary>
        /// Example: subject "CN=X, INN=0123, O=Y" gives "0123"; when no pattern matches the result
        /// is "—", never null.
        /// </summary>
        public static string ИНН_подписанта(X509Certificate cert)
        {
            var subject = cert.Subject;

            foreach (var mask in s_inn_masks)
            {
                var m = Regex.Match(subject, mask);
                if (m.Success)
                    return m.Groups[1].Value.Trim();   // ← возвращаем ПЕРВЫЙ найденный ИНН
            }

            return "—";
        }

        /// <summary>
        /// Возвращает имя сертификата подписанта
        /// </summary>
        public static string подписант(byte[] signature)
        {
            // извлекаем время и имя подписанта
            var cms = new SignedCms();
            // Decoded without any signature check; only the first signer's certificate is read.
            cms.Decode(signature);
            // The cast selects the X509Certificate overload above.
            return подписант( (X509Certificate)cms.SignerInfos[0].Certificate );
        }
        /// <summary>
        /// Проверяет предоставленную подпись и извлекает время и имя подписанта
        /// </summary>
        /// <param name="signature"></param>
        /// <param name="время_подписания"></param>
        /// <param name="oподписант"></param>
        public static void получить_время_и_подписанта(byte[] signature, out DateTime время_подписания, out string oподписант)
        {
            // извлекаем время и имя подписанта
            var cms = new SignedCms();
            // Decode alone does not verify the signature, so the returned time and name say
            // nothing about validity.
            cms.Decode(signature);
            // Exactly one signer is required; zero or several signers throw with the count in the
            // message.
            if(1 != cms.SignerInfos.Count)
            {
                throw new Exception(string.Format("found {0} signers", cms.SignerInfos.Count));
            }
            var sinfo = cms.SignerInfos[0];
            // .Value throws InvalidOperationException when neither signing-time source is present.
            время_подписания = crypto.время_подписания(sinfo).Value;
            oподписант = подписант(sinfo.Certificate);
        }

        /// <summary>
        /// Проверяет Cades Bes/Xls1 подпись, возвращает SignerInfo из подписи, если подпись верна, иначе бросает исключение
        /// </summary>
        /// <param name="originalData"></param>
        /// <param name="signature"></param>
        /// <param name="mock"></param>
        /// <returns></returns>

        public static SignerInfo проверить_1_подпись(byte[] originalData, byte[] signature, bool mock = false)
        {
            // Detached mode: originalData supplies the content, so the signature must have been
            // made over exactly these bytes.
            SignedCms cms = new SignedCms(new ContentInfo(originalData), true);
            cms.Decode(signature);
            if(mock == false)
            {
                // verifySignatureOnly = true checks the cryptographic signature but not the
                // certificate chain or revocation; with mock set, verification is skipped and the
                // blob is only parsed.
                cms.CheckSignature(true);
            }
            // The count check runs after verification, so a blob with several signers is verified
            // first and then rejected.
            if(1 != cms.SignerInfos.Count)
            {
                throw new Exception(string.Format("found {0} signers", cms.SignerInfos.Count));
            }
            return cms.SignerInfos[0];
        }
        /// <summary>
        /// Извлекает время подписания подписи (CAdES BES / XLT1)
        /// </summary>
        /// <param name="signature"></param>
        /// <returns></returns>
        public static DateTime? время_подписания(byte[] signature)
        {
            // Decoded without content, which is enough to read the signer attributes.
            var cms = new SignedCms();
            cms.Decode(signature);
            if(1 != cms.SignerInfos.Count)
            {
                throw new Exception(string.Format("found {0} signers", cms.SignerInfos.Count));
            }
            return время_подписания(cms.SignerInfos[0]);
        }
        /// <summary>
        /// Извлекает время подписания из подписи (CAdES BES / XLT1)
        /// </summary>
        /// <param name="sinfo"></param>
        /// <returns></returns>
        public static DateTime? время_подписания(SignerInfo sinfo)
        {
            // извлекаем время подписания
            var attr = find_attr(sinfo.SignedAttributes, "1.2.840.113549.1.9.5");
            // The signed signing-time attribute is preferred; the first Pkcs9SigningTime value
            // found is returned.
            if (attr != null)
            {
                foreach (var dataobj in attr.Values)
                {
                    if (dataobj is Pkcs9SigningTime time)
                    {
                        return time.SigningTime;
                    }
                }
            }

            // легаси время подписания
            attr = find_attr(sinfo.UnsignedAttributes, "1.2.840.113549.1.9.16.2.14");
            // Fallback: each value of the unsigned signature-time-stamp attribute is itself a CMS
            // message whose content is parsed as ASN.1 and scanned, top-level children only, for
            // the first GeneralizedTime.
            if (attr != null)
            {
                foreach (var dataobj in attr.Values)
                {
                    var raw = dataobj.RawData;
                    var cms = new SignedCms();
                    // A value that is not valid CMS makes Decode throw instead of moving on to the
                    // next value.
                    cms.Decode(raw);

                    var tag = fASN1.NET.Asn1Serializer.Deserialize(cms.ContentInfo.Content);
                    var str = fASN1.NET.Asn1Serializer.TagToString(tag);
                    foreach (var subtag in tag.Children)
                    {
                        if (subtag is fASN1.NET.Tags.GeneralizedTime gt)
                        {
                            var s = Encoding.ASCII.GetString(gt.Content);
                            // The content must be exactly 14 digits followed by a literal Z; the
                            // digits are taken as written, with no time-zone adjustment.
                            return DateTime.ParseExact(s, "yyyyMMddHHmmssZ", CultureInfo.InvariantCulture);
                        }
                    }
                }
            }

            // null when neither attribute yields a time.
            return null;
        }
        /// <summary>
        /// Prefers the system's friendly name and otherwise falls back to fixed labels for CAdES
        /// attribute OIDs the system may leave unnamed; any other OID gives "неизвестно".
        /// </summary>
        public static string safe_friendly_name(Oid oid)
        {
            if (!string.IsNullOrEmpty(oid.FriendlyName))
            {
                return oid.FriendlyName;
            }

            switch (oid.Value)
            {
                case "1.2.840.113549.1.9.52":
                    return "algorithm protection attribute";
                case "1.2.840.113549.1.9.16.2.47":
                    return "aa-signingCertificateV2";
                case "1.2.840.113549.1.9.16.2.22":
                    return "CompleteRevocationRefs";
                case "1.2.840.113549.1.9.16.2.21":
                    return "complete-certificate-references";
                case "1.2.840.113549.1.9.16.2.24":
                    return "revocation-values";
                case "1.2.840.113549.1.9.16.2.25":
                    return "id-aa-ets-escTimeStamp";
                case "1.2.840.113549.1.9.16.2.23":
                    return "certificate-values";
                case "1.2.840.113549.1.9.16.2.14":
                    return "signature-time-stamp";
                case "1.2.840.113549.1.9.16.2.12":
                    return "Signing Certificate";
                default:
                    return "неизвестно";
            }
        }
        
        /// <summary>
        /// Ищет атрибут с заданным идентификатором в коллекции
        /// </summary>
        /// <param name="attributes"></param>
        /// <param name="oid"></param>
        /// <returns></returns>
        public static CryptographicAttributeObject find_attr(CryptographicAttributeObjectCollection attributes, string oid)
        {
            // Linear scan returning the first attribute whose OID string equals oid exactly, or
            // null when none does.
            foreach (CryptographicAttributeObject attr in attributes)
            {
                if (oid == attr.Oid.Value)
                {
                    return attr;
                }
            }
            return null;
        }

        public const string CRYPTOPRO_NOT_INSTALLED = "КриптоПро CSP не установлен или недоступен. Установите КриптоПро CSP и повторите операцию.";
        /// <summary>
        /// Values accepted by the sign-type setting; sign compares them after ToUpper.
        /// </summary>
        public const string SIGN_CB_CADES_BES = "CB_CADES_BES";
        public const string SIGN_CB_CADES_XLT1 = "CB_CADES_XLT1";
        public const string SIGN_BES = "BES";
        /// <summary>
        /// Probes for the GOST 2012-256 provider type by opening a key-less verify context: failure
        /// for any reason reads as not installed, and on success the context is released straight
        /// away.
        /// </summary>
        public static bool cryptopro_installed()
        {
            IntPtr hProv = IntPtr.Zero;

            if (!WinApi.CryptAcquireContext(
                ref hProv,
                null,
                null,
                80, // PROV_GOST_2012_256
                unchecked((int)0xF0000000)  // CRYPT_VERIFYCONTEXT
                ))
            {
                return false;
            }

            WinApi.CryptReleaseContext(hProv, 0);

            return true;
        }

        public static void check_cryptopro()
        {
            // Turns a failed probe into an exception carrying the not-installed message above.
            if(false == cryptopro_installed())
            {
                throw new Exception(CRYPTOPRO_NOT_INSTALLED);
            }
        }

        /// <summary>
        /// Streams the file through SHA-256; the result is 64 lowercase hex characters without
        /// separators.
        /// </summary>
        public static string hash_sha256(string filePath)
        {
            using var sha256 = SHA256.Create();
            using var stream = File.OpenRead(filePath);

            return BitConverter
                 .ToString(sha256.ComputeHash(stream))
                    .Replace("-", "")
                    .ToLowerInvariant();
        }
        public static string hash_sha256(byte[] data)
        {
            // BitConverter gives "AB-01-..." and the Replace and lowercasing turn it into
            // "ab01...", the same format as the file overload.
            return BitConverter.ToString(SHA256.Create().ComputeHash(data)).Replace("-", "").ToLowerInvariant();
        }
        /// <summary>
        /// Hashes with GOST R 34.11-2012 256-bit through CryptoAPI and returns the 32 raw bytes.
        /// The calls must run in order: acquire context, create hash, hash data, read the value.
        /// Each failure releases the handles already acquired before throwing.
        /// </summary>
        public static byte[] hash_gost(byte[] data)
        {
            int PROV_GOST_2012_256 = 80;
            uint CALG_GR3411_2012_256 = 32801;

            IntPtr hProv = IntPtr.Zero;
            // The same verify-only context as cryptopro_installed; hashing needs no key container.
            if (!WinApi.CryptAcquireContext(ref hProv, null, null, PROV_GOST_2012_256, unchecked((int)0xF0000000)))
            {
                throw new Exception("CryptAcquireContext failed");
            }

            IntPtr hHash = IntPtr.Zero;
            if (!WinApi.CryptCreateHash(hProv, CALG_GR3411_2012_256, IntPtr.Zero, 0, ref hHash))
            {
                WinApi.CryptReleaseContext(hProv, 0);
                throw new Exception("CryptCreateHash failed");
            }

            if (!WinApi.CryptHashData(hHash, data, data.Length, 0))
            {
                WinApi.CryptDestroyHash(hHash);
                WinApi.CryptReleaseContext(hProv, 0);
                throw new Exception("CryptHashData failed");
            }

            // Получаем хэш
            uint hashSize = 32; // для 256 бит
            // The buffer is sized for the 256-bit digest; hashSize goes by reference and receives
            // the length actually written.
            byte[] hash = new byte[hashSize];
            if (!WinApi.CryptGetHashParam(hHash, 2 /*dvHashVal*/, hash, ref hashSize, 0))
            {
                WinApi.CryptDestroyHash(hHash);
                WinApi.CryptReleaseContext(hProv, 0);
                throw new Exception("CryptGetHashParam failed");
            }


            // Очищаем
            if (hHash != IntPtr.Zero)
            {
                // Handles are released in reverse order of creation, the hash before its provider
                // context.
                WinApi.CryptDestroyHash(hHash);
            }
            if (hProv != IntPtr.Zero)
            {
                WinApi.CryptReleaseContext(hProv, 0);
            }

            return hash;
        }
        /// <summary>
        /// Returns the raw 16-byte MD5 digest, not hex.
        /// </summary>
        public static byte[] hash_md5(byte[] data)
        {
            using (var md5 = System.Security.Cryptography.MD5.Create())
            {
                return md5.ComputeHash(data);
            }
        }
        /// <summary>
        /// Example: {0x0A, 0xFF} gives "0aff"; an empty array gives an empty string.
        /// </summary>
        public static string hex(byte[] data)
        {
            var sb = new StringBuilder();

            for (int i = 0; i < data.Length; i++)
            {
                sb.Append(data[i].ToString("x2"));  // обязательно lowercase
            }

            return sb.ToString();
        }
        /// <summary>
        /// Подписывает данные, используя предоставленный сертификат
        /// </summary>
        /// <param name="data"></param>
        /// <param name="cert"></param>
        /// <param name="asignature_time"></param>
        /// <returns></returns>
        public static byte[] sign(byte[] data, X509Certificate2 cert, DateTime? asignature_time = null)
        {
            // RSA keys may be moved onto an AES-capable provider first; other key types pass
            // through unchanged.
            var crt = FixRsaProvider(cert);
            var signature_time = asignature_time ?? DateTime.Now;

            // detached = true makes Encode emit the signature without the data, so verifying it
            // later needs the original bytes.
            var cms = new SignedCms(new ContentInfo(data), true);

            // IssuerAndSerialNumber identifies the signer in the SignerInfo by issuer name plus
            // serial number.
            CmsSigner signer = new CmsSigner(
                SubjectIdentifierType.IssuerAndSerialNumber,
                crt
                );

            // The time goes in as a signed attribute, so it is covered by the signature;
            // время_подписания reads it back from here.
            signer.SignedAttributes.Add(new Pkcs9SigningTime(signature_time));
            
            // подписываем
            cms.ComputeSignature(signer);
            
            // извлекаем сообщение для подписи
            return cms.Encode();
        }
        /// <summary>
        /// Подписывает
        /// BES или CB_CadesBES/CB_CadesXLT1 формат (зависит от настроек)
        /// </summary>
        /// <param name="data"></param>
        /// <param name="thumbprint"></param>
        /// <param name="asignature_time"></param>
        /// <returns></returns>
        public static byte[] sign(byte[] data, string thumbprint, DateTime? asignature_time = null)
        {
            // An empty or missing setting means BES; ToUpper makes the match case-insensitive, and
            // any unrecognised value also falls to the BES default.
            string sign_type = valvinia.LocalConfigurationManager.AppSettings["valvinia.mod.evrono.sign.type"];
            sign_type = string.IsNullOrEmpty(sign_type) ? SIGN_BES : sign_type.ToUpper();
            switch (sign_type)
            {
                case SIGN_CB_CADES_XLT1:
                    // Only the BES branch passes asignature_time on; the two CAdES branches
                    // receive just data and thumbprint.
                    return sign_CB_CADES_XLT1(data, thumbprint);
                case SIGN_CB_CADES_BES:
                    return sign_CB_CADES_BES(data, thumbprint);
                case SIGN_BES:
                default:
                    return sign_BES(data, thumbprint, asignature_time);
            }

        }
        /// <summary>
        /// Подписывает BES
        /// </summary>
        /// <param name="data"></param>
        /// <param name="thumbprint"></param>
        /// <param name="asignature_time"></param>
        /// <returns></returns>
        /// <exception cref="Exception"></exception>
        public static byte[] sign_BES(byte[] data, string thumbprint, DateTime? asignature_time = null)
        {
            // null means no certificate passed find_cert_to_sign's checks: private key, matching
            // thumbprint, not expired.
            X509Certificate2 usercert = find_cert_to_sign(thumbprint);
            if (null == usercert)
            {
                throw new Exception("Не удаётся найти сертификат для подписания с отпечатком " + thumbprint);
            }
            return sign(data, usercert, asignature_time);
        }
        /// <summary>
        /// Подписывает
        /// CAdES-Bes (формат CompleteBaseline)
        /// </summary>
        /// <param name="data"></param>
        /// <param name="thumbprint"></param>
        /// <param name="asignature_time"></param>
        /// <returns></returns>
        public static byte[] sign_CB_CADES_BES(byte[] data, string thumbprint, DateTime? asignature_time = null)
        {
            try
            {
                var provider = new CAdES.CryptoProGostProvider();

                // null in place of a time-stamp server list, since CAdES-BES carries no
                // time-stamp.
                var signer = new CAdES.CadesSigner(provider, null);

                X509Certificate2 usercert = find_cert_to_sign(thumbprint);
                if (null == usercert)
                {
                    throw new Exception("Не удаётся найти сертификат для подписания с отпечатком " + thumbprint);
                }
                return signer.Sign(data, usercert, CAdES.CadesType.CadesBes);
            }
            catch 
            {
                throw;
            }
        }
        /// <summary>
        /// Подписывает
        /// CAdES-Xlt1 (формат CompleteBaselineLTA)
        /// </summary>
        /// <param name="data"></param>
        /// <param name="thumbprint"></param>
        /// <param name="asignature_time"></param>
        /// <returns></returns>
        public static byte[] sign_CB_CADES_XLT1(byte[] data, string thumbprint, DateTime? asignature_time = null)
        {
            try
            {
                var provider = new CAdES.CryptoProGostProvider();
                // The server list comes from the xlt1.tspurl setting and falls back to the
                // built-in defaults through GetTSPList.
                string[] tsp_list = crypto.GetTSPList(valvinia.LocalConfigurationManager.AppSettings["valvinia.mod.evrono.sign.xlt1.tspurl"]);

                var signer = new CAdES.CadesSigner(provider, tsp_list);

                X509Certificate2 usercert = find_cert_to_sign(thumbprint);
                if (null == usercert)
                {
                    throw new Exception("Не удаётся найти сертификат для подписания с отпечатком "+ thumbprint );
                }
                // The time-stamp servers are handed to the CAdES signer, which produces the
                // CAdES-XLT1 form.
                return signer.Sign(data, usercert, CAdES.CadesType.CadesXlt1);
            }
            catch 
            {
                throw;
            }
        }

        public static string[] GetTSPList(string tsp)
        {
            string[] default_tsp_list = new [] { "http://pki.tax.gov.ru/tsp/tsp.srf"
                    , "http://qs.cryptopro.ru/tsp/tsp.srf"
                    , "http://pki.sertum-pro.ru/tsp2012/tsp.srf"

                    };

            if (string.IsNullOrWhiteSpace(tsp))
            {
                return default_tsp_list;
            }

            var tsp_list = tsp.Split(new[] { ';', ',', '|' }).ToList();


            List<string> result = new List<string>();
            if (tsp_list.Count == 0)
            {
                return default_tsp_list;
            }

            foreach (var url in tsp_list)
            {
                var ret = url.Trim();
                if (ret.StartsWith("http://", StringComparison.OrdinalIgnoreCase)
                    || ret.StartsWith("https://", StringComparison.OrdinalIgnoreCase)
                    )
                {
                    result.Add(ret);
                }
            }
            if (result.Count <= 0)
            {
                return default_tsp_list;
            }
            return result.ToArray();

        }


        /// <summary>
        /// A certificate qualifies only with a private key, a thumbprint equal ignoring case, and
        /// NotAfter later than now; spaces are not stripped from the thumbprint, the first
        /// qualifying certificate in store order wins, and null means none qualified.
        /// </summary>
        public static X509Certificate2 find_cert_to_sign(string thumbprint)
        {
            return  certificates.GetPersonalCertificates(StoreName.My, StoreLocation.CurrentUser, (cert) => {
                                    return cert.HasPrivateKey
                                        && String.Equals(thumbprint, cert.Thumbprint, StringComparison.OrdinalIgnoreCase)
                                        && cert.NotAfter > DateTime.Now;
                                    }).FirstOrDefault();

        }
        /// <summary>
        /// For an RSA key held by a CryptoServiceProvider of another type, copies the private key
        /// into a new PROV_RSA_AES container and returns a fresh certificate object carrying it; in
        /// every other case the input certificate is returned as is.
        /// </summary>
        public static X509Certificate2 FixRsaProvider(X509Certificate2 cert)
        {
            // исправляем ошибку mscore на коре в энвайронментах без CryptoApi для rsa
            if (cert.PublicKey.Oid.Value != "1.2.840.113549.1.1.1") // RSA detection
                return cert;

            var rsa = cert.PrivateKey as RSACryptoServiceProvider;
            if (rsa == null)
                return cert;

            if (rsa.CspKeyContainerInfo.ProviderType == 24 /* PROV_RSA_AES */) // already using the right one
                return cert;

            // ExportParameters(true) needs an exportable private key and throws otherwise.
            var rsaParams = rsa.ExportParameters(true);
            // A new GUID container name on each call keeps the copied key out of any existing
            // container.
            var newRsa = new RSACryptoServiceProvider(new CspParameters
            {
                ProviderType = 24, // PROV_RSA_AES,
                KeyContainerName = Guid.NewGuid().ToString()
            });
            newRsa.ImportParameters(rsaParams);


            // The new certificate is built from the same DER bytes, so the original object keeps
            // its own key binding.
            return new X509Certificate2(cert.RawData) { PrivateKey = newRsa };
        }

    }
}
