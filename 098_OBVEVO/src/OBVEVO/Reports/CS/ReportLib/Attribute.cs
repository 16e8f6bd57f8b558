/*
 * Defines report attributes: a base class that holds a name, a current value, an initial value and
 * a tag, and a plain subclass that writes itself out as one XML element. Both constructors that
 * take arguments copy the given value into the current value and the initial value. Because of
 * this, Eval can fall back to the initial value when it gets blank input. ConvertToXmlElement uses
 * the lowercased name as the element tag and the value's text as its content.
 */
using System;
using System.Xml;
using OBVEVO.Domain;

namespace OBVEVO.Reports.CS.ReportLib
{
	/// <summary>
	/// Обычный неформатированный атрибут элемента документа
	/// </summary>
	public sealed class Attribute : BaseAbstractAttribute
	{
		public Attribute()
		{ }


		public Attribute(string name, object ivalue)
            : base (name, ivalue)
		{ }


		public Attribute(string name, object ivalue, object tag)
            : base(name, ivalue, tag)
		{ }


	    public override XmlElement ConvertToXmlElement(XmlDocument dom)
	    {
	        // The tag is the lowercased attribute name, e.g. "Title" gives <title>. Value must be
	        // non-null, because ToString is called on it.
	        XmlElement element = dom.CreateElement(this.Name.ToLower());
	        element.InnerText = Value.ToString();
	        return element;
	    }
	}


	/// <summary>
	/// Base attribute
	/// </summary>
	public abstract class BaseAbstractAttribute : IAttribute
	{
	    private string _name;
        private object _value;
        private object _tag;
        private object _ivalue;

	    public abstract XmlElement ConvertToXmlElement(XmlDocument dom);

	    public string Name
	    {
	        get { return _name; }
	    }

	    public object Value
	    {
	        get { return _value; }
	        set { _value = value; }
	    }

	    public object Tag
	    {
	        get { return _tag; }
	        set { _tag = value; }
	    }

	    public object Ivalue
	    {
	        get { return _ivalue; }
	        set { _ivalue = value; }
	    }

	    public BaseAbstractAttribute()
		{ }

		public BaseAbstractAttribute(string name, object ivalue)
		{
			_name = name;
			_value = ivalue;
			_ivalue = ivalue;
			// Without an explicit tag, the tag is System.Type.Missing rather than null.
			_tag = System.Type.Missing;
		}

		public BaseAbstractAttribute(string name, object ivalue, object tag)
		{
			_name = name;
			_value = ivalue;
			_ivalue = ivalue;
			_tag = tag;
		}

        /// <summary>
        /// Only null or string values are changed; a value of any other type is left as it is.
        /// Blank input (null, empty or whitespace) restores the initial value, or an empty string
        /// if that is null. Other input is stored trimmed, e.g. "  abc " becomes "abc".
        /// </summary>
        public void Eval(string val)
        {
            if (Value == null || Value.GetType() == typeof(string))
            {
                if (string.IsNullOrWhiteSpace(val))
                {
                    Value = Ivalue ?? string.Empty;
                    return;
                }
                Value = val.Trim();
            }
        }
    }
}
