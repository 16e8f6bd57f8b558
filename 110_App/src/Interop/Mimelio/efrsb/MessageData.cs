/*
 * Represents one message that converts to and from XML. By default XmlSerializer maps each public
 * property to an element of the same name, and a single static serializer serves both
 * ReadFromXmlText and ToXmlString. Because ManagerPublisher is left out of that mapping,
 * ReadFromXmlText first pulls a manager fragment out of the raw text with a regular expression,
 * renames its tags after ArbitrManagerV2 and deserializes it with a separate serializer. It then
 * attaches that manager to the message parsed from the full text.
 */
using System.Xml.Serialization;
namespace Interop.Mimelio.efrsb
{
    public class MessageData
    {
        private string A;
        private string a;
        private string B;
        private PublisherInfo yhd;
        private MessageInfo yhe;
        private BankruptInfo yhf;
        private ArbitrManagerV2 yhg;
        private System.DateTime yhh;
        private string b;
        private string C;
        public string Id
        {
            get
            {
                return this.A;
            }
            set
            {
                this.A = value;
            }
        }
        public string Number
        {
            get
            {
                return this.a;
            }
            set
            {
                this.a = value;
            }
        }
        public string CaseNumber
        {
            get
            {
                return this.B;
            }
            set
            {
                this.B = value;
            }
        }
        public PublisherInfo PublisherInfo
        {
            get
            {
                return yhd;
            }
            set
            {
                yhd = value;
            }
        }
        public MessageInfo MessageInfo
        {
            get
            {
                return yhe;
            }
            set
            {
                yhe = value;
            }
        }
        public BankruptInfo BankruptInfo
        {
            get
            {
                return yhf;
            }
            set
            {
                yhf = value;
            }
        }
        /// <summary>
        /// This property is excluded from both directions of the static serializer; only
        /// ReadFromXmlText sets it, from the separate pass, and ToXmlString never writes it.
        /// </summary>
        [XmlIgnore]
        public ArbitrManagerV2 ManagerPublisher
        {
            get
            {
                return yhg;
            }
            set
            {
                yhg = value;
            }
        }
        /// <summary>
        /// When the element is absent the value stays at DateTime.MinValue, since nothing else
        /// assigns it.
        /// </summary>
        public System.DateTime PublishDate
        {
            get
            {
                return yhh;
            }
            set
            {
                yhh = value;
            }
        }
        public string BankruptId
        {
            get
            {
                return this.b;
            }
            set
            {
                this.b = value;
            }
        }
        public string MessageGUID
        {
            get
            {
                return this.C;
            }
            set
            {
                this.C = value;
            }
        }
        public static MessageData ReadFromXmlText(string xml_text)
        {
            MessageData message;

            // Null or empty input returns null without parsing; malformed XML in either pass
            // surfaces as an InvalidOperationException from XmlSerializer.
            if (string.IsNullOrEmpty(xml_text))
            {
                message = null;
            }
            else
            {
                ArbitrManagerV2 manager = ReadManagerV2FromXml(xml_text);
                using (System.IO.StringReader reader = new System.IO.StringReader(xml_text))
                {
                    using (System.Xml.XmlReader xmlReader = System.Xml.XmlReader.Create(reader))
                    {
                        MessageData message__1 = (MessageData)xmlSerializer.Deserialize(xmlReader);
                        // Without a match the property keeps its null default.
                        if (manager != null)
                        {
                            message__1.ManagerPublisher = manager;
                        }
                        message = message__1;
                    }
                }
            }
            return message;
        }
        /// <summary>
        /// Only the first regex match is used; an empty match value means there is no fragment, and
        /// the result is null.
        /// </summary>
        private static ArbitrManagerV2 ReadManagerV2FromXml(string xmlText)
        {
            System.Text.RegularExpressions.Match managerMatch = System.Text.RegularExpressions.Regex.Match(xmlText, App.Resources.StringTable.bEy());
            ArbitrManagerV2 result;

            if (!string.IsNullOrEmpty(managerMatch.Value))
            {
                // Both Replace calls rewrite the fragment's tag text with strings formatted from
                // the name ArbitrManagerV2, so that the fragment fits what the serializer built on
                // the next line expects.
                string managerXmlText = managerMatch.Value.Replace(App.Resources.StringTable.bEZ(), string.Format(App.Resources.StringTable.bEz(), typeof(ArbitrManagerV2).Name)).Replace(App.Resources.StringTable.beA(), string.Format(App.Resources.StringTable.bea(), typeof(ArbitrManagerV2).Name));
                System.Xml.Serialization.XmlSerializer serializer = new System.Xml.Serialization.XmlSerializer(typeof(ArbitrManagerV2));
                using (System.IO.StringReader strReader = new System.IO.StringReader(managerXmlText))
                {
                    using (System.Xml.XmlReader rdr = System.Xml.XmlReader.Create(strReader))
                    {
                        result = (ArbitrManagerV2)serializer.Deserialize(rdr);
                    }
                }
            }
            else
            {
                result = null;
            }
            return result;
        }
        /// <summary>
        /// StringWriter reports UTF-16, so the XML declaration written here names that encoding
        /// even if the text is later stored as UTF-8.
        /// </summary>
        public string ToXmlString()
        {
            using (System.IO.StringWriter writer = new System.IO.StringWriter())
            {
                xmlSerializer.Serialize(writer, (object)this);
                return writer.ToString();
            }
        }

        /// <summary>
        /// XmlSerializer requires this public parameterless constructor to create instances while
        /// deserializing.
        /// </summary>
        public MessageData()
        {
        }
        /// <summary>
        /// Created once at type initialization and shared by both conversion methods.
        /// </summary>
        private static System.Xml.Serialization.XmlSerializer xmlSerializer = new System.Xml.Serialization.XmlSerializer(typeof(MessageData));
    }
}
