/*
 * Turns a signer context into CAdES-C form by attaching complete-certificate-references and
 * complete-revocation-references as unsigned attributes. Apply empties the context's certificate
 * and revocation collections and lets the two Helpers calls refill them for the signer
 * certificate. It then builds both attributes from what those calls put there. Building the
 * revocation references also prunes the context's OCSP and CRL lists down to the entries actually
 * referenced, so later steps that embed values see the same set. UpdateSignerInfo swaps the
 * attributes into a rebuilt SignerInfo and SignedData, and other extensions reuse it.
 */
using System;
using System.Collections.Generic;
using System.Collections.Concurrent;
using Org.BouncyCastle.Asn1;
using Org.BouncyCastle.Asn1.Cms;
using Org.BouncyCastle.Asn1.Pkcs;
using Org.BouncyCastle.Asn1.Ocsp;
using Org.BouncyCastle.X509;
using Attribute = Org.BouncyCastle.Asn1.Cms.Attribute;
using SignerInfo = Org.BouncyCastle.Asn1.Cms.SignerInfo;
using SignedData = Org.BouncyCastle.Asn1.Cms.SignedData;

namespace CAdES
{
	public sealed class CadesCExtension : ICadesExtension
	{
		private readonly ICryptoProvider _crypto;

		public CadesCExtension(ICryptoProvider crypto)
		{
			_crypto = crypto;
		}

		public void Apply(CadesContext ctx)
		{
			if (ctx.SignerInfo == null || ctx.SignedData == null)
				throw new Exception("CAdES-C требует SignerInfo и SignedData");

			// Clearing first keeps entries from an earlier run out of the references, which are
			// built only from what the following Helpers calls add.
			ctx.AdditionalCerts.Clear();
			ctx.OcspResponses.Clear();
			ctx.CrlResponses.Clear();

			Helpers.AddFullChainToContext(ctx.Certificate, ctx, true);
			Helpers.CheckCertRevocationAndFillContext(ctx.Certificate, ctx, false);

			// Arguments are evaluated left to right, so certificate references are built before
			// BuildRevocationRefs prunes the response lists; certificate references never read
			// those lists.
			UpdateSignerInfo(ctx, BuildCertificateRefs(ctx), BuildRevocationRefs(ctx));
		}

		/// <summary>
		/// Emits one entry per AdditionalCerts item: a (digest algorithm, hash of the raw DER
		/// certificate) pair followed by an issuer/serial pair. The signer certificate itself is
		/// not listed, and with no additional certificates the attribute holds an empty sequence.
		/// </summary>
		internal Attribute BuildCertificateRefs(CadesContext ctx)
		{
			var parser = new X509CertificateParser();
			var certsVector = new Asn1EncodableVector();
			foreach (var cert in ctx.AdditionalCerts.Values)
			{
				var bcCert = parser.ReadCertificate(cert.RawData);
				byte[] hash = _crypto.Hash(cert.RawData);

				var certHash = new DerOctetString(hash);

				// The issuer is wrapped as a GeneralNames holding one explicitly tagged [4]
				// directoryName, followed by the serial read from the BouncyCastle parse of the
				// same bytes.
				var issuerSerial = new DerSequence(
					new DerSequence(new DerTaggedObject(true, 4, Asn1Sequence.GetInstance(cert.IssuerName.RawData))),
					new DerInteger(bcCert.SerialNumber)
				);

				certsVector.Add(new DerSequence(
					new DerSequence(_crypto.DigestAlgorithm, certHash),
					issuerSerial
				));
			}

			return new Attribute(PkcsObjectIdentifiers.IdAAEtsCertificateRefs, new DerSet((Asn1Encodable)new DerSequence(certsVector)));
		}

