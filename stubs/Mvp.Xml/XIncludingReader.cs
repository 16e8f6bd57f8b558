// Stand-in for Mvp.Xml's XIncludingReader (Mvp.Xml.XInclude).
// It reads the whole document, replaces each xi:include element by the document (parse="xml",
// the default) or the text (parse="text") its href names, relative to the including file, or by
// the children of its xi:fallback when that fails, and then reads the result like any XmlReader.
// Only the constructor the callers use; xpointer is not supported.
using System;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;

namespace Mvp.Xml.XInclude
{
    public class XIncludingReader : XmlReader
    {
        private static readonly XNamespace XInclude = "http://www.w3.org/2001/XInclude";
        private static readonly XNamespace XIncludeOld = "http://www.w3.org/2003/XInclude";
        private readonly XmlReader _reader;

        public XIncludingReader(XmlReader reader)
        {
            string baseUri = reader.BaseURI;
            XDocument document;
            using (reader)
            {
                document = XDocument.Load(reader, LoadOptions.SetBaseUri);
            }
            Resolve(document.Root, baseUri, 0);
            _reader = document.CreateReader();
        }

        private static void Resolve(XElement element, string baseUri, int depth)
        {
            if (depth > 32)
            {
                throw new XmlException("XInclude nesting is too deep: " + baseUri);
            }
            foreach (var include in element.DescendantsAndSelf()
                         .Where(e => e.Name == XInclude + "include" || e.Name == XIncludeOld + "include").ToList())
            {
                include.ReplaceWith(Load(include, baseUri, depth));
            }
        }

        private static object Load(XElement include, string baseUri, int depth)
        {
            string href = (string)include.Attribute("href");
            try
            {
                var uri = string.IsNullOrEmpty(baseUri) ? new Uri(Path.GetFullPath(href)) : new Uri(new Uri(baseUri), href);
                string path = uri.IsFile ? uri.LocalPath : uri.ToString();
                if ((string)include.Attribute("parse") == "text")
                {
                    return new XText(File.ReadAllText(path));
                }
                var included = XDocument.Load(path, LoadOptions.SetBaseUri);
                Resolve(included.Root, uri.ToString(), depth + 1);
                return included.Root;
            }
            catch (Exception e) when (e is IOException || e is XmlException || e is UriFormatException || e is ArgumentException)
            {
                var fallback = include.Elements().FirstOrDefault(x => x.Name.LocalName == "fallback");
                if (fallback == null)
                {
                    throw new XmlException("XInclude: cannot include '" + href + "': " + e.Message, e);
                }
                return fallback.Nodes().ToList();
            }
        }

        public override XmlNodeType NodeType => _reader.NodeType;
        public override string LocalName => _reader.LocalName;
        public override string NamespaceURI => _reader.NamespaceURI;
        public override string Prefix => _reader.Prefix;
        public override string Value => _reader.Value;
        public override int Depth => _reader.Depth;
        public override string BaseURI => _reader.BaseURI;
        public override bool IsEmptyElement => _reader.IsEmptyElement;
        public override int AttributeCount => _reader.AttributeCount;
        public override bool EOF => _reader.EOF;
        public override ReadState ReadState => _reader.ReadState;
        public override XmlNameTable NameTable => _reader.NameTable;
        public override string GetAttribute(string name) => _reader.GetAttribute(name);
        public override string GetAttribute(string name, string namespaceURI) => _reader.GetAttribute(name, namespaceURI);
        public override string GetAttribute(int i) => _reader.GetAttribute(i);
        public override string LookupNamespace(string prefix) => _reader.LookupNamespace(prefix);
        public override bool MoveToAttribute(string name) => _reader.MoveToAttribute(name);
        public override bool MoveToAttribute(string name, string ns) => _reader.MoveToAttribute(name, ns);
        public override bool MoveToElement() => _reader.MoveToElement();
        public override bool MoveToFirstAttribute() => _reader.MoveToFirstAttribute();
        public override bool MoveToNextAttribute() => _reader.MoveToNextAttribute();
        public override bool ReadAttributeValue() => _reader.ReadAttributeValue();
        public override void ResolveEntity() => _reader.ResolveEntity();
        public override bool Read() => _reader.Read();

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                _reader.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
