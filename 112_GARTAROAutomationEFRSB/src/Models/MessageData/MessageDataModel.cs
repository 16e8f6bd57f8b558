/*
 * A narrow XML view of a MessageData document. It reads only the MessageType attribute, a court
 * decision's DecisionType Id and the publisher's Inn; other elements are not mapped.
 */
using Interop.Elrolor.Model;
using System.Xml.Serialization;
using System;
using GARTARO.AutomationEFRSB.Models.MessageData.Participants;
using static System.Windows.Forms.VisualStyles.VisualStyleElement;

namespace GARTARO.AutomationEFRSB.Models.MessageData
{
    [Serializable]
    [XmlRootAttribute("MessageData")]
    public class MessageDataModel
    {
        [XmlElement("MessageInfo")]
        public MessageModel MessageInfo { get; set; }

        [XmlElement("Publisher")]
        public BasePublisherModel PublisherInfo { get; set; }
    }

    /// <summary>
    /// Used when MessageInfo contains a CourtDecision element.
    /// </summary>
    public class ArbitralDecreeModel: BaseMessageInfoModel
    {
        [XmlElement("DecisionType")]
        public DecisionType ArbitralDecreeInfo { get; set; }
    }

    public class DecisionType
    {
        [XmlAttribute("Id")]
        public string Id { get; set; }
    }

    public abstract class BaseMessageInfoModel
    {

    }

    public class MessageModel
    {
        /// <summary>
        /// Read from an XML attribute, not from an element.
        /// </summary>
        [XmlAttribute("MessageType")]
        public string Type { get; set; }

        /// <summary>
        /// Only a CourtDecision child is mapped, and it is deserialized as ArbitralDecreeModel.
        /// </summary>
        [XmlElement("CourtDecision", typeof(ArbitralDecreeModel))]
        public BaseMessageInfoModel MessageInfo { get; set; }
    }

    /// <summary>
    /// Abstract base; a publisher is read as PublisherArbitrManagerModel_v2 when its xsi:type is
    /// "Publisher.ArbitrManager.v2".
    /// </summary>
    [XmlInclude(typeof(PublisherArbitrManagerModel_v2))]
    public abstract class BasePublisherModel
    {

    }

    [XmlType("Publisher.ArbitrManager.v2")]
    public class PublisherArbitrManagerModel_v2: BasePublisherModel
    {
        [XmlElement("Inn")]
        public string INN { get; set; }
    }
}
