/*
 * Checks one certificate's revocation status over OCSP. It reads responder URLs from the Authority
 * Information Access extension, builds a request for the certificate, and posts it to each URL in
 * turn until one answers "good". A revoked status aborts at once with CryptographicException, and
 * other failures move on to the next URL. The accepted raw response is returned, and any
 * certificates it embeds are added to the context.
 */
using System;
using System.Collections.Generic;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using Org.BouncyCastle.Asn1;
using Org.BouncyCastle.Asn1.Ocsp;
using Org.BouncyCastle.Asn1.X509;
using Org.BouncyCastle.Math;
using Org.BouncyCastle.Ocsp;
using Org.BouncyCastle.X509;
using X509Certificate = Org.BouncyCastle.X509.X509Certificate;


namespace CAdES
{
    public static class OcspHelper
    {
        // Вспомогательный метод (нужен для CheckCertRevocationAndFillContext)
        public static bool HasOcspUrl(X509Certificate2 cert)
        {
            // True when the AIA extension yields at least one OCSP URL; a malformed extension
            // counts as none because GetOcspUrls swallows parse errors.
            return GetOcspUrls(new X509CertificateParser().ReadCertificate(cert.RawData)).Count > 0;
        }

        public static byte[] GetOcspResponse(X509Certificate2 cert, X509Certificate2 issuer, CadesContext ctx)
        {
            var bcCert = new X509CertificateParser().ReadCertificate(cert.RawData);
            var bcIssuer = new X509CertificateParser().ReadCertificate(issuer.RawData);

            var generator = new OcspReqGenerator();
            // The CertID is built from the fixed hash algorithm identifier given here, the issuer
            // certificate and the subject's serial number.
            var certId = new CertificateID(new AlgorithmIdentifier(new DerObjectIdentifier("1.2.643.7.1.1.2.2")),
                                           bcIssuer, bcCert.SerialNumber);
            generator.AddRequest(certId);
            byte[] requestData = generator.Generate().GetEncoded();

            // Получаем все доступные OCSP URL из сертификата
            var ocspUrls = GetOcspUrls(bcCert);
            if (ocspUrls.Count == 0)
                throw new InvalidOperationException("OCSP URL не найден в сертификате");

            // respRaw stays null until a response passes CheckStatus; lastException keeps only the
            // most recent failure, to attach as the inner exception if every URL fails.
            byte[] respRaw = null;
            Exception lastException = null;

            // Перебираем все OCSP URL до первого удачного ответа
            foreach (var ocspUrl in ocspUrls)
            {
                try
                {
                    // A timeout surfaces here as TimeoutException and an HTTP failure as
                    // HttpRequestException, and the generic catch below handles both.
                    byte[] raw = CadesHttpClient.Post(ocspUrl, requestData, "application/ocsp-request", CadesConfiguration.Timeouts.Ocsp);
                    
                    // Проверяем статус сертификата в ответе
                    // Если статус не "good" - выбросит исключение
                    CheckStatus(raw, bcCert.SerialNumber);
                    
                    // Если проверка прошла - выходим из цикла
                    respRaw = raw;
                    break;
                }
                catch (CryptographicException)
                {
                    // Сертификат отозван - дальнейшие попытки не выполняются
                    throw;
                }
                catch (Exception ex)
                {
                    // Covers network errors, an unsuccessful responder status, an "unknown" status
                    // and missing entries, so with two URLs a timeout on the first still lets the
                    // second be tried.
                    lastException = ex;
                    // Пробуем следующий URL
                    continue;
                }
            }

            // Reached when every URL failed without a revocation; for example, a single URL
            // returning "unknown" ends here with that exception as inner.
            if (respRaw == null)
                throw new Exception("Не удалось получить валидный ответ OCSP", lastException);

            // Извлекаем сертификаты из OCSP ответа
            ExtractOcspCerts(respRaw, ctx);
            
            return respRaw;
        }

        /// <summary>
        /// Проверяет статус сертификата в OCSP ответе
        /// </summary>
        private static void CheckStatus(byte[] ocspRespRaw, BigInteger serialNumber)
        {
            // OcspResponse.GetInstance throws on bytes that are not a valid OCSP response, and the
            // caller treats that like any other failed URL.
            var resp = OcspResponse.GetInstance(ocspRespRaw);
            if (((DerEnumerated)resp.ResponseStatus).Value.IntValue != (int)OcspResponseStatus.Successful)
                throw new Exception($"OCSP сервер вернул ошибку: {((DerEnumerated)resp.ResponseStatus).Value.IntValue}");

            // ResponseBytes.Response is an OCTET STRING holding the DER of the BasicOCSPResponse,
            // so its octets are parsed a second time.
            var basic = BasicOcspResponse.GetInstance(Asn1OctetString.GetInstance(resp.ResponseBytes.Response).GetOctets());

            if (basic.TbsResponseData.Responses.Count < 1)
                throw new Exception("OCSP ответ не содержит SingleResponse");

            // Entries are matched by serial number alone; the first entry whose serial equals the
            // certificate's decides the outcome.
            foreach (var r in basic.TbsResponseData.Responses)
            {
                var sr = SingleResponse.GetInstance(r);
                BigInteger rSerial = sr.CertId.SerialNumber.Value;
                BigInteger certSerial = serialNumber;

                if (rSerial.CompareTo(certSerial) == 0)
                {
                    // https://datatracker.ietf.org/doc/rfc2560/

                    // 0: good
                    // 1: revoked
                    // 2: unknown

                    var status = sr.CertStatus;
                    if (status.TagNo == 0) // good
                    {
                        return; // Сертификат ОК, статус Good
                    }
                    else if (1 == status.TagNo) // revoked
                    {
                        // For a revoked entry the tagged value holds RevokedInfo; the reason is
                        // optional, so the text keeps its default when the reason is absent.
                        var revInfo = RevokedInfo.GetInstance(status.Status);
                        string reason = "не указана";
                        if (revInfo.RevocationReason != null)
                        {
                            int code = ((DerEnumerated)revInfo.RevocationReason).Value.IntValue;
                            reason = GetReasonText(code);
                        }
                        // CryptographicException is the one type that GetOcspResponse and
                        // CheckCertRevocationAndFillContext let through, which stops any further
                        // URLs from being tried.
                        throw new CryptographicException("Сертификат отозван. Причина: " + reason);
                    }
                    else // unknown
                    {
                        // Any tag other than 0 or 1 ends here as a plain Exception, so the next
                        // URL is tried.
                        throw new Exception("Статус сертификата: Unknown");
                    }
                }
            }

            throw new Exception("Информация о сертификате не найдена в OCSP ответе");
        }

