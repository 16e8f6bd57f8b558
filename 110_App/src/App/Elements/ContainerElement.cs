/*
 * Builds a tree of report elements in which each container owns leaf records in NodeList and
 * nested containers in ChildElements. During construction, reflection turns each field marked with
 * ElementAttribute into a leaf record and attaches it. Write applies content through the abstract
 * ApplyValue, reports growth of ChildElements to Tracker, and then writes each nested container.
 * Whenever Tracker.Validate() returns true, the walk stops. ToXml renders the container, its
 * leaves and its nested containers as one element.
 */
using System;
using System.Linq;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using System.Xml;
using App.Adapters;
using App.Appointments;
using App.Import;
using App.Resources;

namespace App.Elements
{
    public abstract class ContainerElement : IHierarchyNode
    {
        protected string Name;

        protected string PrefixText = StringTable.ao();

        protected string SuffixText = StringTable.ao();

        protected ToggleState Scope;

        /// <summary>
        /// Leaf records in attach order; ToXml emits them before the nested containers.
        /// </summary>
        protected ArrayList NodeList;

        /// <summary>
        /// Nested containers added through Merge; HasErrors and GetErrors report on this list.
        /// </summary>
        protected ArrayList ChildElements;

        internal ReportGenerator Tracker;

        protected abstract void ApplyValue(object content);

        public IEnumerable<ContainerElement> Elements
        {
            get { return ChildElements.ToArray().Cast<ContainerElement>(); }
        }

        public IEnumerable<IRecordAccessor> Nodes
        {
            get { return NodeList.ToArray().Cast<IRecordAccessor>(); }
        }

        public string GetName() { return Name; }

        public string GetTitle() { return PrefixText; }
        /// <summary>
        /// Sets the text ToXml writes into the first attribute through GetTitle; Name is not
        /// changed.
        /// </summary>
        public void SetName(string text) { PrefixText = text; }

        public string GetCaption() { return SuffixText; }

        public ToggleState GetMode() { return Scope; }
        public void SetMode(ToggleState mode) { Scope = mode; }

        public ContainerElement() { CreateAttributedChildren(); }

        public ContainerElement(string name) { Name = name; CreateAttributedChildren(); }

        public ContainerElement(string name, ToggleState scope) { Name = name; Scope = scope; CreateAttributedChildren(); }

        public ContainerElement(string name, ToggleState scope, string suffix) { Name = name; Scope = scope; SuffixText = suffix; CreateAttributedChildren(); }

        protected virtual void CreateAttributedChildren()
        {
            NodeList = new ArrayList();
            ChildElements = new ArrayList();
            // This runs from the base constructors, after derived field initializers but before a
            // derived constructor body. A later assignment in that body therefore replaces the
            // node while the original stays in NodeList. Private fields declared in base classes
            // are not returned by GetFields here.
            foreach (var field in GetType().GetFields(BindingFlags.Instance
                                                    | BindingFlags.Public | BindingFlags.NonPublic))
            {
                // Only fields whose declared type implements IRecordAccessor are filled, and only
                // the first attribute on a field is used.
                var attributes = field.GetCustomAttributes(typeof(ElementAttribute), inherit: true);
                var fieldType = field.FieldType;
                if (attributes.Length > 0 && typeof(IRecordAccessor).IsAssignableFrom(fieldType))
                {
                    var attribute = (ElementAttribute)attributes[0];
                    IRecordAccessor node = null;
                    // This is a reference comparison with the Type.Missing singleton. Both
                    // ElementAttribute constructors set ExtraValue to it, so the three-argument
                    // constructor is chosen only when ExtraValue is assigned in the attribute
                    // usage.
                    if (attribute.ExtraValue == Type.Missing)
                    {
                        var constructor = fieldType.GetConstructor(new Type[] { typeof(string), typeof(object) });
                        if (constructor != null)
                        {
                            object[] arguments = new object[] { attribute.Name, attribute.Value };
                            node = (IRecordAccessor)constructor.Invoke(arguments);
                        }
                    }
                    else
                    {
                        var constructor = fieldType.GetConstructor(new Type[] { typeof(string), typeof(object), typeof(object) });
                        if (constructor != null)
                        {
                            object[] arguments = new object[] { attribute.Name, attribute.Value, attribute.ExtraValue };
                            node = (IRecordAccessor)constructor.Invoke(arguments);
                        }
                    }

                    // A field type without the matching constructor leaves the field null and
                    // unattached.
                    if (node != null)
                    {
                        field.SetValue(this, node);
                        Attach(node);
                    }
                }
            }
        }