		/// <summary>
		/// Builds one CrlOcspRef per certificate, the signer certificate first and then each
		/// AdditionalCerts value in enumeration order, all sharing one used set.
		/// </summary>
		internal Attribute BuildRevocationRefs(CadesContext ctx)
		{
			var parser = new X509CertificateParser();

			var ocspResponses = ParseOcspResponses(ctx.OcspResponses);
			var crls = ParseCrls(ctx.CrlResponses);

			// A default HashSet<byte[]> compares array references, not contents; this works
			// because the parsed pairs carry the very arrays held in the context lists.
			var used = new HashSet<byte[]>();

			var vector = new Asn1EncodableVector();

			vector.Add(BuildCrlOcspRef(ctx.BcCertificate, ocspResponses, crls, used));

			foreach (var intermediateCert in ctx.AdditionalCerts.Values)
			{
				var bcCert = parser.ReadCertificate(intermediateCert.RawData);
				vector.Add(BuildCrlOcspRef(bcCert, ocspResponses, crls, used));
			}

			// Drops every raw response that no reference marked as used, including non-basic OCSP
			// responses and unparseable CRLs, so ctx keeps only referenced revocation data.
			ctx.OcspResponses.RemoveAll(raw => !used.Contains(raw));
			ctx.CrlResponses.RemoveAll(raw => !used.Contains(raw));

			return new Attribute(
				PkcsObjectIdentifiers.IdAAEtsRevocationRefs,
				new DerSet((Asn1Encodable)new DerSequence(vector))
			);
		}

		private static List<KeyValuePair<byte[], BasicOcspResponse>> ParseOcspResponses(List<byte[]> responses)
		{
			var result = new List<KeyValuePair<byte[], BasicOcspResponse>>();
			foreach (var raw in responses)
			{
				var ocspResp = OcspResponse.GetInstance(raw);
				// Only responses whose body is of the basic type are kept; others are left out
				// here and so are pruned later.
				if (ocspResp.ResponseBytes != null && ocspResp.ResponseBytes.ResponseType.Equals(OcspObjectIdentifiers.PkixOcspBasic))
				{
					var basicResp = BasicOcspResponse.GetInstance(Asn1OctetString.GetInstance(ocspResp.ResponseBytes.Response).GetOctets());
					result.Add(new KeyValuePair<byte[], BasicOcspResponse>(raw, basicResp));
				}
			}
			return result;
		}

		private static List<KeyValuePair<byte[], Org.BouncyCastle.X509.X509Crl>> ParseCrls(List<byte[]> crls)
		{
			var result = new List<KeyValuePair<byte[], Org.BouncyCastle.X509.X509Crl>>();
			foreach (var raw in crls)
			{
				// A CRL that fails to parse is skipped instead of aborting the whole build.
				try
				{
					Org.BouncyCastle.X509.X509Crl crl = new Org.BouncyCastle.X509.X509CrlParser().ReadCrl(raw);
					result.Add(new KeyValuePair<byte[], Org.BouncyCastle.X509.X509Crl>(raw, crl));
				}
				catch { }
			}
			return result;
		}

		/// <summary>
		/// Matches on serial number alone; the issuer fields of the CertID are not compared.
		/// </summary>
		private static bool OcspCoversCert(BasicOcspResponse basicResp, X509Certificate cert)
		{
			foreach (var respEncodable in basicResp.TbsResponseData.Responses)
			{
				SingleResponse singleResp = SingleResponse.GetInstance(respEncodable);
				var certID = singleResp.CertId;
				if (certID.SerialNumber.Value.Equals(cert.SerialNumber))
					return true;
			}
			return false;
		}

