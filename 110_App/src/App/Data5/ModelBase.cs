/*
 * Holds the shared base types for records, plus a two-way map between Category values and GUIDs.
 * ModelBase carries a loaded flag, EntityBase carries an id, category, deleted flag and label, and
 * PartyDetails holds the parts of a person's name. KindGuidMap adds extension methods whose
 * conversions depend on where each GUID sits in one static list, so the order of that list is the
 * mapping.
 */
using App.Resources;
using System;
using System.Collections.Generic;

namespace App.Data5
{
    public abstract class ModelBase
    {
        public bool IsLoaded()
        {
            return this.isLoaded;
        }
        /// <summary>
        /// Only code in the same assembly can change the flag; everything else can only read it.
        /// </summary>
        internal void IsLoaded(bool value)
        {
            this.isLoaded = value;
        }

        private bool isLoaded;
    }
    public class PartyDetails
    {
        public string Title()
        {
            return this.title;
        }
        public void Title(string value)
        {
            this.title = value;
        }
        public string FirstName()
        {
            return this.firstName;
        }
        public void FirstName(string value)
        {
            this.firstName = value;
        }
        public string MiddleName()
        {
            return this.middleName;
        }
        public void MiddleName(string value)
        {
            this.middleName = value;
        }
        public string LastName()
        {
            return this.lastName;
        }
        public void LastName(string value)
        {
            this.lastName = value;
        }
        public string Suffix()
        {
            return this.suffix;
        }
        public void Suffix(string value)
        {
            this.suffix = value;
        }

        private string title;

        private string firstName;


        private string middleName;


        private string lastName;

        private string suffix;
    }

    public class EntityBase
    {
        public Guid Identifier()
        {
            return this.identifier;
        }
        public void Identifier(Guid value)
        {
            this.identifier = value;
        }
        public Category Kind()
        {
            return this.kind;
        }
        /// <summary>
        /// Category and the deleted flag can only be set from inside the assembly, while the id and
        /// label have public setters.
        /// </summary>
        internal void Kind(Category value)
        {
            this.kind = value;
        }
        public bool IsDeleted()
        {
            return this.isDeleted;
        }
        internal void IsDeleted(bool value)
        {
            this.isDeleted = value;
        }
        public string Label()
        {
            return this.label;
        }
        public void Label(string value)
        {
            this.label = value;
        }

        private Guid identifier;

        private Category kind;

        private bool isDeleted;

        private string label;
    }
    public static class KindGuidMap
    {
        /// <summary>
        /// Casts the enum to its int and uses that as a list index, so a value whose int falls
        /// outside 0 to 8 throws ArgumentOutOfRangeException from the list indexer.
        /// </summary>
        public static Guid ToGuid(this Category category)
        {
            return guids[(int)category];
        }
        public static Category ToKind(this Guid id)
        {
            // IndexOf searches in order and returns the first match, so the position becomes the
            // enum value; for example a GUID found at index 3 comes back as (Category)3.
            int index = guids.IndexOf(id);
            if (index < 0)
            {
                throw new ArgumentOutOfRangeException(StringTable.cBI(), StringTable.cBi());
            }
            return (Category)index;
        }

        /// <summary>
        /// Parsed once, when the class is first used; if any string fails Guid.Parse, the type
        /// initializer fails and every later use of the class throws.
        /// </summary>
        private static List<Guid> guids = new List<Guid>()
        {
            Guid.Parse(StringTable.LocalText654()),
            Guid.Parse(StringTable.cBJ()),
            Guid.Parse(StringTable.cBj()),
            Guid.Parse(StringTable.cBK()),
            Guid.Parse(StringTable.LocalText589()),
            Guid.Parse(StringTable.LocalText590()),
            Guid.Parse(StringTable.LocalText593()),
            Guid.Parse(StringTable.LocalText595()),
            Guid.Parse(StringTable.cBk())
        };
    }

}
