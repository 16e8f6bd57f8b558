// Stand-in for fASN1.NET, an ASN.1 (DER) reader. Only the members the callers use (reading the time
// of a timestamp token): the DER tree as tags with children, generalized times with their text. The
// parsing is done by BouncyCastle.
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Org.BouncyCastle.Asn1;

namespace fASN1.NET
{
    public static class Asn1Serializer
    {
        public static Tags.Tag Deserialize(byte[] der)
        {
            return Convert(Asn1Object.FromByteArray(der));
        }

        public static string TagToString(Tags.Tag tag)
        {
            return tag.ToString();
        }

        private static Tags.Tag Convert(Asn1Encodable node)
        {
            switch (node)
            {
                case Asn1GeneralizedTime time:
                    return new Tags.GeneralizedTime(Encoding.ASCII.GetBytes(time.TimeString));
                case Asn1Sequence sequence:
                    return new Tags.Tag("SEQUENCE", null, sequence.Cast<Asn1Encodable>().Select(Convert));
                case Asn1Set set:
                    return new Tags.Tag("SET", null, set.Cast<Asn1Encodable>().Select(Convert));
                case Asn1TaggedObject tagged:
                    return new Tags.Tag("[" + tagged.TagNo + "]", null, new[] { Convert(tagged.GetBaseObject()) });
                default:
                    var obj = node.ToAsn1Object();
                    return new Tags.Tag(obj.GetType().Name, obj.GetEncoded(), Enumerable.Empty<Tags.Tag>());
            }
        }
    }
}

namespace fASN1.NET.Tags
{
    public class Tag
    {
        public string Name { get; }
        public byte[] Content { get; }
        public IList<Tag> Children { get; }

        public Tag(string name, byte[] content, IEnumerable<Tag> children)
        {
            Name = name;
            Content = content;
            Children = children.ToList();
        }

        public override string ToString()
        {
            return Name + (Children.Count == 0 ? "" : " { " + string.Join(", ", Children) + " }");
        }
    }

    public class GeneralizedTime : Tag
    {
        public GeneralizedTime(byte[] content) : base("GeneralizedTime", content, Enumerable.Empty<Tag>())
        {
        }

        public override string ToString()
        {
            return Name + " " + Encoding.ASCII.GetString(Content);
        }
    }
}
