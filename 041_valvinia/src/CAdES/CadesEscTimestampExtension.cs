/*
 * Adds a timestamp over the signature and its CAdES-C references. Apply joins the signature value
 * with the DER encodings of selected unsigned attributes and asks each configured TSA URL in turn
 * for a token over those bytes. It stores the first token received as an unsigned attribute,
 * replacing any earlier one of that type. UpdateContext then rebuilds SignerInfo and SignedData,
 * so SignedData must already be set even though Apply checks only SignerInfo.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Org.BouncyCastle.Asn1;
using Org.BouncyCastle.Asn1.Cms;
using Org.BouncyCastle.Asn1.Esf;
using Org.BouncyCastle.Asn1.Ocsp;
using Org.BouncyCastle.Asn1.Pkcs;
using Org.BouncyCastle.Asn1.X509;
using Attribute = Org.BouncyCastle.Asn1.Cms.Attribute;
using SignerInfo = Org.BouncyCastle.Asn1.Cms.SignerInfo;
using SignedData = Org.BouncyCastle.Asn1.Cms.SignedData;

namespace CAdES
{
	public sealed class CadesEscTimestampExtension : ICadesExtension
	{
		private readonly List<string> _tsaUrls;
		private readonly ICryptoProvider _crypto;


		public CadesEscTimestampExtension(IEnumerable<string> tsaUrls, ICryptoProvider crypto)
		{
			_tsaUrls = new List<string>(tsaUrls);
			_crypto = crypto;
		}

		public void Apply(CadesContext ctx)
		{
			if (ctx.SignerInfo == null)
				throw new Exception("CAdES-C требует наличия SignerInfo");

			var tsData = new List<byte>();

			// 1. Подпись (signature)
			byte[] signatureValue = ctx.SignerInfo.Signature.GetOctets();
			tsData.AddRange(signatureValue);

			// 2. Штамп времени подписи и разделы CAdES-C: CertificateRefs, RevocationRefs
			var mandatoryRefOids = new DerObjectIdentifier[]
			{
				new DerObjectIdentifier("1.2.840.113549.1.9.16.2.14"), // id-aa-signatureTimeStampToken
				new DerObjectIdentifier("1.2.840.113549.1.9.16.2.21"), // id-aa-ets-certificateRefs
				new DerObjectIdentifier("1.2.840.113549.1.9.16.2.22"), // id-aa-ets-revocationRefs
			};
			// Bytes follow the order of this OID array, not the order of the attributes. Each
			// match adds its DER type followed by its DER value set, and a type that is absent
			// adds nothing.
			foreach (var oid in mandatoryRefOids)
			{
				foreach (Asn1Encodable encodable in ctx.SignerInfo.UnsignedAttrs)
				{
					var attr = Attribute.GetInstance(encodable);
					if (attr.AttrType.Equals(oid))
					{
						using (var ms = new MemoryStream())
						{
							var typeBytes = attr.AttrType.GetDerEncoded();
							ms.Write(typeBytes, 0, typeBytes.Length);
							var valuesBytes = attr.AttrValues.GetDerEncoded();
							ms.Write(valuesBytes, 0, valuesBytes.Length);
							tsData.AddRange(ms.ToArray());
						}
					}
				}
			}

			byte[] dataToTimestamp = tsData.ToArray();

			// 3. Запрос к TSA
			Org.BouncyCastle.Tsp.TimeStampToken token = null;
			Exception exc = null;
			// URLs are tried in list order and the first success stops the loop. If every URL
			// fails, the last caught exception becomes the inner exception; with no URLs it is
			// null.
			foreach (var url in _tsaUrls)
			{
				try
				{
					token = TsaClient.GetTimeStampToken(url, dataToTimestamp, _crypto, ctx);
					break;
				}
				catch (Exception e)
				{
					exc = e;
				}
			}
			if (token == null)
				throw new Exception("Не удалось получить TSP ни от одного сервера", exc);

			// 4. Вставка в SignerInfo.UnsignedAttrs как escTimeStamp
			var unsignedAttrs = new Asn1EncodableVector();

			var existingAttrs = CadesAttributeExtensions.ToAsn1EncodableVector(ctx.SignerInfo.UnsignedAttrs);
			foreach (var a in existingAttrs)
			{
				var existingAttr = Attribute.GetInstance(a);
				// Removing any earlier attribute of this type means a rerun leaves a single
				// timestamp of this kind.
				if (existingAttr.AttrType.Id != "1.2.840.113549.1.9.16.2.25")
					unsignedAttrs.Add(existingAttr);
			}
			unsignedAttrs.Add(new Attribute(
				new DerObjectIdentifier("1.2.840.113549.1.9.16.2.25"),
				new DerSet(Asn1Object.FromByteArray(token.GetEncoded()))
			));

			UpdateContext(ctx, unsignedAttrs);
		}

		/// <summary>
		/// Rebuilds SignerInfo with the new unsigned attributes and everything else unchanged, then
		/// rebuilds SignedData with that SignerInfo as its only signer.
		/// </summary>
		private void UpdateContext(CadesContext ctx, Asn1EncodableVector unsignedAttrs)
		{
			ctx.SignerInfo = new SignerInfo(
				ctx.SignerInfo.SignerID,
				ctx.SignerInfo.DigestAlgorithm,
				Attributes.GetInstance(ctx.SignerInfo.SignedAttrs),
				ctx.SignerInfo.SignatureAlgorithm,
				ctx.SignerInfo.Signature,
				new Attributes(unsignedAttrs)
			);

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
