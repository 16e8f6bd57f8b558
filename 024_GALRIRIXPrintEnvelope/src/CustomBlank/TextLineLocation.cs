/*
 * Stores where one text line of a field sits: X, Y, length and an enabled flag. Each setter skips
 * an unchanged value, records the change with History under the property name, and raises
 * OnChange, which TextLineShape handles by selecting itself and repainting. The XML methods read
 * and write the four values in a fixed order without touching history or events.
 */
using System;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Xml;

namespace GALRIRIX.PrintEnvelope.CustomBlank
{
    public class TextLineLocation : ITextLineLocation, IXmlSerializable
    {

        #region ITextLineLocation Members
        private EventHandler _EventOnChange = delegate { };
        public event EventHandler OnChange
        {
            add { _EventOnChange += value; }
            remove { _EventOnChange -= value; }
        }

        private Single _X;
        public Single X
        {
            get
            {
                return _X;
            }
            set
            {
                if (_X != value)
                {
                    History.Instance.AddHistoryItem(this, "X", _X, value);
                    _X = value;
                    RaiseOnChanged();

                }
            }
        }

        private Single _Y;
        public Single Y
        {
            get
            {
                return _Y;
            }
            set
            {
                if (_Y != value)
                {
                    History.Instance.AddHistoryItem(this, "Y", _Y, value);
                    _Y = value;
                    RaiseOnChanged();
                }
            }
        }

        /// <summary>
        /// A new line starts 50 units long. The XML element for this value is spelled Lenght, while
        /// the history entry uses the property name Length, which reflection needs for undo.
        /// </summary>
        private Single _Lenght=50;
        public Single Length
        {
            get
            {
                return _Lenght;
            }
            set
            {
                if (_Lenght != value)
                {
                    History.Instance.AddHistoryItem(this, "Length", _Lenght, value);
                    _Lenght = value;
                    RaiseOnChanged();
                }
            }
        }

        private Boolean _Enabled;
        public Boolean Enabled
        {
            get
            {
                return _Enabled;
            }
            set
            {
                if (_Enabled != value)
                {
                    History.Instance.AddHistoryItem(this, "Enabled", _Enabled, value);
                    _Enabled = value;
                    RaiseOnChanged();
                }
            }
        }

        /// <summary>
        /// Raises OnChange with nothing changed, so subscribers react as they would to an edit;
        /// TextLineShape, for example, selects itself and repaints.
        /// </summary>
        public void Select()
        {
            RaiseOnChanged();
        }
        #endregion

        #region IXmlSerializable Members

        private void RaiseOnChanged()
        {
            if (_EventOnChange != null)
                _EventOnChange(this, new EventArgs());
        }

        public XmlSchema GetSchema()
        {
            return null;
        }

        /// <summary>
        /// Expects exactly X, Y, Lenght and Enabled in that order, and throws on a missing element
        /// or an unparsable value. Values go straight into the fields, so loading adds no history
        /// and raises no events. Single.Parse here and ToString in WriteXml both use the current
        /// culture.
        /// </summary>
        public void ReadXml(XmlReader reader)
        {
            reader.ReadStartElement("TextLineLocation");
            _X = Single.Parse(reader.ReadElementString("X"));
            _Y = Single.Parse(reader.ReadElementString("Y"));
            _Lenght = Single.Parse(reader.ReadElementString("Lenght"));
            _Enabled = Boolean.Parse(reader.ReadElementString("Enabled"));
            reader.ReadEndElement();
        }

        public void WriteXml(XmlWriter writer)
        {
            writer.WriteStartElement("TextLineLocation");
            writer.WriteElementString("X", X.ToString());
            writer.WriteElementString("Y", Y.ToString());
            writer.WriteElementString("Lenght", Length.ToString());
            writer.WriteElementString("Enabled", Enabled.ToString());
            writer.WriteEndElement();
        }

        #endregion

        /// <summary>
        /// Every field except the OnChange delegate is a value type, and the delegate is copied
        /// too, so the clone starts with the source's subscribers.
        /// </summary>
        public ITextLineLocation Clone()
        {
            return MemberwiseClone() as ITextLineLocation;
        }
    }
}