        /// <summary>
        /// Преобразует код причины отзыва в текст
        /// </summary>
        private static string GetReasonText(int code)
        {
            // CRLReasons:
            // unspecified (0)
            // keyCompromise (1)
            // cACompromise (2)
            // affiliationChanged (3)
            // superseded (4)
            // cessationOfOperation (5)
            // certificateHold (6)
            // --- value 7 is not used in CRL
            // removeFromCRL (8)
            // privilegeWithdrawn (9)
            // aACompromise (10)
            switch (code)
            {
                case 0: return "unspecified";
                case 1: return "keyCompromise";
                case 2: return "cACompromise";
                case 3: return "affiliationChanged";
                case 4: return "superseded";
                case 5: return "cessationOfOperation";
                case 6: return "certificateHold";
                case 8: return "removeFromCRL";
                case 9: return "privilegeWithdrawn";
                case 10: return "aACompromise";
                // Codes outside the table, such as 7, are shown as their number, e.g. "code:7".
                default: return $"code:{code}";
            }
        }

        /// <summary>
        /// Извлекает все OCSP URL из AIA расширения
        /// </summary>
        private static List<string> GetOcspUrls(X509Certificate cert)
        {
            var ocspUrls = new List<string>();

            // GetExtensionValue returns the extension's OCTET STRING; its octets hold the DER
            // AccessDescription sequence parsed below.
            Asn1OctetString aia = cert.GetExtensionValue(X509Extensions.AuthorityInfoAccess);
            if (aia == null) return ocspUrls;

            try
            {
                var sequence = Asn1Sequence.GetInstance(Asn1Object.FromByteArray(aia.GetOctets()));
                foreach (Asn1Encodable encodable in sequence)
                {
                    Asn1Sequence accessSeq = Asn1Sequence.GetInstance(encodable);
                    // Each AccessDescription is (accessMethod, accessLocation); entries with any
                    // other method are skipped.
                    if (accessSeq[0].Equals(X509ObjectIdentifiers.OcspAccessMethod))
                    {
                        // The location is read as an IA5String URI; a location of another form
                        // throws, and the catch then returns only the URLs gathered before it.
                        string url = DerIA5String.GetInstance(GeneralName.GetInstance(accessSeq[1]).Name).GetString();
                        if (!string.IsNullOrWhiteSpace(url))
                        {
                            ocspUrls.Add(url);
                        }
                    }
                }
            }
            catch
            {
                // Ошибка при парсинге AIA
            }

            return ocspUrls;
        }

        /// <summary>
        /// Извлекает сертификаты из OCSP ответа и добавляет их в контекст
        /// </summary>
        private static void ExtractOcspCerts(byte[] ocspRespRaw, CadesContext ctx)
        {
            // Any failure here is rethrown as a plain Exception after the URL loop, so it
            // propagates out of GetOcspResponse even though the status check passed.
            try
            {
                var resp = OcspResponse.GetInstance(ocspRespRaw);
                if (resp.ResponseBytes == null) return;

                var basic = BasicOcspResponse.GetInstance(Asn1OctetString.GetInstance(resp.ResponseBytes.Response).GetOctets());

                // Извлекаем все сертификаты из поля Certs, если они есть
                if (basic.Certs != null)
                {
                    foreach (Asn1Encodable certEncodable in basic.Certs)
                    {
                        var x509Cert = new X509Certificate2(certEncodable.GetEncoded());

                        // Keys are thumbprints, so a certificate already in the dictionary, or one
                        // equal to the context's certificate, is not added again.
                        if (!ctx.AdditionalCerts.ContainsKey(x509Cert.Thumbprint) &&
                            x509Cert.Thumbprint != ctx.Certificate.Thumbprint)
                        {
                            ctx.AdditionalCerts.Add(x509Cert.Thumbprint, x509Cert);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обработке сертификатов из OCSP ответа: " + ex.Message);
            }
        }
    }
}
