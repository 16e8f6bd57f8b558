/*
 * Base for the nodes of a document's element tree. Each node carries a name, kind, value,
 * description, attributes and child elements; it can evaluate itself against a data model and
 * write itself as XML. During construction, _Init reflects over the concrete type's fields marked
 * with ElementAttribute and builds an attribute object for each, stores it in the field and
 * registers it. Eval runs the subclass's _Eval, which may append children, and then evaluates
 * those children recursively. Along the way it asks the optional GenerationController about
 * interruption and reports progress. ConvertToXmlElement serialises the same tree into a DOM.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Xml;

namespace OBVEVO.Reports.CS.ReportLib
{
    /// <summary>
    /// Базовый класс элемента документа
    /// </summary>
    public abstract class Element : IElement
    {
        /// <summary>
        /// Ключ элемента
        /// </summary>
        protected string _name;

        /// <summary>
        /// Тип элемента
        /// </summary>
        protected ElementKind _kind;

        /// <summary>
        /// Значение элемента по умолчанию
        /// </summary>
        protected string _value = "";

        /// <summary>
        /// Описание элемента
        /// </summary>
        protected string _desc = "";

        /// <summary>
        /// Атрибуты элемента
        /// </summary>
        protected ArrayList _attrs;

        /// <summary>
        /// Дочерние элементы
        /// </summary>
        protected ArrayList _children;

        /// <summary>
        /// Контроллер процесса
        /// </summary>
        internal GenerationController _controller;
        
        /// <summary>
        /// Возвращаем потомков.
        /// </summary>
        public IEnumerable<Element> Children => _children.ToArray().Cast<Element>();

        /// <summary>
        ///  Возвращаем атрибуты.
        /// </summary>
        public IEnumerable<IAttribute> _attrsXML => _attrs.ToArray().Cast<IAttribute>();

        /// <summary>
        /// Ключ элемента
        /// </summary>
        public string Name => _name;

        /// <summary>
        /// Значение
        /// </summary>
        public string Value
        {
            get => _value;
            set => _value = value;
        }

        /// <summary>
        /// Описание
        /// </summary>
        public string Desc => _desc;

        /// <summary>
        /// Тип элемента
        /// </summary>
        public ElementKind Kind
        {
            get => _kind;
            set => _kind = value;
        }

        /// <summary>
        /// Элемент
        /// </summary>
        public Element()
        {
            // _Init is virtual and called from the constructor. An override in a subclass
            // therefore runs before that subclass's constructor body, while only field
            // initialisers have run.
            _Init();
        }

        /// <summary>
        /// Элемент
        /// </summary>
        /// <param name="name">Ключ элемента</param>
        public Element(string name)
        {
            _name = name;
            _Init();
        }

        /// <summary>
        /// Элемент
        /// </summary>
        /// <param name="name">Ключ элемента</param>
        /// <param name="kind">тип</param>
        public Element(string name, ElementKind kind)
        {
            _name = name;
            _kind = kind;
            _Init();
        }

        /// <summary>
        /// Элемент
        /// </summary>
        /// <param name="name">Ключ элемента</param>
        /// <param name="kind">тип</param>
        /// <param name="desc">описание</param>
        public Element(string name, ElementKind kind, string desc)
        {
            _name = name;
            _kind = kind;
            _desc = desc;
            _Init();
        }

        /// <summary>
        /// Инициализация
        /// </summary>
        protected virtual void _Init()
        {
            _attrs = new ArrayList();
            _children = new ArrayList();

            // GetType() is the runtime subclass, so its annotated fields are found. Private fields
            // declared in base classes are not returned by GetFields, so only public and protected
            // inherited fields take part.
            FieldInfo[] fields = GetType().GetFields(BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Public);
            foreach (FieldInfo field in fields)
            {
                object[] annot = field.GetCustomAttributes(typeof(ElementAttribute), true);
                Type fieldType = field.FieldType;

                // A field takes part only if it carries ElementAttribute and its declared type
                // implements IAttribute.
                if (annot.Length > 0 && typeof(IAttribute).IsAssignableFrom(fieldType))
                {
                    ElementAttribute elementAttr = (ElementAttribute)annot[0];
                    IAttribute attr = null;

                    // Tag defaults to Type.Missing in ElementAttribute. While it is unchanged, a
                    // (string, object) constructor gets Name and Value; otherwise a (string,
                    // object, object) constructor also receives Tag.
                    if (Type.Missing == elementAttr.Tag)
                    {
                        ConstructorInfo ci = fieldType.GetConstructor(new Type[] { typeof(string), typeof(object) });
                        if (ci != null)
                        {
                            object[] ctorParams = { elementAttr.Name, elementAttr.Value };
                            attr = (IAttribute)ci.Invoke(ctorParams);
                        }
                    }
                    else
                    {
                        ConstructorInfo ci = fieldType.GetConstructor(new Type[] { typeof(string), typeof(object), typeof(object) });
                        if (ci != null)
                        {
                            object[] ctorParams = { elementAttr.Name, elementAttr.Value, elementAttr.Tag };
                            attr = (IAttribute)ci.Invoke(ctorParams);
                        }
                    }
                    // If the needed constructor is missing, the field stays unset and no attribute
                    // is registered, with no error.
                    if (attr != null)
                    {
                        field.SetValue(this, attr);
                        // Registration order follows GetFields, which promises no particular
                        // order; that order sets the order of attribute nodes in
                        // ConvertToXmlElement.
                        CreateAttribute(attr);
                    }
                }
            }
        }

        /// <summary>
        /// Проверяем наличие атрибутов.
        /// </summary>
        /// <returns>Да/Нет</returns>
        public bool HasAttributes()
        {
            return _attrs.Count > 0;
        }

        /// <summary>
        /// Добавляем атрибут.
        /// </summary>
        /// <param name="attr">атрибут</param>
        public void CreateAttribute(IAttribute attr)
        {
            _attrs.Add(attr);
        }

        /// <summary>
        /// Выполняем создание атрибута.
        /// </summary>
        /// <param name="name">Ключ</param>
        /// <param name="tag">Тег</param>
        public IAttribute CreateAttribute(string name, object tag)
        {
            // The new attribute has the given name, an empty value and the tag. It is both
            // registered and returned, so the caller can fill it in.
            Attribute tempAttrs = new Attribute(name, "", tag);
            CreateAttribute(tempAttrs);
            return tempAttrs;
        }

        /// <summary>
        /// Выполняем получение атрибутов.
        /// </summary>
        public ICollection GetAttributes()
        {
            return _attrs;
        }

        /// <summary>
        /// Проверяем наличие потомков.
        /// </summary>
        public bool HasChildElements()
        {
            return _children.Count > 0;
        }

        /// <summary>
        /// Получаем список потомков.
        /// </summary>
        /// <returns>Список</returns>
        public ICollection GetChildElements()
        {
            return _children;
        }

        /// <summary>
        /// Выполняем присоединение элемента.
        /// </summary>
        /// <param name="elem">элемент</param>
        public void AppendChild(IElement elem)
        {
            _children.Add(elem);
            // The child takes the parent's current Kind and loses its own, so children of a USER
            // element count as USER. A later change to the parent's Kind is not passed down.
            elem.Kind = Kind;
        }

        /// <summary>
        /// Производит вычисления.
        /// </summary>
        /// <param name="context">модель данных</param>
        public void Eval(object context, bool showProgress = true)
        {
            // Without a controller the evaluation always runs to the end; with one, an interrupted
            // run returns before doing any work.
            if (_controller?.IsInterrupted() ?? false)
            {
                return;
            }
           
            // The count taken before _Eval measures how many children it appended: 2 before and 7
            // after reports UpdateProcess(5).
            int childsBefore = _children.Count;
            _Eval(context);
            if (childsBefore != _children.Count && _controller != null)
            {
                if (_controller.IsInterrupted())
                {
                    return;
                }
                if (showProgress)
                {
                    _controller.UpdateProcess(_children.Count - childsBefore);
                }
            }

            if (HasChildElements())
            {
                // Children are evaluated in order, each recursively with its own controller. Only
                // this element's controller is asked after each child, to stop early or to count
                // one DoStep.
                foreach (IElement elem in _children)
                {
                    elem.Eval(context, showProgress);

                    if (_controller != null)
                    {
                        if (_controller.IsInterrupted())
                        {
                            return;
                        }
                        if (showProgress)
                        {
                            _controller.DoStep();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Производит вычисления.
        /// </summary>
        /// <param name="context">модель данных</param>
        public void EvalXML(object context)
        {
            if (_controller?.IsInterrupted() ?? false)
            {
                return;
            }
            
            int childsBefore = _children.Count;
            _Eval(context);
            // Works like Eval but reports no progress at this level; children go through Eval with
            // showProgress left true, so they still report through their own controllers.
            if (childsBefore != _children.Count && (_controller?.IsInterrupted() ?? false))
            {
                return;
            }

            if (HasChildElements())
            {
                foreach (IElement elem in _children)
                {
                    elem.Eval(context);

                    if (_controller?.IsInterrupted() ?? false)
                    {
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Выполняем вычисления элемента
        /// </summary>
        /// <param name="context">модель данных</param>
        protected abstract void _Eval(object context);

        /// <summary>
        /// Преобразует элемент в XML-элемент
        /// </summary>
        /// <param name="dom">форма</param>
        public XmlElement ConvertToXmlElement(XmlDocument dom)
        {
            // The tag is the lower-cased Name, so Name must be non-null and still a valid XML name
            // after lower-casing.
            XmlElement elem = dom.CreateElement(Name.ToLower());

            elem.Attributes.Append(dom.CreateAttribute("value"));
            // value and desc are always written, even when empty. Attribute nodes are appended
            // before child element nodes.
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
