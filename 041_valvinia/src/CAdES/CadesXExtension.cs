/*
 * Embeds the full certificate and revocation data that CAdES-C only references. BuildCertValues
 * and BuildRevocationValues read the signer certificate, AdditionalCerts and the raw OCSP and CRL
 * lists in the context, so they reflect whatever an earlier CAdES-C run left there; both builders
 * are also used for timestamp tokens. Apply swaps the two resulting attributes into the signer's
 * unsigned attributes and sets the SignedData certificate set to the same certificates.
 */
using System;
using System.Security.Cryptography.X509Certificates;
using Org.BouncyCastle.Asn1;
using Org.BouncyCastle.Asn1.Cms;
using Org.BouncyCastle.Asn1.Ocsp;
using Org.BouncyCastle.Asn1.X509;
using Org.BouncyCastle.X509;
using Attribute = Org.BouncyCastle.Asn1.Cms.Attribute;

namespace CAdES
{
	public sealed class CadesXExtension : ICadesExtension
	{
		private readonly ICryptoProvider _crypto;

		public CadesXExtension(ICryptoProvider crypto)
		{
			_crypto = crypto;
		}

		public void Apply(CadesContext ctx)
		{
			// Requires at least one additional certificate and one OCSP response, so a context
			// with only CRLs is rejected.
			if (ctx.SignerInfo == null || ctx.AdditionalCerts.Count == 0 || ctx.OcspResponses.Count == 0)
				throw new Exception("Для CAdES-XLT1 требуются данные из CAdES-C (AdditionalCerts и OcspResponses)");

			Attribute certValues = BuildCertValues(ctx);
			Attribute revocationValues = BuildRevocationValues(ctx);

			var unsignedAttrs = new Asn1EncodableVector();
			if (ctx.SignerInfo.UnsignedAttrs != null)
			{
				foreach (var a in ctx.SignerInfo.UnsignedAttrs)
				{
					var attr = Attribute.GetInstance(a);
					// Existing attributes of the two types being added are dropped so the new ones
					// replace them.
					if (attr.AttrType.Id != certValues.AttrType.Id &&
						attr.AttrType.Id != revocationValues.AttrType.Id)
						unsignedAttrs.Add(attr);
				}
			}
			unsignedAttrs.Add(certValues);
			unsignedAttrs.Add(revocationValues);

			ctx.SignerInfo = new SignerInfo(
				ctx.SignerInfo.SignerID,
				ctx.SignerInfo.DigestAlgorithm,
				Attributes.GetInstance(ctx.SignerInfo.SignedAttrs),
				ctx.SignerInfo.SignatureAlgorithm,
				ctx.SignerInfo.Signature,
				new Attributes(unsignedAttrs)
			);

			// The SignedData certificates become the signer certificate plus AdditionalCerts;
			// certificates already in the set are not carried over.
			var certs = new Asn1EncodableVector();
			certs.Add(ctx.BcCertificate.CertificateStructure);
			foreach (var intermediateCert in ctx.AdditionalCerts.Values)
				certs.Add(X509CertificateStructure.GetInstance(Asn1Object.FromByteArray(intermediateCert.RawData)));

			ctx.SignedData = new SignedData(
				ctx.SignedData.DigestAlgorithms,
				ctx.SignedData.EncapContentInfo,
				new DerSet(certs),
				ctx.SignedData.CRLs,
				new DerSet(ctx.SignerInfo)
			);
		}

		internal static Attribute BuildCertValues(CadesContext ctx)
		{
			var certsVector = new Asn1EncodableVector();

			// The signer certificate goes first, then each additional certificate in enumeration
			// order.
			certsVector.Add(ctx.BcCertificate.CertificateStructure);

			foreach (var cert in ctx.AdditionalCerts.Values)
			{
				var bcCert = X509CertificateStructure.GetInstance(cert.RawData);
				certsVector.Add(bcCert);
			}

			return new Attribute(
				new DerObjectIdentifier("1.2.840.113549.1.9.16.2.23"),
				new DerSet((Asn1Encodable)new DerSequence(certsVector))
			);
		}

		internal static Attribute BuildRevocationValues(CadesContext ctx)
		{
			var vector = new Asn1EncodableVector();

			// [0] holds CRLs and [1] basic OCSP responses; each tag appears only when its raw list
			// is non-empty.
			if (ctx.CrlResponses.Count > 0)
			{
				var crlVector = new Asn1EncodableVector();
				foreach (var crlRaw in ctx.CrlResponses)
				{
					crlVector.Add(CertificateList.GetInstance(crlRaw));
				}
				vector.Add(new DerTaggedObject(true, 0, new DerSequence(crlVector)));
			}

			if (ctx.OcspResponses.Count > 0)
			{
				var ocspVector = new Asn1EncodableVector();
				foreach (var ocspRaw in ctx.OcspResponses)
				{
					var ocspResp = OcspResponse.GetInstance(ocspRaw);
					// Non-basic OCSP responses are skipped, so [1] can hold an empty sequence when
					// none qualify.
					if (ocspResp.ResponseBytes?.ResponseType.Equals(OcspObjectIdentifiers.PkixOcspBasic) == true)
					{
						ocspVector.Add(BasicOcspResponse.GetInstance(ocspResp.ResponseBytes.Response.GetOctets()));
					}
				}
				vector.Add(new DerTaggedObject(true, 1, new DerSequence(ocspVector)));
			}

			return new Attribute(
				new DerObjectIdentifier("1.2.840.113549.1.9.16.2.24"),
				new DerSet((Asn1Encodable)new DerSequence(vector))
			);
		}
	}
}
