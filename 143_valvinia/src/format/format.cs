/*
 * Converts objects between types through two contracts: a source that copies itself into a target
 * (ICopyTo) or a target that fills itself from a source (ICopyFrom). Each entry point builds the
 * target with its parameterless constructor and leaves the field transfer to the interface method.
 * List overloads repeat this for each element. Deserialize reads XML whose root may be one of
 * several known types, picks that type from the root element name, then casts the result or copies
 * it into T_to.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Xml = System.Xml.Serialization;
using IO = System.IO;

namespace valvinia.format
{
    /// <summary>
    /// Реализует конвертирование объектов с приведением назначения типа
    /// [Тип-назначение] [T_to] var_to = Format.To[T_to, T_from]([T_from] var_from);
    /// </summary>
    public static class CopyTo<T_to> where T_to : new()
    {
        /// <summary>
        /// По схеме Тип_назначения = Тип_назначения.To[тип_назначения](var текущий);
        /// </summary>
        public static T_to From(valvinia.format.ICopyTo<T_to> from)
        {
            // A null source yields default(T_to) instead of an empty object.
            if (null == from) return default(T_to);
            var to = new T_to();
            from.CopyTo(to);
            return to;
        }

        public static List<T_to> From<T_from>(IEnumerable<T_from> from)
            where T_from : valvinia.format.ICopyTo<T_to>
        {
            if (null == from) return null;
            var to = new List<T_to>();
            // Each element goes through From, so null elements become default entries and the list
            // keeps the input's count and order.
            foreach (var var in from) to.Add(From(var));
            return to;
        }

        public static T_to Deserialize(string xml, Type[] knownTypes)
        {
            Type xmlRoot = null;
            using (IO.StringReader textReader = new IO.StringReader(xml))
            {
                using (var reader = new System.Xml.XmlTextReader(textReader))
                {
                    // Clearing the resolver stops the reader from loading external resources the
                    // document refers to.
                    reader.XmlResolver = null;
                    if (knownTypes.Any())
                    {
                        reader.MoveToContent();
                        // A type matches when its class name or its XmlRoot ElementName equals the
                        // root element name, and the first match in knownTypes order wins. For
                        // example, with knownTypes {A, B} and B marked XmlRoot("b_doc"), a <b_doc>
                        // root selects B.
                        IEnumerable<Type> verified = knownTypes.Where(
                                    kt =>
                                    {
                                        var ar = kt.GetCustomAttributes(typeof(Xml::XmlRootAttribute)).
                                                FirstOrDefault() as Xml::XmlRootAttribute;
                                        return
                                            (kt.Name == reader.Name) ||
                                            ((ar != null) && (ar.ElementName == reader.Name));
                                    }
                                );
                        xmlRoot = verified.FirstOrDefault();
                    }
                    // No match, or an empty knownTypes, falls back to deserializing as T_to
                    // itself.
                    if (null == xmlRoot) xmlRoot = typeof(T_to);
                    var serializer = new Xml::XmlSerializer(xmlRoot, knownTypes);
                    var backObject = serializer.Deserialize(reader);

                    // If the parsed type is T_to or derives from it, the object is returned as is.
                    // Otherwise a new T_to is filled through ICopyTo, and a parsed type without
                    // ICopyTo leaves that new T_to unfilled.
                    if (typeof(T_to).IsAssignableFrom(xmlRoot))
                        return (T_to)backObject;

                    var copy = new T_to();
                    var cf_copy = backObject as valvinia.format.ICopyTo<T_to>;
                    if (cf_copy != null) cf_copy.CopyTo(copy);
                    return copy;
                }
            }
        }
    }

    /// <summary>
    /// Реализует конвертирование объектов без приведения назначения типа
    /// [T_from] var_from; Var_to = var_from.To[Тип_назначения]();
    /// </summary>
    public static class CopyFrom<T_from>
    {
        /// <summary>
        /// truct_to = var_from.To[Structure_to](); struct_to = var_from.To[struct_to]();
        /// </summary>
        public static T_to To<T_to>(T_from from)
            where T_to : valvinia.format.ICopyFrom<T_from>, new()
        {
            // Here the target pulls data from the source, the reverse of CopyTo.From, with the
            // same null rule.
            if (null == from) return default(T_to);
            var to = new T_to();
            to.CopyFrom(from);
            return to;
        }

        public static List<T_to> To<T_to>(IEnumerable<T_from> from)
            where T_to : valvinia.format.ICopyFrom<T_from>, new()
        {
            if (null == from) return null;
            var to = new List<T_to>();
            foreach (var var in from) to.Add(To<T_to>(var));
            return to;
        }
    }
}
