/*
 * Turns an XML response into a list of MimelioControlPerson entries. Parse strips text matching a
 * cleanup pattern, loads the result into an XmlDocument with external resolution off, then selects
 * manager nodes and founder nodes by XPath. Each matched node's child elements fill one person
 * through the Read helpers. Entries that fail IsValid are dropped and each list is deduplicated.
 * The combined list, founders first, is then deduplicated again, so a founder entry wins over a
 * manager entry with the same INN and full name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml;
using System.Text.RegularExpressions;
using System.IO;
using App.Resources;

namespace App.Calendar2
{
    public class ControlPersonParser
    {
        /// <summary>
        /// Example: a person listed once as founder and once as manager, with equal Inn and
        /// FullName, ends up in the result once. That entry carries the founder position text,
        /// because founders are added first and RemoveDuplicates keeps the first.
        /// </summary>
        public List<Interop.Mimelio.Subsidiary.Model.MimelioControlPerson> Parse(string xml)
        {
            List<Interop.Mimelio.Subsidiary.Model.MimelioControlPerson> result = new List<Interop.Mimelio.Subsidiary.Model.MimelioControlPerson>();

            List<Interop.Mimelio.Subsidiary.Model.MimelioControlPerson> founders = new List<Interop.Mimelio.Subsidiary.Model.MimelioControlPerson>();
            List<Interop.Mimelio.Subsidiary.Model.MimelioControlPerson> managers = new List<Interop.Mimelio.Subsidiary.Model.MimelioControlPerson>();

            // The regex runs before loading, so whatever the pattern matches never reaches the XML
            // parser. Input that is malformed after removal makes Load throw to the caller.
            xml = System.Text.RegularExpressions.Regex.Replace(xml, StringTable.XmlCleanupPattern(), string.Empty);

            MemoryStream stream = new MemoryStream(Encoding.UTF8.GetBytes(xml));

            using (stream)
            {
                XmlDocument document = new XmlDocument();
                // With a null resolver the document does not fetch external DTDs or entities
                // referenced in the input.
                document.XmlResolver = null;
                document.Load(stream);

                // Both lists are read from the already loaded document, so the stream can be
                // disposed right after. Only the AddRange order below affects the result.
                managers = this.ParseManagers(document);
                founders = this.ParseFounders(document);
            }

            result.AddRange(founders);
            result.AddRange(managers);

            return this.RemoveDuplicates(result);
        }

        private List<Interop.Mimelio.Subsidiary.Model.MimelioControlPerson> ParseManagers(XmlDocument document)
        {
            List<Interop.Mimelio.Subsidiary.Model.MimelioControlPerson> result = new List<Interop.Mimelio.Subsidiary.Model.MimelioControlPerson>();

            XmlNodeList nodes = document.SelectNodes(StringTable.ManagerNodesXPath());

            foreach (XmlElement node in nodes)
            {
                Interop.Mimelio.Subsidiary.Model.MimelioControlPerson person = new Interop.Mimelio.Subsidiary.Model.MimelioControlPerson();

                // Each child element is matched by name, and children with any other name are
                // ignored. If a node has several elements of the same kind, the later one
                // overwrites the values the earlier one set.
                foreach (XmlElement child in node)
                {
                    string name;

                    name = child.Name;
                    if (name == StringTable.DateElementName())
                    {
                        this.ReadStartDate(child, person);
                    }
                    else if (name == StringTable.PersonElementName())
                    {
                        this.ReadPerson(child, person);
                    }
                    else if (name == StringTable.PositionElementName())
                    {
                        this.ReadPosition(child, person);
                    }
                }

                if (this.IsValid(person))
                {
                    result.Add(person);
                }
            }

            return this.RemoveDuplicates(result);
        }

        private List<Interop.Mimelio.Subsidiary.Model.MimelioControlPerson> ParseFounders(XmlDocument document)
        {
            List<Interop.Mimelio.Subsidiary.Model.MimelioControlPerson> result = new List<Interop.Mimelio.Subsidiary.Model.MimelioControlPerson>();

            XmlNodeList nodes = document.SelectNodes(StringTable.FounderNodesXPath());

            foreach (XmlElement node in nodes)
            {
                string name;
                Interop.Mimelio.Subsidiary.Model.MimelioControlPerson person = new Interop.Mimelio.Subsidiary.Model.MimelioControlPerson();

                // A founder may be a person or a company. Whichever of the two elements is read
                // last sets IsPhysical, which decides whether IsValid also requires a first name.
                foreach (XmlElement child in node.ChildNodes)
                {
                    name = child.Name;
                    if (name == StringTable.DateElementName())
                    {
                        this.ReadStartDate(child, person);
                    }
                    else if (name == StringTable.PersonElementName())
                    {
                        this.ReadPerson(child, person);
                    }
                    else if (name == StringTable.CompanyElementName())
                    {
                        this.ReadCompany(child, person);
                    }
                }

                // Set after the children are read, so founders always carry this fixed text as
                // their position.
                person.WorkPosition = StringTable.FounderPositionText();

                if (this.IsValid(person))
                {
                    result.Add(person);
                }
            }

            return this.RemoveDuplicates(result);
        }

        /// <summary>
        /// Keeps the first entry for each pair of equal Inn and equal FullName, in input order, and
        /// drops later ones. Both comparisons are exact string equality, so a difference in case or
        /// spacing keeps both entries. Example: (Inn 1, A), (Inn 1, B), (Inn 1, A) gives (Inn 1,
        /// A), (Inn 1, B).
        /// </summary>
        private List<Interop.Mimelio.Subsidiary.Model.MimelioControlPerson> RemoveDuplicates(List<Interop.Mimelio.Subsidiary.Model.MimelioControlPerson> persons)
        {
            List<Interop.Mimelio.Subsidiary.Model.MimelioControlPerson> result = new List<Interop.Mimelio.Subsidiary.Model.MimelioControlPerson>();

            foreach (Interop.Mimelio.Subsidiary.Model.MimelioControlPerson current in persons)
            {
                var candidate = current;
                // This finds a kept entry with the same INN and the same full name, if there is one.
                Interop.Mimelio.Subsidiary.Model.MimelioControlPerson existing = result.FirstOrDefault(item => candidate.Inn == item.Inn && Interop.Mimelio.Subsidiary.Model.MimelioControlPerson.EqualByFullname(candidate, item));

                if (existing == null || Interop.Mimelio.Subsidiary.Model.MimelioControlPerson.EqualByFullname(candidate, existing) == false)
                {
                    result.Add(candidate);
                }
            }

            return result;
        }

        /// <summary>
        /// Rules are: a non-empty Lastname, which holds the company name for companies; a non-empty
        /// Firstname when IsPhysical is true; and a start date other than DateTime.MinValue.
        /// MinValue is what a person keeps when no date was read or parsing failed.
        /// </summary>
        private bool IsValid(Interop.Mimelio.Subsidiary.Model.MimelioControlPerson person)
        {
            bool valid = true;

            if (string.IsNullOrEmpty(person.Lastname))
            {
                valid = false;
            }

            if (person.IsPhysical && string.IsNullOrEmpty(person.Firstname))
            {
                valid = false;
            }

            if (person.StartControlDate == DateTime.MinValue)
            {
                valid = false;
            }

            return valid;
        }

        /// <summary>
        /// Maps company attributes onto the person model. The company name goes into Lastname, so
        /// FullName and IsValid treat it as the last name. Missing attributes leave the current
        /// values, which start empty.
        /// </summary>
        private void ReadCompany(XmlElement element, Interop.Mimelio.Subsidiary.Model.MimelioControlPerson person)
        {
            if (element.Attributes == null)
            {
                return;
            }

            if (element.Attributes[StringTable.CompanyNameAttribute()] != null)
            {
                person.Lastname = element.Attributes[StringTable.CompanyNameAttribute()].Value;
            }

            if (element.Attributes[StringTable.CompanyInnAttribute()] != null)
            {
                person.Inn = element.Attributes[StringTable.CompanyInnAttribute()].Value;
            }

            if (element.Attributes[StringTable.OgrnAttribute()] != null)
            {
                person.Ogrn = element.Attributes[StringTable.OgrnAttribute()].Value;
            }

            person.IsPhysical = false;
        }

        /// <summary>
        /// Copies whichever name and INN attributes are present. An absent attribute keeps the
        /// earlier value.
        /// </summary>
        private void ReadPerson(XmlElement element, Interop.Mimelio.Subsidiary.Model.MimelioControlPerson person)
        {
            if (element.Attributes == null)
            {
                return;
            }

            if (element.Attributes[StringTable.LastnameAttribute()] != null)
            {
                person.Lastname = element.Attributes[StringTable.LastnameAttribute()].Value;
            }

            if (element.Attributes[StringTable.FirstnameAttribute()] != null)
            {
                person.Firstname = element.Attributes[StringTable.FirstnameAttribute()].Value;
            }

            if (element.Attributes[StringTable.MiddlenameAttribute()] != null)
            {
                person.Middlename = element.Attributes[StringTable.MiddlenameAttribute()].Value;
            }

            if (element.Attributes[StringTable.PersonInnAttribute()] != null)
            {
                person.Inn = element.Attributes[StringTable.PersonInnAttribute()].Value;
            }

            person.IsPhysical = true;
        }

        private void ReadPosition(XmlElement element, Interop.Mimelio.Subsidiary.Model.MimelioControlPerson person)
        {
            if (element.Attributes == null)
            {
                return;
            }

            if (element.Attributes[StringTable.PositionAttribute()] != null)
            {
                person.WorkPosition = element.Attributes[StringTable.PositionAttribute()].Value;
            }
        }

        /// <summary>
        /// Parses the start date with an exact format from the string table and the invariant
        /// culture, and AssumeLocal treats the result as local time. If the attribute is absent or
        /// does not match the format, StartControlDate keeps its earlier value, by default
        /// DateTime.MinValue, and IsValid then rejects the person.
        /// </summary>
        private void ReadStartDate(XmlElement element, Interop.Mimelio.Subsidiary.Model.MimelioControlPerson person)
        {
            if (element.Attributes == null)
            {
                return;
            }

            if (element.Attributes[StringTable.StartDateAttribute()] == null)
            {
                return;
            }

            System.Globalization.CultureInfo culture = System.Globalization.CultureInfo.InvariantCulture;
            System.Globalization.DateTimeStyles styles = System.Globalization.DateTimeStyles.AssumeLocal;
            string value = element.Attributes[StringTable.StartDateAttribute()].Value;
            DateTime date;

            if (DateTime.TryParseExact(value, StringTable.LocalText510(), culture, styles, out date))
            {
                person.StartControlDate = date;
            }
        }
    }
}
