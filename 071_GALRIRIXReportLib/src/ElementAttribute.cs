#region Using

using System;
using System.Reflection;

using System.Xml;

#endregion

namespace GALRIRIX.ReportLib
{
    /// <summary>
    /// описывает атрибут элемента (для использования в Element.)
    /// </summary>
    [AttributeUsage (AttributeTargets.Field)]
    public class ElementAttribute : System.Attribute
    {
// public
        /// <summary>
        /// имя атрибута
        /// </summary>
        public string Name;

        /// <summary>
        /// значение атрибута по-умолчанию
        /// </summary>
        public object Value;

        /// <summary>
        /// ?
        /// </summary>
        public object Tag;
        //------------------------------------------

        /// <summary>
        /// конструктор
        /// </summary>
        /// <param name="name">имя атрибута</param>
        /// <param name="ivalue">значение атрибута по-умолчанию</param>
        public ElementAttribute (string name, object ivalue)
        {
            Name  = name;
            Value = ivalue;
            Tag   = System.Type.Missing;
        }

        /// <summary>
        /// конструктор
        /// </summary>
        /// <param name="name">имя атрибута</param>
        /// <param name="ivalue">значение атрибута по-умолчанию</param>
        public ElementAttribute(string name, string ivalue)
        {
            Name  = name;
            Value = ivalue;
            Tag   = System.Type.Missing;
        }
    }

    /// <summary>
    /// базовый абстрактный класс атрибута элемента
    /// </summary>
    public abstract class BaseAbstractAttribute : IAttribute
    {
// private
        /// <summary>
        /// имя атрибута
        /// </summary>
        private string _name;
        /// <summary>
        /// значение атрибута
        /// </summary>
        private object _value;
        /// <summary>
        /// ? 
        /// </summary>
        private object _tag;

        /// <summary>
        /// Each subclass decides how its value is written as XML.
        /// </summary>
        public abstract XmlElement ConvertToXmlElement(XmlDocument dom);

        //-----------------------------------

        #region IAttribute Members

        public string Name
        {
            get
            {
                return _name;
            }
        }

        public object Value
        {
            get
            {
                return _value;
            }
            set
            {
                _value = value;
            }
        }

        public object Tag
        {
            get
            {
                return _tag;
            }
            set
            {
                _tag = value;
            }
        }

        #endregion

        /// <summary>
        /// конструктор
        /// </summary>
        public BaseAbstractAttribute()
        {}

        /// <summary>
        /// конструктор
        /// </summary>
        /// <param name="name">имя атрибута</param>
        /// <param name="ivalue">значение атрибута по-умолчанию</param>
        public BaseAbstractAttribute(string name, object ivalue)
        {
            _name = name;
            _value = ivalue;
            // Type.Missing as tag tells Element._Init to use the two-argument constructor.
            _tag = System.Type.Missing;
        }
        
        /// <summary>
        /// конструктор
        /// </summary>
        /// <param name="name">имя атрибута</param>
        /// <param name="ivalue">значение атрибута по-умолчанию</param>
        /// <param name="tag">?</param>
        public BaseAbstractAttribute(string name, object ivalue, object tag)
        {
            _name = name;
            _value = ivalue;
            _tag = tag;
        }

        /// <summary>
        /// A blank or whitespace-only input leaves the current value unchanged; anything else is
        /// stored trimmed.
        /// </summary>
        public void Eval(string val)
        {
            if (val.Trim() != string.Empty)
            {
                Value = val.Trim();
            }
        }      
    }

    /// <summary>
    /// конкретный класс атрибута элемента 
    /// </summary>
    public sealed class Attribute : BaseAbstractAttribute
    {
        /// <summary>
        /// конструктор
        /// </summary>
        public Attribute()
        {}

        /// <summary>
        /// конструктор
        /// </summary>
        /// <param name="name">имя атрибута</param>
        /// <param name="ivalue">значение атрибута по-умолчанию</param>
        public Attribute(string name, object ivalue):base(name, ivalue)
        { }

        
        /// <summary>
        /// конструктор
        /// </summary>
        /// <param name="name">имя атрибута</param>
        /// <param name="ivalue">значение атрибута по-умолчанию</param>
        /// <param name="tag">?</param>
        public Attribute(string name, object ivalue, object tag):base(name, ivalue, tag)
        { }

        public override XmlElement ConvertToXmlElement(XmlDocument dom)
        {
            XmlElement el = dom.CreateElement(Name.ToLower());
            // Throws if Value is null.
            el.InnerText = Value.ToString();
            return el;
        }
    }

    /// <summary>
    /// класс атрибута элемента - преформатированный текст
    /// </summary>
    public sealed class AttributePreformattedText : BaseAbstractAttribute
    {
        /// <summary>
        /// конструктор
        /// </summary>
        public AttributePreformattedText()
        {}

        /// <summary>
        /// конструктор
        /// </summary>
        /// <param name="name">имя атрибута</param>
        /// <param name="ivalue">значение атрибута по-умолчанию</param>
        public AttributePreformattedText(string name, object ivalue):base(name, ivalue)
        { }
        
        /// <summary>
        /// конструктор
        /// </summary>
        /// <param name="name">имя атрибута</param>
        /// <param name="ivalue">значение атрибута по-умолчанию</param>
        /// <param name="tag">?</param>
        public AttributePreformattedText(string name, object ivalue, object tag):base(name, ivalue, tag)
        {}

        /// <summary>
        /// Each CRLF-separated line becomes its own &lt;p&gt;. E.g. "a\r\nb" gives
        /// &lt;p&gt;a&lt;/p&gt;&lt;p&gt;b&lt;/p&gt;, and a trailing CRLF adds an empty &lt;p&gt;.
        /// </summary>
        public override XmlElement ConvertToXmlElement(XmlDocument dom)
        {
			XmlElement elem = dom.CreateElement(Name.ToLower());

			string text = Value.ToString();
			XmlElement node = dom.CreateElement("p");

            int start = 0;
            int pos = text.IndexOf("\r\n", 0);
            while (pos != -1)
            {
                node.InnerText = text.Substring(start, pos - start);
				elem.AppendChild(node);
                node = dom.CreateElement("p");
                // Skip the two characters of "\r\n".
                start = pos + 2;
                pos = text.IndexOf("\r\n", start);
            }

			node.InnerText = text.Substring(start);
			elem.AppendChild(node);

			return elem;
        }
        
    }
}
