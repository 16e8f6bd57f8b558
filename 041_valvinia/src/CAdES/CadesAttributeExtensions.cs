using System.Collections.Generic;
using Org.BouncyCastle.Asn1;
using Org.BouncyCastle.Asn1.Cms;

namespace CAdES
{
    public static class CadesAttributeExtensions
    {
        /// <summary>
        /// Преобразует Asn1Set в словарь Attributes, учитывая, что OID там может повторяться (хотя в CMS чаще один)
        /// </summary>
        public static Dictionary<string, Org.BouncyCastle.Asn1.Cms.Attribute> ToAttributeDictionary(this Asn1Set set)
        {
            // Later attributes with the same OID overwrite earlier ones, so only the last value
            // per OID survives. A null set yields an empty dictionary rather than null.
            var dict = new Dictionary<string, Org.BouncyCastle.Asn1.Cms.Attribute>();
            if (set == null) return dict;

            foreach (Asn1Encodable obj in set)
            {
                var attr = Org.BouncyCastle.Asn1.Cms.Attribute.GetInstance(obj);
                // В строгом CMS атрибуты в Set должны быть уникальны или идти в определенном порядке,
                // но для поиска достаточно простого маппинга OID -> Attribute
                dict[attr.AttrType.Id] = attr;
            }
            return dict;
        }

        /// <summary>
        /// Преобразует коллекцию Attributes (SignedAttributes) в словарь для удобного поиска
        /// </summary>
        public static Dictionary<string, Org.BouncyCastle.Asn1.Cms.Attribute> ToAttributeDictionary(this Org.BouncyCastle.Asn1.Cms.Attributes attrs)
        {
            if (attrs == null)
                return new Dictionary<string, Org.BouncyCastle.Asn1.Cms.Attribute>();

            // Attributes в BC реализованы на базе Asn1Set
            var asn1Set = Asn1Set.GetInstance(attrs.ToAsn1Object());
            // Delegates to the Asn1Set overload, so duplicate OIDs follow the same last-one-wins
            // rule.
            return asn1Set.ToAttributeDictionary();
        }

        /// <summary>
        /// Конвертирует Asn1Set в Asn1EncodableVector (нужно для PolicyQualifierInfos)
        /// </summary>
        public static Asn1EncodableVector ToAsn1EncodableVector(this Asn1Set set)
        {
            // A null set gives an empty vector, never null; element order is kept as enumerated.
            var vector = new Asn1EncodableVector();
            if (set != null)
            {
                foreach (Asn1Encodable item in set)
                {
                    vector.Add(item);
                }
            }
            return vector;
        }
    }
}
