// Stand-in for OpenXmlPowerTools: the XML names the callers use and
// the part reader GetXDocument, with only the members the callers use.
using System.IO;
using System.Xml.Linq;
using DocumentFormat.OpenXml.Packaging;

namespace OpenXmlPowerTools
{
    /// <summary>Dublin Core names of a package's core properties.</summary>
    public static class DC
    {
        public static readonly XNamespace dc = "http://purl.org/dc/elements/1.1/";
        public static readonly XName title = dc + "title";
    }

    public static class Xhtml
    {
        public static readonly XNamespace xhtml = "http://www.w3.org/1999/xhtml";
        public static readonly XName html = xhtml + "html";
        public static readonly XName head = xhtml + "head";
        public static readonly XName title = xhtml + "title";
        public static readonly XName style = xhtml + "style";
        public static readonly XName body = xhtml + "body";
        public static readonly XName p = xhtml + "p";
        public static readonly XName span = xhtml + "span";
        public static readonly XName br = xhtml + "br";
        public static readonly XName table = xhtml + "table";
        public static readonly XName tr = xhtml + "tr";
        public static readonly XName td = xhtml + "td";
        public static readonly XName img = xhtml + "img";
        public static readonly XName meta = xhtml + "meta";
    }

    public static class NoNamespace
    {
        public static readonly XName src = "src";
        public static readonly XName alt = "alt";
        public static readonly XName style = "style";
        public static readonly XName @class = "class";
        public static readonly XName charset = "charset";
    }

    public static class PtOpenXmlExtensions
    {
        /// <summary>The part's XML as it is now in the package.</summary>
        public static XDocument GetXDocument(this OpenXmlPart part)
        {
            using (var stream = part.GetStream(FileMode.Open, FileAccess.Read))
            {
                return XDocument.Load(stream);
            }
        }
    }
}
