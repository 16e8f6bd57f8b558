/*
 * Builds a detached CMS SignedData signature over a byte array with a GOST key and raises it level
 * by level. CadesSigner.Sign creates one CadesContext and passes it to a series of extensions.
 * Each extension reads the SignerInfo and SignedData left by the previous one and replaces them
 * with rebuilt copies. CadesBesExtension must run first: it computes the content hash, validates
 * the certificate chain and creates the first SignerInfo and SignedData. CadesTExtension then
 * appends a timestamp token as an unsigned attribute, CryptoProGostProvider supplies hashing and
 * raw signing through ICryptoProvider, and EncodeSignature wraps whatever SignedData the context
 * holds when Sign stops.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using Org.BouncyCastle.Asn1.Cms;
using Org.BouncyCastle.Asn1.Ess;
using Org.BouncyCastle.Asn1.Pkcs;
using Org.BouncyCastle.Asn1.X509;
using Org.BouncyCastle.X509;
using SignerInfo = Org.BouncyCastle.Asn1.Cms.SignerInfo;
using SignedData = Org.BouncyCastle.Asn1.Cms.SignedData;
using ContentInfo = Org.BouncyCastle.Asn1.Cms.ContentInfo;

namespace CAdES
{
    /// <summary>
    /// Each call to Sign uses a fresh context and fresh extension objects, so the only state kept
    /// between calls is the provider and the TSA URL array.
    /// </summary>
    public class CadesSigner
    {
        private readonly ICryptoProvider _crypto;
        /// <summary>
        /// The same URL array is given to both timestamping stages; an empty array passes the
        /// constructor, and CadesTExtension then throws because it obtains no token.
        /// </summary>
        private readonly string[] _tsaUrls;

        public CadesSigner(ICryptoProvider crypto, string[] tsaUrls)
        {
            _crypto = crypto ?? throw new ArgumentNullException(nameof(crypto));
            _tsaUrls = tsaUrls ?? throw new ArgumentNullException(nameof(tsaUrls));
        }

        /// <summary>
        /// type decides how far the chain of stages runs: CadesBes returns right after the BES
        /// stage, CadesT after the first timestamp, and any other value continues through every
        /// later stage, so each level contains everything of the levels below it. The BouncyCastle
        /// copy of the certificate is parsed from RawData because the ASN.1 structures built later
        /// take the issuer and serial number in that form.
        /// </summary>
        public byte[] Sign(byte[] content, X509Certificate2 certificate, CadesType type)
        {
            var ctx = new CadesContext
            {
                Content = content,
                Certificate = certificate,
                BcCertificate = new X509CertificateParser().ReadCertificate(certificate.RawData)
            };

            // CAdES-BES
            var besExt = new CadesBesExtension(_crypto);
            besExt.Apply(ctx);

            if (type == CadesType.CadesBes)
                return EncodeSignature(ctx);

            // CAdES-T
            var tExt = new CadesTExtension(_tsaUrls, _crypto);
            tExt.Apply(ctx);
            if (type == CadesType.CadesT)
                return EncodeSignature(ctx);

            // CAdES-X-Type1 — только если есть OCSP-адрес в сертификате
            if (!OcspHelper.HasOcspUrl(certificate))
                throw new Exception("У сертификата отсутствует адрес проверки для OCSP!");

            // 1. Проверяем метку времени перед сбором ответов!
            var validationExt = new CadesTimestampValidationExtension(_crypto);
            // Reached only when type is neither CadesBes nor CadesT and the certificate has an
            // OCSP address; without that address Sign throws instead of falling back to a CAdES-T
            // result, and an exception from any stage here returns nothing, since Sign returns
            // only at the end.
            validationExt.Apply(ctx);

            // 2. Собираем ответы
            var cExt = new CadesCExtension(_crypto);
            cExt.Apply(ctx);
            var xExt = new CadesXExtension(_crypto);
            xExt.Apply(ctx);

            // 3. Если всё ок — добавляем финальную защитную метку!
            var escExt = new CadesEscTimestampExtension(_tsaUrls, _crypto);
            escExt.Apply(ctx);

            return EncodeSignature(ctx);
        }

        /// <summary>
        /// Wraps SignedData in an outer ContentInfo tagged as signedData and DER-encodes it; the
        /// signed bytes themselves are not inside, because the BES stage builds SignedData with no
        /// encapsulated content, so a verifier needs the original content separately.
        /// </summary>
        private byte[] EncodeSignature(CadesContext ctx)
        {
            // ContentInfo
            return new ContentInfo(CmsObjectIdentifiers.SignedData, ctx.SignedData).GetEncoded("DER");
        }
    }

    /// <summary>
    /// Mutable state handed through every stage; the fields are public so each extension can read
    /// earlier results and assign new instances in their place.
    /// </summary>
    public sealed class CadesContext
    {
        public byte[] Content;
        public X509Certificate2 Certificate;
        public Org.BouncyCastle.X509.X509Certificate BcCertificate;
        /// <summary>
        /// Set by the BES stage from the provider's Hash of Content; the same bytes go into the
        /// message-digest attribute.
        /// </summary>
        public byte[] ContentHash;                 
        public Org.BouncyCastle.Tsp.TimeStampToken TimeStampToken;  
        public byte[] TimeStampSignature;          
        public List<byte[]> OcspResponses { get; } = new List<byte[]>(); // ответы OCSP (для C и X)
        public List<byte[]> CrlResponses { get; } = new List<byte[]>();  // ответы CRL (для C и X)
        /// <summary>
        /// Keyed by thumbprint so a certificate met twice is stored once; with chain validation on,
        /// the BES stage fills it from the built chain without the signer certificate and does not
        /// copy these certificates into SignedData.
        /// </summary>
        public Dictionary<string, X509Certificate2> AdditionalCerts { get; } = new Dictionary<string, X509Certificate2>();
        public X509Certificate2 TspCertificate;

        // Заполняется на этапе CAdES-BES:
        public SignedData SignedData;
        /// <summary>
        /// Both are immutable BouncyCastle objects, so stages change them by building new ones and
        /// assigning them back; code that kept an older reference does not see attributes added
        /// later.
        /// </summary>
        public SignerInfo SignerInfo;
    }

    /// <summary>
    /// Implements ICryptoProvider with GostCryptography's 256-bit hash and the private key of an
    /// X509Certificate2, which must be a 256-bit GOST R 34.10-2012 key for SignHash to work.
    /// </summary>
    public sealed class CryptoProGostProvider : ICryptoProvider
    {
        /// <summary>
        /// A new AlgorithmIdentifier is created on each read; the same identifier is written as the
        /// SignerInfo digest algorithm, the SignedData digest set and the ESSCertIDv2 hash
        /// algorithm, so it must name the algorithm Hash actually uses.
        /// </summary>
        public AlgorithmIdentifier DigestAlgorithm =>
            new AlgorithmIdentifier(new Org.BouncyCastle.Asn1.DerObjectIdentifier("1.2.643.7.1.1.2.2"));     // ГОСТ Р 34.11-2012 (256)

        public byte[] Hash(byte[] data)
        {
            // A new hash object per call, disposed on exit, so concurrent calls share no hash
            // state.
            using (var h = new GostCryptography.Gost_R3411.Gost_R3411_2012_256_HashAlgorithm())
                return h.ComputeHash(data);
        }

        /// <summary>
        /// Низкоуровневое подписание уже посчитанного хэша ключом ГОСТ.
        /// </summary>
        public byte[] SignHash(byte[] hash, X509Certificate2 cert)
        {
            // The as-cast gives null whenever the key object returned is not a 256-bit GOST R
            // 34.10-2012 algorithm, which leads to the exception below; the using disposes the key
            // object after signing.
            using (var gost = cert.GetPrivateKeyAlgorithm() as GostCryptography.Gost_R3410.Gost_R3410_2012_256_AsymmetricAlgorithm)
            {
                if (gost == null) throw new Exception("ГОСТ ключ не найден");
                var sig = gost.CreateSignature(hash);
                // Reverses the bytes from CreateSignature in place before returning them, so the
                // value stored in SignerInfo is in the opposite byte order to what the key object
                // produced; removing this changes every signature the BES stage writes.
                Array.Reverse(sig);
                return sig;
            }
        }
    }

    /// <summary>
    /// First stage: hashes the content, checks and collects the certificate chain, builds and signs
    /// the signed attributes, and creates the initial SignerInfo and SignedData that later stages
    /// extend.
    /// </summary>
    public sealed class CadesBesExtension : ICadesExtension
    {
        private readonly ICryptoProvider _crypto;
        /// <summary>
        /// When false, no online chain build happens and the chain is gathered through
        /// Helpers.AddFullChainToContext instead; CadesSigner relies on the default true.
        /// </summary>
        private readonly bool _validateChain;

        public CadesBesExtension(ICryptoProvider crypto, bool validateChain = true)
        {
            _crypto = crypto;
            _validateChain = validateChain;
        }

        public void Apply(CadesContext ctx)
        {
            /* === 0. Hash содержимого ================================= */
            var contentHash = _crypto.Hash(ctx.Content);
            // Kept in the context as well as in the message-digest attribute below.
            ctx.ContentHash = contentHash;

            if (_validateChain)
            {
                using (var chain = new System.Security.Cryptography.X509Certificates.X509Chain())
                {
                    // Revocation is checked online for every chain element except the root, so
                    // Build can fail on network problems as well as on revoked or untrusted
                    // certificates.
                    chain.ChainPolicy.RevocationMode = System.Security.Cryptography.X509Certificates.X509RevocationMode.Online;
                    chain.ChainPolicy.RevocationFlag = System.Security.Cryptography.X509Certificates.X509RevocationFlag.ExcludeRoot;

                    // On failure all ChainStatus texts are joined with ", " into the exception
                    // message, and no attributes or signature are produced.
                    if (!chain.Build(ctx.Certificate))
                    {
                        var statuses = chain.ChainStatus.Select(s => s.StatusInformation);
                        throw new System.Security.Cryptography.CryptographicException("Ошибка построения цепочки сертификата: " + string.Join(", ", statuses));
                    }

                    // Перевкладываем сертификаты из валидной цепочки
                    foreach (System.Security.Cryptography.X509Certificates.X509ChainElement element in chain.ChainElements)
                    {
                        var cert = element.Certificate;
                        // The signer's own certificate is skipped by thumbprint and thumbprints
                        // already present are skipped, so Add never throws on a duplicate key; a
                        // chain of signer, intermediate and root adds two entries.
                        if (cert.Thumbprint != ctx.Certificate.Thumbprint && !ctx.AdditionalCerts.ContainsKey(cert.Thumbprint))
                        {
                            ctx.AdditionalCerts.Add(cert.Thumbprint, cert);
                        }
                    }
                }
            }
            else
            {
                // Запасной вариант без онлайн-проверки
                Helpers.AddFullChainToContext(ctx.Certificate, ctx, false);
            }


            /* === 1. Атрибуты, входящие в CMS ========================= */
            var attrs = new Org.BouncyCastle.Asn1.Asn1EncodableVector();

            // 1.1 content-type = id-data
            attrs.Add(new Org.BouncyCastle.Asn1.Cms.Attribute(
                          Org.BouncyCastle.Asn1.Cms.CmsAttributes.ContentType,
                          new Org.BouncyCastle.Asn1.DerSet(
                              Org.BouncyCastle.Asn1.Cms.CmsObjectIdentifiers.Data)));

            // 1.2 signing-time
            string signingTime = DateTime.UtcNow.ToString("yyMMddHHmmss") + "Z";
            // The time is taken from the UTC clock at signing and formatted as two-digit year,
            // month, day, hour, minute, second and a trailing Z; a time of 14:03:07 ends in
            // 140307Z.
            attrs.Add(new Org.BouncyCastle.Asn1.Cms.Attribute(
                          Org.BouncyCastle.Asn1.Cms.CmsAttributes.SigningTime,
                          new Org.BouncyCastle.Asn1.DerSet(
                              new Org.BouncyCastle.Asn1.DerUtcTime(signingTime))));

            // 1.3 message-digest = hash(Content)
            attrs.Add(new Org.BouncyCastle.Asn1.Cms.Attribute(
                          Org.BouncyCastle.Asn1.Cms.CmsAttributes.MessageDigest,
                          new Org.BouncyCastle.Asn1.DerSet(
                              new Org.BouncyCastle.Asn1.DerOctetString(contentHash))));

            // 1.4 signingCertificateV2 (ESSCertIDv2)
            var certHash = _crypto.Hash(ctx.Certificate.RawData);
            // Issuer name and serial number come from the BouncyCastle copy so they match the
            // certificate's own encoding.
            var issuerSerial = new IssuerSerial(
                                  ctx.BcCertificate.IssuerDN,
                                  new Org.BouncyCastle.Asn1.DerInteger(
                                      ctx.BcCertificate.SerialNumber));

            // certHash is the provider's hash of the whole DER certificate, and the algorithm
            // identifier next to it must be the one that hash used, or a verifier comparing the
            // two rejects the attribute.
            var essCertIdV2 = new EssCertIDv2(
                                  _crypto.DigestAlgorithm,
                                  certHash,
                                  issuerSerial);

            var signingCert = new SigningCertificateV2(new[] { essCertIdV2 });

            attrs.Add(new Org.BouncyCastle.Asn1.Cms.Attribute(
                          new Org.BouncyCastle.Asn1.DerObjectIdentifier(
                              "1.2.840.113549.1.9.16.2.47"),        // signingCertificateV2
                          new Org.BouncyCastle.Asn1.DerSet(signingCert)));

            // 1.5 Объединяем в Attributes
            var signedAttrs = new Org.BouncyCastle.Asn1.Cms.Attributes(attrs);


            /* ----  Подпись signedAttrs по отсортированному DER ---- */
            var signedAttrsDer = signedAttrs.GetEncoded("DER");

            // ---- подписываем уже готовый хэш сертификатом ----
            var signedAttrsHash = _crypto.Hash(signedAttrsDer);
            // The signature covers the DER encoding of the attributes as a SET, whose elements DER
            // sorts, not the content bytes; the content is bound only through the message-digest
            // attribute. Hash runs first and SignHash signs that hash, so both must use the same
            // algorithm.
            var signatureVal = _crypto.SignHash(signedAttrsHash, ctx.Certificate);

            // Identifies the signer by issuer and serial number, carries the signed attributes
            // unchanged and has no unsigned attributes yet; CadesTExtension appends them later.
            ctx.SignerInfo = new Org.BouncyCastle.Asn1.Cms.SignerInfo(
                                 new Org.BouncyCastle.Asn1.Cms.SignerIdentifier(
                                     new Org.BouncyCastle.Asn1.Cms.IssuerAndSerialNumber(
                                         ctx.BcCertificate.IssuerDN,
                                         new Org.BouncyCastle.Asn1.DerInteger(
                                             ctx.BcCertificate.SerialNumber))),
                                 _crypto.DigestAlgorithm,
                                 signedAttrs,
                                 new Org.BouncyCastle.Asn1.X509.AlgorithmIdentifier(
                                     new Org.BouncyCastle.Asn1.DerObjectIdentifier("1.2.643.7.1.1.1.1")),      // gostR 34.10-2012-256
                                 new Org.BouncyCastle.Asn1.DerOctetString(signatureVal),
                                 null);                             // unsignedAttrs — нет


            /* === 2. Строим SignedData ================================= */
            ctx.SignedData = new Org.BouncyCastle.Asn1.Cms.SignedData(
                                 new Org.BouncyCastle.Asn1.DerSet(_crypto.DigestAlgorithm),
                                 new Org.BouncyCastle.Asn1.Cms.ContentInfo(
                                     Org.BouncyCastle.Asn1.Cms.CmsObjectIdentifiers.Data,
                                     null),                    // detached
                                 new Org.BouncyCastle.Asn1.DerSet(
                                     ctx.BcCertificate.CertificateStructure), // кладём только наш
                                 null,
                                 new Org.BouncyCastle.Asn1.DerSet(ctx.SignerInfo));
        }
    }

    /// <summary>
    /// Second stage; needs the SignerInfo and SignedData built by CadesBesExtension, otherwise
    /// reading ctx.SignerInfo.Signature throws a NullReferenceException.
    /// </summary>
    public sealed class CadesTExtension : ICadesExtension
    {
        /// <summary>
        /// Copied into a new list, so later changes to the caller's array do not alter the order
        /// tried.
        /// </summary>
        private readonly System.Collections.Generic.List<string> _tsaUrls;
        private readonly ICryptoProvider _crypto;

        public CadesTExtension(System.Collections.Generic.IEnumerable<string> tsaUrls,
                               ICryptoProvider crypto)
        {
            _tsaUrls = new System.Collections.Generic.List<string>(tsaUrls);
            _crypto = crypto;
        }

        public void Apply(CadesContext ctx)
        {
            /* --- 1. значение подписи ------------------------------- */
            byte[] signature = ctx.SignerInfo.Signature.GetOctets();

            /* --- 2. TSP по очереди --------------------------------- */
            Org.BouncyCastle.Tsp.TimeStampToken tst = null;
            // Holds the most recent failure so the final exception can carry it as its inner
            // exception; it stays null when the URL list is empty.
            Exception last = null;

            // URLs are tried in list order and the first call that returns without throwing ends
            // the loop; with URLs A and B, if A throws and B succeeds, B's token is used and A's
            // error is dropped.
            foreach (var url in _tsaUrls)
            {
                try
                {
                    // The raw signature value bytes are what gets timestamped, so the token binds
                    // to this exact signature and must be requested only once that signature is
                    // final.
                    tst = TsaClient.GetTimeStampToken(url, signature, _crypto, ctx);
                    break;
                }
                catch (Exception ex) { last = ex; }
            }
            if (tst == null)
                throw new Exception("Не удалось получить TSP ни от одного сервера", last);

            /* --- 3. обновляем unsignedAttrs ------------------------ */
            var unsigned = new Org.BouncyCastle.Asn1.Asn1EncodableVector();

            // Existing unsigned attributes are carried over first, so running this stage again
            // appends a second timestamp rather than replacing the first.
            if (ctx.SignerInfo.UnsignedAttrs != null)
                foreach (Org.BouncyCastle.Asn1.Asn1Encodable a in ctx.SignerInfo.UnsignedAttrs)
                    unsigned.Add(a);

            unsigned.Add(new Org.BouncyCastle.Asn1.Cms.Attribute(
                           Org.BouncyCastle.Asn1.Pkcs.PkcsObjectIdentifiers.IdAASignatureTimeStampToken,
                           new Org.BouncyCastle.Asn1.DerSet(
                               Org.BouncyCastle.Asn1.Asn1Object.FromByteArray(tst.GetEncoded()))));

            // The signed attributes are passed back as they were, so the BES signature over them
            // stays valid; changing them here would break verification.
            var signedAttrs = Org.BouncyCastle.Asn1.Cms.Attributes.GetInstance(ctx.SignerInfo.SignedAttrs);

            /* --- 4. пересобираем SignerInfo и SignedData ----------- */
            ctx.SignerInfo = new Org.BouncyCastle.Asn1.Cms.SignerInfo(
                                 ctx.SignerInfo.SignerID,
                                 ctx.SignerInfo.DigestAlgorithm,
                                 signedAttrs,
                                 ctx.SignerInfo.SignatureAlgorithm,
                                 ctx.SignerInfo.Signature,
                                 new Org.BouncyCastle.Asn1.Cms.Attributes(unsigned));

            // SignedData must be rebuilt too because it holds its own set containing the
            // SignerInfo; keeping the old one would leave the timestamp out of the encoded output.
            // Digest algorithms, content info, certificates and CRLs are reused unchanged.
            ctx.SignedData = new Org.BouncyCastle.Asn1.Cms.SignedData(
                                 ctx.SignedData.DigestAlgorithms,
                                 ctx.SignedData.EncapContentInfo,
                                 ctx.SignedData.Certificates,
                                 ctx.SignedData.CRLs,
                                 new Org.BouncyCastle.Asn1.DerSet(ctx.SignerInfo));
        }
    }
}
