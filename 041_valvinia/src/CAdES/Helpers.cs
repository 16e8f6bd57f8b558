using Org.BouncyCastle.Asn1;
using Org.BouncyCastle.Asn1.X509;
using Org.BouncyCastle.X509;
using System;
using System.Linq;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using X509Extension = System.Security.Cryptography.X509Certificates.X509Extension;


namespace CAdES
{
    public static class Helpers
    {
        ///<summary>
        ///Формирование цепочки сертификатов на базе полученного сертификата
        ///</summary>
        public static void AddFullChainToContext(X509Certificate2 leafCert, CadesContext ctx, bool validateChain = true)
        {
            // Revocation is not checked during building; OCSP and CRL data are gathered
            // separately.
            using (X509Chain chain = new X509Chain())
            {
                chain.ChainPolicy.RevocationMode = X509RevocationMode.NoCheck;

                // Если валидация включена и цепочка не построена — выбрасываем исключение
                if (!chain.Build(leafCert) && validateChain)
                {
                    var errorMessages = chain.ChainStatus.Select(s => s.StatusInformation);
                    throw new CryptographicException("Ошибка построения цепочки: " + string.Join(", ", errorMessages));
                }

                // Добавляем все сертификаты цепочки (кроме сертификата контекста и уже добавленных)
                foreach (X509ChainElement element in chain.ChainElements)
                {
                    var cert = element.Certificate;
                    // The signer certificate and certificates already keyed by thumbprint are
                    // skipped, so repeated calls never throw on duplicate keys.
                    if (cert.Thumbprint != ctx.Certificate.Thumbprint &&
                        !ctx.AdditionalCerts.ContainsKey(cert.Thumbprint))
                    {
                        ctx.AdditionalCerts.Add(cert.Thumbprint, cert);
                    }
                }
            }
        }
        /// <summary>
        /// Проверяет сертификат на отозванность, используя актуальные данные из сетевых запросов
        /// </summary>
        public static void CheckCertRevocationAndFillContext(X509Certificate2 cert, CadesContext ctx, bool throwOnChainError = false)
        {
            if (cert == null) throw new ArgumentNullException(nameof(cert));

            // Only chain-building errors can be thrown here; network failures for OCSP and CRL are
            // swallowed below.
            using (X509Chain chain = new X509Chain())
            {
                // Configure chain rules
                chain.ChainPolicy.RevocationMode = X509RevocationMode.NoCheck;

                // Direct flow: build full chain first with fixed options
                if (!chain.Build(cert) && throwOnChainError)
                {
                    var errorMessages = chain.ChainStatus.Select(s => s.StatusInformation);
                    throw new CryptographicException("Ошибка построения цепочки: " + string.Join(", ", errorMessages));
                }

                // Iterate through chain from bottom-up
                for (int i = 0; i < chain.ChainElements.Count; i++)
                {
                    X509Certificate2 currentCert = chain.ChainElements[i].Certificate;

                    // Add the full chain to context to include intermediate roots if necessary
                    AddFullChainToContext(currentCert, ctx, false);

                    // The last element, normally the root, has no issuer in the chain, so OCSP is
                    // skipped for it but CRL is still tried.
                    if (i + 1 < chain.ChainElements.Count)
                    {
                        X509Certificate2 issuerCert = chain.ChainElements[i + 1].Certificate;

                        // 1. Check OCSP if AIA extension exists with OCSP URL
                        if (OcspHelper.HasOcspUrl(currentCert))
                        {
                            try
                            {
                                byte[] ocspResp = OcspHelper.GetOcspResponse(currentCert, issuerCert, ctx);
                                // Byte-wise comparison keeps identical responses from being stored
                                // twice.
                                if (!ctx.OcspResponses.Any(o => o.SequenceEqual(ocspResp)))
                                {
                                    ctx.OcspResponses.Add(ocspResp);
                                }
                            }
                            catch (CryptographicException)
                            {
                                // Certificate is revoked
                                throw;
                            }
                            catch
                            {
                                // Silent failure on network errors for optional OCSP fallback
                            }
                        }
                    }

                    // 2. Check CRL if CDP extension exists with HTTP URL
                    try
                    {
                        byte[] crl = Helpers.DownloadCrl(currentCert);
                        if (crl != null && !ctx.CrlResponses.Any(c => c.SequenceEqual(crl)))
                        {
                            // CRL must be smaller than 256KB (256 * 1024)
                            if (crl.Length < 262144)
                            {
                                ctx.CrlResponses.Add(crl);
                            }
                        }
                    }
                    catch
                    {
                        // Silent failure on network errors for optional CRL fallback
                    }
                }
            }
        }
        /// <summary>
        /// Скачивание CRLs
        /// </summary>
        public static byte[] DownloadCrl(X509Certificate2 cert)
        {
            // 2.5.29.31 - CRL Distribution Points OID
            X509Extension crlExt = cert.Extensions["2.5.29.31"];
            if (crlExt == null) return null;

            try
            {
                Asn1Object asn1Object = Asn1Object.FromByteArray(crlExt.RawData);
                // Handles extension data that arrives still wrapped in an OCTET STRING by
                // unwrapping one level.
                if (asn1Object is Asn1OctetString octetString)
                {
                    asn1Object = Asn1Object.FromByteArray(octetString.GetOctets());
                }

                CrlDistPoint distPoints = CrlDistPoint.GetInstance(asn1Object);
                DistributionPoint[] points = distPoints.GetDistributionPoints();

                foreach (var point in points)
                {
                    DistributionPointName pointName = point.DistributionPointName;
                    if (pointName != null && pointName.Type == DistributionPointName.FullName)
                    {
                        GeneralNames generalNames = GeneralNames.GetInstance(pointName.Name);
                        foreach (GeneralName gn in generalNames.GetNames())
                        {
                            // TagNo = 6 соответствует URI
                            if (gn.TagNo == GeneralName.UniformResourceIdentifier)
                            {
                                string crlUrl = DerIA5String.GetInstance(gn.Name).GetString();
                                // Only the first URI of the first full-name point is tried; a
                                // failing download returns null without trying other points.
                                return CadesHttpClient.Get(crlUrl, CadesConfiguration.Timeouts.Crl);
                            }
                        }
                    }
                }
            }
            catch
            {
                return null;
            }

            return null;
        }

        /// <summary>
        /// Извлечение CRL номера
        /// </summary>
        public static DerInteger GetCrlNumber(X509Crl crl)
        {
            // 2.5.29.20 - CRL Number
            Asn1OctetString ext = crl.GetExtensionValue(X509Extensions.CrlNumber);
            // A CRL without the CRL Number extension yields null.
            if (ext == null) return null;

            return DerInteger.GetInstance(Asn1Object.FromByteArray(ext.GetOctets()));
        }
    }
}
