/*
 * Writes a cell into a legal person's names and into the house, flat, building and street fields
 * of addresses. The three name parsers derive from CellParserToLegalPerson, which checks the
 * item's Type and passes only legal persons to ParseToLegalPerson. Other items are left untouched
 * without error. The four address parsers cast the item to IFullAddressed and update only those
 * addresses that are Mock.AddressWithExtraFields. Empty text changes nothing in any of them.
 */
namespace GALRIRIX.Economic.Subjects.Import
{
    using System;
    using OBVEVO.Common.CS.USettings;
    using Economic.Import;
    using Economic.Subjects.Mock;

    /// <summary>
    /// The shared ParseToItem does the type check. Subclasses supply Id, Name and the single field
    /// assignment in ParseToLegalPerson.
    /// </summary>
    public abstract class CellParserToLegalPerson : ICellParser
    {
        public abstract char Id { get; }

        public string Type
        {
            get { return typeof(Economic.Subjects.Mock.LegalPerson).Name; }
        }

        /// <summary>
        /// Info has no storage of its own and returns the subclass's Name.
        /// </summary>
        public string Info
        {
            get { return Name; }
        }

        public abstract string Name { get; set; }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            // The test uses the Type the item reports, not the object's runtime class. A Type not
            // assignable to ILegalPerson turns the call into a no-op.
            if (typeof(ILegalPerson).IsAssignableFrom(em.Type))
            {
                var lp = (ILegalPerson)em;
                ParseToLegalPerson(txt, lp);
            }
        }

        /// <summary>
        /// Called only for items that passed the ILegalPerson check; the implementations here
        /// ignore empty text.
        /// </summary>
        public abstract void ParseToLegalPerson(string txt, ILegalPerson lp);
    }

    public class NameFormat : CellParserToLegalPerson
    {
        #region ICellParser Members

        public static ICellParser Instance = new NameFormat();

        public override char Id
        {
            get { return 't'; }
        }

        public override string Name
        {
            get { return "Наименование"; }
            set { }
        }

        /// <summary>
        /// A blank cell keeps the current full name instead of clearing it.
        /// </summary>
        public override void ParseToLegalPerson(string txt, ILegalPerson lp)
        {
            if (txt != "")
            {
                lp.Name = txt;
            }
        }

        #endregion        
    }

    public class ShortNameFormat : CellParserToLegalPerson
    {
        #region ICellParser Members

        public static ICellParser Instance = new ShortNameFormat();

        public override char Id
        {
            get { return 's'; }
        }

        public override string Name
        {
            get { return "Сокр. наименование"; }
            set { }
        }

        /// <summary>
        /// ShortName is set independently of Name, so one column can be filled without the other.
        /// </summary>
        public override void ParseToLegalPerson(string txt, ILegalPerson lp)
        {
            if (txt != "")
            {
                lp.ShortName = txt;
            }
        }

        #endregion
    }

    public class NameToFormat : CellParserToLegalPerson
    {
        #region ICellParser Members

        public static ICellParser Instance = new NameToFormat();

        public override char Id
        {
            get { return 'N'; }
        }

        public override string Name
        {
            get { return "Кому (адресат юр. лица)"; }
            set { }
        }

        /// <summary>
        /// Writes NameTo, using the same empty-text rule as the other name parsers.
        /// </summary>
        public override void ParseToLegalPerson(string txt, ILegalPerson lp)
        {
            if (txt != "")
                lp.NameTo = txt;
        }

        #endregion        
    }

    public class HouseNumberFormat : ICellParser
    {
        public const string _name = "Номер дома";

        #region ICellParser Members

        public static ICellParser Instance = new HouseNumberFormat();

        public char Id
        {
            get { return 'h'; }
        }
        public string Name
        {
            get { return _name; }
            set { }
        }
        public void ParseToItem(string txt, IEconomicItem em)
        {
            // This cast runs before the empty check, so even a blank cell requires an
            // IFullAddressed item.
            var ad = (IFullAddressed)em;
            if (txt != "")
            {
                foreach (OBVEVO.Common.CS.USettings.IAddressWithoutProvince a in ParsersForColumnForm.GetAddress(ad))
                {
                    // Only the mock AddressWithExtraFields class carries HouseNumber. The as-cast
                    // gives null for other address kinds, which are skipped silently.
                    var aw = a as Economic.Subjects.Mock.AddressWithExtraFields;
                    if (aw != null) aw.HouseNumber = txt;
                }
            }
        }

        public string Type
        {
            get { return "Subject"; }
        }

        #endregion
    }

    public class FlatNumberFormat : ICellParser
    {
        public const string _name = "Номер квартиры";

        #region ICellParser Members

        public static ICellParser Instance = new FlatNumberFormat();

        public char Id
        {
            get { return 'k'; }
        }
        public string Name
        {
            get { return _name; }
            set { }
        }
        public void ParseToItem(string txt, IEconomicItem em)
        {
            var ad = (IFullAddressed)em;
            if (txt != "")
            {
                foreach (OBVEVO.Common.CS.USettings.IAddressWithoutProvince a in ParsersForColumnForm.GetAddress(ad))
                {
                    // Same filter as HouseNumberFormat: FlatNumber is set only on
                    // AddressWithExtraFields addresses.
                    var aw = a as Economic.Subjects.Mock.AddressWithExtraFields;
                    if (aw != null) aw.FlatNumber = txt;
                }
            }
        }

        public string Type
        {
            get { return "Subject"; }
        }

        #endregion
    }

    public class BuildingFormat : ICellParser
    {
        public const string _name = "Корпус";

        #region ICellParser Members

        public static ICellParser Instance = new BuildingFormat();

        public char Id
        {
            get { return 'b'; }
        }
        public string Name
        {
            get { return _name; }
            set { }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            var ad = (IFullAddressed)em;
            if (txt != "")
            {
                foreach (OBVEVO.Common.CS.USettings.IAddressWithoutProvince a in ParsersForColumnForm.GetAddress(ad))
                {
                    // Same filter as HouseNumberFormat, writing Building.
                    var aw = a as Economic.Subjects.Mock.AddressWithExtraFields;
                    if (aw != null) aw.Building = txt;
                }
            }
        }

        public string Type
        {
            get { return "Subject"; }
        }
        #endregion
    }

    public class StreetFormat : ICellParser
    {
        public const string _name = "Улица";

        #region ICellParser Members

        public static ICellParser Instance = new StreetFormat();

        public char Id
        {
            get { return 'r'; }
        }
        public string Name
        {
            get { return _name; }
            set { }
        }
        public void ParseToItem(string txt, IEconomicItem em)
        {
            var ad = (IFullAddressed)em;
            if (txt != "")
            {
                foreach (OBVEVO.Common.CS.USettings.IAddressWithoutProvince a in ParsersForColumnForm.GetAddress(ad))
                {
                    // Same filter as HouseNumberFormat, writing Street.
                    var aw = a as Economic.Subjects.Mock.AddressWithExtraFields;
                    if (aw != null) aw.Street = txt;
                }
            }
        }

        public string Type
        {
            get { return "Subject"; }
        }
        #endregion
    }
}