        public bool IsEnabled()
        {
            return NodeList.Count > 0;
        }

        public void Attach(IRecordAccessor node)
        {
            NodeList.Add(node);
        }

        public IRecordAccessor Create(string name, object value)
        {
            // The new leaf is attached right away and also returned, so the caller can keep a
            // reference to it.
            var element = new XmlFieldElement(name, StringTable.ao(), value);
            Attach(element);
            return element;
        }

        public ICollection GetChildren() { return NodeList; }

        public bool HasErrors()
        {
            return (ChildElements.Count > 0);
        }

        public ICollection GetErrors()
        {
            return ChildElements;
        }

        public void Merge(IHierarchyNode child)
        {
            ChildElements.Add(child);
            // The mode is copied once, at merge time; later SetMode calls on this container do not
            // reach the child.
            child.SetMode(GetMode());
        }

        public void Write(object content, bool step = true)
        {
            if (Tracker != null)
            {
                if (Tracker.Validate())
                {
                    return;
                }
            }

            // Comparing counts around ApplyValue tells how many nested containers it added.
            // Growing from 2 to 5 sends ScrollTo(3), and a shrinking list sends a negative count.
            var before = ChildElements.Count;
            ApplyValue(content);
            var after = ChildElements.Count;

            if (before != after)
            {
                if (Tracker != null)
                {
                    if (Tracker.Validate())
                    {
                        return;
                    }

                    if (step)
                    {
                        Tracker.ScrollTo(after - before);
                    }
                }
            }

            if (HasErrors())
            {
                // Each nested container runs its own Write against its own Tracker, which Merge
                // does not assign. With step true, Tracker.Close follows every child.
                foreach (IHierarchyNode item in ChildElements)
                {
                    item.Write(content, step);

                    if (Tracker != null)
                    {
                        if (Tracker.Validate())
                        {
                            return;
                        }

                        if (step)
                        {
                            Tracker.Close();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Same walk as Write, but without ScrollTo or Close at this level. The nested containers
        /// are still written with step true.
        /// </summary>
        public void ApplyRecursiveDefault(object content)
        {
            if (Tracker?.Validate() ?? false)
            {
                return;
            }

            var before = ChildElements.Count;
            ApplyValue(content);
            var after = ChildElements.Count;

            if (before != after)
            {
                if (Tracker?.Validate() ?? false)
                {
                    return;
                }
            }

            if (HasErrors())
            {
                foreach (IHierarchyNode item in ChildElements)
                {
                    item.Write(content, true);

                    if (Tracker?.Validate() ?? false)
                    {
                        return;
                    }
                }
            }
        }

        public XmlElement ToXml(XmlDocument document)
        {
            XmlElement element = document.CreateElement(GetName().ToLower());

            // Both attributes are always present, carrying the title and caption text even when
            // they are empty.
            element.Attributes.Append(document.CreateAttribute(StringTable.Oi()));
            element.Attributes[StringTable.Oi()].Value = GetTitle();
            element.Attributes.Append(document.CreateAttribute(StringTable.dIn()));
            element.Attributes[StringTable.dIn()].Value = GetCaption();

            foreach (IRecordAccessor node in NodeList)
            {
                element.AppendChild(node.ToXml(document));
            }

            if (HasErrors())
            {
                foreach (IHierarchyNode child in ChildElements)
                {
                    element.AppendChild(child.ToXml(document));
                }
            }

            return element;
        }
    }

}

namespace App.Appointments
{
    [AttributeUsage(AttributeTargets.Field)]
    public class ElementAttribute : System.Attribute
    {
        public string Name;
        public object Value;
        public object ExtraValue;

        public ElementAttribute(string name, object value)
        {
            Name = name;
            Value = value;
            ExtraValue = Type.Missing;
        }

        public ElementAttribute(string path, string content)
        {
            Name = path;
            Value = content;
            ExtraValue = Type.Missing;
        }
    }
}
