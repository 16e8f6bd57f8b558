/*
 * Keeps the ordered text lines of one field location and supports deep cloning and XML persistence
 * of those lines.
 */
using System.Collections.Generic;
using System.Collections;
using System.Xml.Serialization;
using System.Xml;
using System.Xml.Schema;

namespace GALRIRIX.PrintEnvelope.CustomBlank
{
    public class TextLocation : ITextLocation, IXmlSerializable
    {
        /// <summary>
        /// MemberwiseClone alone would share _Lines with the source, so the Lines setter gives the
        /// copy its own list of cloned lines.
        /// </summary>
        public ITextLocation Clone()
        {
            ITextLocation tl = MemberwiseClone() as ITextLocation;
            List<ITextLineLocation> ls = new List<ITextLineLocation>();
            foreach (ITextLineLocation l in _Lines)
            {
                ls.Add(l.Clone());
            }
            tl.Lines = ls;
            return tl;
        }

        private ArrayList _Lines = new ArrayList();
        public TextLocation()
        {

        }
        public IList Lines
        {
            get
            {
                return _Lines;
            }
            set
            {
                // Copies the given items into a new ArrayList, so later changes to the caller's
                // list do not reach this one.
                _Lines = new ArrayList(value);
            }
        }

        public void Add(ITextLineLocation textLocation)
        {
            _Lines.Add(textLocation);
        }

        public void Remove(ITextLineLocation textLocation)
        {
            _Lines.Remove(textLocation);
        }

        public void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            info.AddValue("Lines", Lines);
        }

        #region IXmlSerializable Members

        public XmlSchema GetSchema()
        {
            return null;
        }

        /// <summary>
        /// Reads consecutive TextLineLocation elements up to the next end tag and appends them. The
        /// caller must consume the wrapping start tag before the call and its end tag after, as
        /// FieldSpecification.ReadXml does.
        /// </summary>
        public void ReadXml(XmlReader reader)
        {
            while (reader.NodeType != XmlNodeType.EndElement)
            {
                TextLineLocation textLine = new TextLineLocation();
                textLine.ReadXml(reader);
                _Lines.Add(textLine);
                reader.MoveToContent();
            }
        }

        public void WriteXml(XmlWriter writer)
        {
            // Each item is cast to TextLineLocation, so when written the list must hold only that
            // class.
            foreach (TextLineLocation textLine in _Lines)
            {
                textLine.WriteXml(writer);
            }
        }

        #endregion
    }
}