		private Asn1Encodable BuildCrlOcspRef(X509Certificate cert, List<KeyValuePair<byte[], BasicOcspResponse>> ocspResponses, List<KeyValuePair<byte[], Org.BouncyCastle.X509.X509Crl>> crls, HashSet<byte[]> used)
		{
			// Self-issued certificates and certificates carrying the OCSP no-check extension get
			// an empty sequence with no identifiers.
			if (cert.IssuerDN.Equivalent(cert.SubjectDN) || cert.GetExtensionValue(OcspObjectIdentifiers.PkixOcspNocheck) != null)
				return new DerSequence();

			var ocspRefVector = new Asn1EncodableVector();
			foreach (var kv in ocspResponses)
			{
				var basicResp = kv.Value;
				if (OcspCoversCert(basicResp, cert))
				{
					used.Add(kv.Key);

					var producedAt = basicResp.TbsResponseData.ProducedAt;
					var seq1 = new DerSequence(
						basicResp.TbsResponseData.ResponderID,
						new DerGeneralizedTime(producedAt.TimeString)
					);

					// The digest covers the re-encoded BasicOcspResponse, not the full raw OCSP
					// response stored in the context.
					var otherRespHash = new DerSequence(
						_crypto.DigestAlgorithm,
						new DerOctetString(_crypto.Hash(basicResp.GetEncoded()))
					);

					ocspRefVector.Add(new DerSequence(seq1, otherRespHash));
				}
			}

			var crlRefVector = new Asn1EncodableVector();
			// CRLs are consulted only when no OCSP response matched, so at most one of the two
			// tagged lists below is filled.
			if (ocspRefVector.Count == 0)
			{
				foreach (var kv in crls)
				{
					var crl = kv.Value;
					if (crl.IssuerDN.Equivalent(cert.IssuerDN))
					{
						used.Add(kv.Key);

						var thisUpdate = crl.ThisUpdate.ToUniversalTime();
						// The UTCTime text is twelve digits, from a two-digit year down to
						// seconds, plus Z, taken from thisUpdate converted to UTC.
						string thisUpdateStr = thisUpdate.ToString("yyMMddHHmmss") + "Z";

						var seq1 = new DerSequence(
							crl.IssuerDN,
							new DerUtcTime(thisUpdateStr)
						);

						var otherRespHash = new DerSequence(
							_crypto.DigestAlgorithm,
							new DerOctetString(_crypto.Hash(kv.Key))
						);

						// Here the hash comes before the identifier sequence, and it is taken over
						// the raw CRL bytes.
						crlRefVector.Add(new DerSequence(otherRespHash, seq1));
					}
				}
			}

			var vector = new Asn1EncodableVector();

			// [0] carries CRL identifiers and [1] OCSP identifiers; when nothing matched the
			// result is an empty sequence.
			if (crlRefVector.Count > 0)
				vector.Add(new DerTaggedObject(true, 0, new DerSequence((Asn1Encodable)new DerSequence(crlRefVector))));

			if (ocspRefVector.Count > 0)
				vector.Add(new DerTaggedObject(true, 1, new DerSequence((Asn1Encodable)new DerSequence(ocspRefVector))));

			return new DerSequence(vector);
		}

		/// <summary>
		/// Keeps each existing unsigned attribute whose type matches none of newAttrs and then
		/// appends newAttrs, so repeated runs replace attributes rather than duplicate them. Signed
		/// attributes and the signature carry over unchanged.
		/// </summary>
		internal static void UpdateSignerInfo(CadesContext ctx, params Attribute[] newAttrs)
		{
			var vector = new Asn1EncodableVector();
			if (ctx.SignerInfo.UnsignedAttrs != null)
			{
				foreach (var a in ctx.SignerInfo.UnsignedAttrs)
				{
					var attr = Attribute.GetInstance(a);
					if (!Array.Exists(newAttrs, n => n.AttrType.Equals(attr.AttrType)))
					{
						vector.Add(attr);
					}
				}
			}
			foreach (var newAttr in newAttrs) vector.Add(newAttr);

			ctx.SignerInfo = new SignerInfo(
				ctx.SignerInfo.SignerID,
				ctx.SignerInfo.DigestAlgorithm,
				Attributes.GetInstance(ctx.SignerInfo.SignedAttrs),
				ctx.SignerInfo.SignatureAlgorithm,
				ctx.SignerInfo.Signature,
				new Attributes(vector)
			);

			// SignedData is rebuilt with only this SignerInfo in its signer set; any other signers
			// it held are dropped.
			ctx.SignedData = new SignedData(
				ctx.SignedData.DigestAlgorithms,
				ctx.SignedData.EncapContentInfo,
				ctx.SignedData.Certificates,
				ctx.SignedData.CRLs,
				new DerSet(ctx.SignerInfo)
			);
		}
	}
}
