/*
 * Enriches the signature timestamp token with validation data for its own TSA certificate and
 * stores the token back on the signer. Apply finds the TSA certificate in the token, builds a
 * separate context for it and fills that context through the Helpers calls. It then reuses the
 * CadesCExtension and CadesXExtension builders to add references and values to the token's first
 * signer. The rebuilt token replaces the signatureTimeStampToken attribute of ctx through
 * UpdateSignerInfo.
 */
using System;
using System.Security.Cryptography.X509Certificates;
using Org.BouncyCastle.Asn1;
using Org.BouncyCastle.Asn1.Cms;
using Org.BouncyCastle.Asn1.Esf;
using Org.BouncyCastle.Asn1.Ocsp;
using Org.BouncyCastle.Asn1.Pkcs;
using Org.BouncyCastle.Asn1.X509;
using Org.BouncyCastle.Tsp;
using Org.BouncyCastle.X509;
using Attribute = Org.BouncyCastle.Asn1.Cms.Attribute;
using SignerInfo = Org.BouncyCastle.Asn1.Cms.SignerInfo;
using SignedData = Org.BouncyCastle.Asn1.Cms.SignedData;
using ContentInfo = Org.BouncyCastle.Asn1.Cms.ContentInfo;


namespace CAdES
{
	public sealed class CadesTimestampValidationExtension : ICadesExtension
	{
		private readonly ICryptoProvider _crypto;

		public CadesTimestampValidationExtension(ICryptoProvider crypto)
		{
			_crypto = crypto;
		}

		public void Apply(CadesContext ctx)
		{
			TimeStampToken tst = ctx.TimeStampToken;

			X509Certificate2 tsaCert = null;
			// If several certificates match the signer ID, the last one enumerated is used.
			foreach (Org.BouncyCastle.X509.X509Certificate tspCert in tst.GetCertificates().EnumerateMatches(tst.SignerID))
				tsaCert = new X509Certificate2(tspCert.GetEncoded());

			if (tsaCert == null)
				throw new Exception("В штампе времени нет сертификата TSA");

			var tsaCtx = new CadesContext()
			{
				Certificate = tsaCert,
				BcCertificate = new Org.BouncyCastle.X509.X509CertificateParser().ReadCertificate(tsaCert.RawData)
			};

			Helpers.AddFullChainToContext(tsaCert, tsaCtx, false);
			Helpers.CheckCertRevocationAndFillContext(tsaCert, tsaCtx, false);
			var tspSignedData = SignedData.GetInstance(ContentInfo.GetInstance(DerSequence.FromByteArray(tst.GetEncoded())).Content);
			// Only the first SignerInfo of the token is read, and the rebuilt SignedData keeps
			// only that one.
			var tspSigner = SignerInfo.GetInstance(tspSignedData.SignerInfos[0]);

			var unsignedAttrs = new Asn1EncodableVector();

			// Existing unsigned attributes are copied as they are, so the four below are appended
			// without removing earlier ones of the same types.
			if (tspSigner.UnsignedAttrs != null)
			{
				foreach (Asn1Encodable a in tspSigner.UnsignedAttrs)
				{
					unsignedAttrs.Add(a);
				}
			}

			var cadesC = new CadesCExtension(this._crypto);
			unsignedAttrs.Add(cadesC.BuildCertificateRefs(tsaCtx));
			// References must be built before values, because BuildRevocationRefs prunes the OCSP
			// and CRL lists of tsaCtx and the embedded values then hold only the referenced
			// responses.
			unsignedAttrs.Add(cadesC.BuildRevocationRefs(tsaCtx));
			unsignedAttrs.Add(CadesXExtension.BuildCertValues(tsaCtx));
			unsignedAttrs.Add(CadesXExtension.BuildRevocationValues(tsaCtx));

			tspSigner = new SignerInfo(
				tspSigner.SignerID,
				tspSigner.DigestAlgorithm,
				Attributes.GetInstance(tspSigner.SignedAttrs),
				tspSigner.SignatureAlgorithm,
				tspSigner.Signature,
				new Attributes(unsignedAttrs)
			);

			tspSignedData = new SignedData(
				tspSignedData.DigestAlgorithms,
				tspSignedData.EncapContentInfo,
				tspSignedData.Certificates,
				tspSignedData.CRLs,
				new DerSet(tspSigner)
			);

			CadesCExtension.UpdateSignerInfo(ctx, new Attribute(
				PkcsObjectIdentifiers.IdAASignatureTimeStampToken,
				new DerSet(new ContentInfo(CmsObjectIdentifiers.SignedData, tspSignedData))
			));
		}
	}
}
