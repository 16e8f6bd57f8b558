/*
 * Turns XML text into typed message objects with XmlSerializer, and reads a court act kind out of
 * a deserialized message envelope. The public string overload of ReadEnumFromXml deserializes a
 * MessageEnvelope and hands it to the private overload. That overload takes the body as a
 * CourtDecisionMessage and parses its decision type. Empty input, a body of another type and any
 * exception all give Unspecified, and exceptions are logged. DeserializeNode and
 * DeserializeDocument let exceptions reach their callers.
 */
namespace App.DocumentScanning
{
    using App.Browsing;
    using App.Efrsb.CreditorReport;
    using App.Resources;
    using global::Efrsb.Messages;
    using log4net;
    using System;
    using System.IO;
    using System.Xml;
    using System.Xml.Serialization;

    public class XmlDeserializer
    {
        /// <summary>
        /// A new XmlSerializer is built on each call; "as T" yields null when the deserialized root
        /// is not a T, and malformed XML throws to the caller.
        /// </summary>
        private static T Deserialize<T>(string xmlString) where T : class
        {
            T result;
            using (XmlReader reader = XmlReader.Create(new StringReader(xmlString)))
            {
                XmlSerializer serializer = new XmlSerializer(typeof(T));
                result = serializer.Deserialize(reader) as T;
            }
            return result;
        }

        public static CourtActKind ReadEnumFromXml(string xmlString)
        {
            if (string.IsNullOrEmpty(xmlString))
            {
                return CourtActKind.Unspecified;
            }
            try
            {
                return ReadEnumFromXml(Deserialize<MessageEnvelope>(xmlString));
            }
            catch (Exception e)
            {
                Log.Error(StringTable.DecisionTypeReadError(), e);
                return CourtActKind.Unspecified;
            }
        }
        
        private static CourtActKind ReadEnumFromXml(MessageEnvelope envelope)
        {
            CourtDecisionMessage decision = envelope?.MessageInfo?.Body as CourtDecisionMessage;
            if (decision == null)
            {
                return CourtActKind.Unspecified;
            }
            CourtActKind kind;
            // The return value of TryParse is ignored, so on a null or unmatched value kind stays
            // default(CourtActKind); the text must equal a member name or be a number.
            Enum.TryParse(decision.DecisionType?.Value.ToString(), out kind);
            return kind;
        }
        
        public static DemandMessage DeserializeNode(string decree_)
        {
            return Deserialize<DemandMessage>(decree_);
        }

        public static DecreeDocument DeserializeDocument(string decree_)
        {
            return Deserialize<DecreeDocument>(decree_);
        }

        private static readonly ILog Log = LogManager.GetLogger(typeof(XmlDeserializer));
    }
}
