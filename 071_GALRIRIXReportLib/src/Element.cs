/*
 * Provides the base for report elements, which form a tree of named values with XML-serializable
 * attributes. Base construction scans the concrete type's fields for ElementAttribute markers. For
 * each marked field it creates an attribute object, stores it in the field and lists it. Eval runs
 * the subclass's _Eval and then evaluates children recursively, reporting progress to an optional
 * controller that can interrupt the walk. ConvertToXmlElement turns the evaluated tree into nested
 * XML for the document's stylesheet.
 */
#region Using

using System;
using System.Reflection;
using System.Collections;

using System.Xml;
using System.Collections.Generic;
#endregion

namespace GALRIRIX.ReportLib
{
    public abstract class Element: IElement
    {
        protected string _name;
        
        protected string _value = "";
        
        protected string _desc = "";

        protected ElementKind _kind;

        protected ArrayList _attrs;
        
        protected ArrayList _children;

        /// <summary>
        /// _controller is optional; when it is null, Eval runs with no interruption checks and no
        /// progress reporting.
        /// </summary>
        internal GenerationController _controller;

        protected abstract void _Eval(object context);

        #region IElement Members

        public string Name
        {
            get
            {
                return _name;
            }
        }
        
        public string Value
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

        public string Desc
        {
            get
            {
                return _desc;
            }
        }

        public ElementKind Kind
        {
            get
            {
                return _kind;
            }
            set
            {
                _kind = value;
            }
        }

        #endregion

        #region methods

        public Element()
        {
			_Init();
        }

        public Element(string name)
        {
            _name = name;
            _Init();
        }

        public Element(string name, ElementKind kind)
        {
            _name = name;
            _kind = kind;
            _Init();
        }

        public Element(string name, ElementKind kind, string desc)
        {
            _name = name;
            _kind = kind;
            _desc = desc;
            _Init();
        }

        /// <summary>
        /// Runs from every base constructor after name, kind and desc are stored, but before the
        /// body of any subclass constructor.
        /// </summary>
        protected virtual void _Init()
        {
			_attrs = new ArrayList();
			_children = new ArrayList();

			// Reflection finds fields on the concrete type that are marked with ElementAttribute
			// and whose type implements IAttribute.
			FieldInfo[] fields = GetType().GetFields(BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public);

			foreach (FieldInfo fi in fields)
			{
				object[] attrs = fi.GetCustomAttributes(typeof(ElementAttribute), true);

				Type attrType = fi.FieldType;

				if (attrs.Length > 0 && typeof(IAttribute).IsAssignableFrom(attrType))
				{
					ElementAttribute attr = (ElementAttribute) attrs[0];

					IAttribute newAttr = null;
					// Tag stays Type.Missing unless it is set as a named argument on the marker.
					// By default the (name, value) constructor is used, and the three-argument one
					// only when a Tag is given.
					if (attr.Tag == Type.Missing)
					{
						ConstructorInfo ci = attrType.GetConstructor(new Type[]{typeof(string), typeof(object)});
						if (ci != null)
						{
							object[] param = new object[] {attr.Name, attr.Value};
							newAttr = (IAttribute) ci.Invoke(param);
						}											
					}
					else
					{
						ConstructorInfo ci = attrType.GetConstructor(new Type[]{typeof(string), typeof(object), typeof(object)});
						if (ci != null)
						{
							object[] param = new object[] {attr.Name, attr.Value, attr.Tag};
							newAttr = (IAttribute) ci.Invoke(param);
						}											
					}
					// A field whose type lacks the matching constructor is left unset and is not
					// added to _attrs.
					if (newAttr != null)
					{				
						fi.SetValue(this, newAttr);
						CreateAttribute(newAttr);
					}
				}
			}
        }

		#endregion

		#region IElement Members

        public bool HasAttributes()
        {
            return _attrs.Count > 0;
        }

        public void CreateAttribute(IAttribute attr)
        {
            _attrs.Add(attr);
        }

        public IAttribute CreateAttribute(string name, object tag)
		{
            Attribute attr = new Attribute(name, "", tag);
			CreateAttribute(attr);
			return attr;
		}

        public ICollection GetAttributes()
        {
            return _attrs;
        }

        #endregion

        #region IElement Members

        public bool HasChildElements()
        {
            return (_children.Count > 0);
        }

        public ICollection GetChildElements()
        {
            return _children;
        }

        public void AppendChild(IElement elem)
        {
            _children.Add(elem);
            // The child takes the parent's Kind, replacing any Kind it had before.
            elem.Kind = this.Kind;
        }

        #endregion

        /// <summary>
        /// Each call stops if interrupted, runs _Eval, reports any children that _Eval added, then
        /// evaluates each child recursively with one DoStep after each child.
        /// </summary>
        public void Eval(object context)
        {
            if (_controller != null && _controller.IsInterrupted())
            {
                return;
            }

            int childCount = _children.Count;

            _Eval(context); 

            // For example, 2 children before _Eval and 5 after give UpdateProcess(3), while an
            // unchanged count reports nothing.
            if (childCount != _children.Count && _controller != null)
            {
                if (_controller.IsInterrupted()) { return; }
                _controller.UpdateProcess(_children.Count - childCount);
            }

            if (HasChildElements())
            {
                foreach (object obj in _children)
                {
                    ((IElement) obj).Eval(context); 

                    if (_controller != null)
                    {
                        if (_controller.IsInterrupted()) { return; }

                        _controller.DoStep();
                    }
                }
            }
        }

        public XmlElement ConvertToXmlElement(XmlDocument dom)
        {
            // Name must be set before conversion. The tag is its lower-cased form, carrying value
            // and desc as XML attributes, followed by one child per attribute and then the
            // converted child elements.
            XmlElement elem = dom.CreateElement(Name.ToLower());

            elem.Attributes.Append(dom.CreateAttribute("value"));
            elem.Attributes["value"].Value = Value;
            elem.Attributes.Append(dom.CreateAttribute("desc"));
            elem.Attributes["desc"].Value = Desc;

            foreach (IAttribute attr in _attrs)
            {
                elem.AppendChild(attr.ConvertToXmlElement(dom));
            }

            if (HasChildElements())
            {
                foreach (IElement child in _children)
                {
                    elem.AppendChild(child.ConvertToXmlElement(dom));
                }
            }    
            return elem;
        }
    }
}
