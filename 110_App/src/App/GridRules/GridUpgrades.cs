/*
 * Defines one XmlMigration subclass per application version, each describing or applying changes
 * to saved grid layouts held as XML. Every constructor sets the inherited logger and Version. Each
 * class then answers three queries per section name: GetItems and LoadRecord return hashtables
 * built from ColumnDefinition lists, and GetIgnoredNames returns field names. Any of these may be
 * empty when that version leaves the section alone. Classes that edit existing XML override
 * MigrateSection, match the section name against StringTable values, and walk the column nodes
 * from SelectNodes, reading and writing children found with SelectChild; unmatched sections go to
 * base.MigrateSection.
 */
namespace App.GridRules
{
    using System;
    using System.Collections;
    using System.Collections.Specialized;
    using System.Runtime.InteropServices;
    using System.Xml;
    using log4net;
    using Xceed.Grid;

    using App.Grid;
    using App.Resources;
    using Dialogs2;

    /// <summary>
    /// ComVisible(true) exposes this public class and its public members to COM, as on every
    /// migration class here. Version 2.2.18 adds one column definition to GridName01 and renames a
    /// field in GridName02.
    /// </summary>
    [ComVisible(true)]
    public class UpgradeTo2218 : XmlMigration
    {
        /// <summary>
        /// Every migration constructor follows this shape: it assigns the inherited log field a
        /// log4net logger named after the concrete type, and sets the inherited version to the
        /// Version this step stands for.
        /// </summary>
        public UpgradeTo2218()
        {
            log = LogManager.GetLogger(typeof(UpgradeTo2218));
            version = new Version(2, 2, 18, 0);
        }

        /// <summary>
        /// Builds a list only when section equals StringTable.GridName01(). For any other section,
        /// including null, string == is false and the empty list is converted instead. The full
        /// flag is not read.
        /// </summary>
        public override Hashtable GetItems(string section, bool full)
        {
            ArrayList items = new ArrayList();
            if (section == StringTable.GridName01())
            {
                items.Add(new ColumnDefinition(1, StringTable.FieldName01(), StringTable.ColumnTitle01(), 50, true, false));
            }
            return ToHashtable(items);
        }

        /// <summary>
        /// No records are supplied for any section in this version, but the empty list still goes
        /// through ToHashtable, like the non-empty cases.
        /// </summary>
        public override Hashtable LoadRecord(string section)
        {
            return ToHashtable(new ArrayList());
        }

        /// <summary>
        /// A new, empty StringCollection is built on each call, so no field names are ignored in
        /// any section.
        /// </summary>
        public override StringCollection GetIgnoredNames(string section)
        {
            return new StringCollection();
        }

        /// <summary>
        /// Only GridName02 is handled here. Because it returns straight after renaming,
        /// base.MigrateSection does not run for that section; every other section goes to the base.
        /// </summary>
        public override void MigrateSection(string section)
        {
            if (section == StringTable.GridName02())
            {
                RenameField(StringTable.FieldName13(), StringTable.FieldName14(), section);
                return;
            }
            base.MigrateSection(section);
        }

        /// <summary>
        /// Walks every column node in the section and replaces the field-name text when it equals
        /// oldName exactly. String == is ordinal and case-sensitive, so a name that differs only by
        /// case is left alone. Columns already holding newName are unchanged, so a second run has
        /// no further effect.
        /// </summary>
        private void RenameField(string oldName, string newName, string section)
        {
            foreach (XmlNode column in SelectNodes(section))
            {
                XmlNode field = SelectChild(column, StringTable.FieldNameNode());
                if (field.InnerText == oldName)
                {
                    field.InnerText = newName;
                }
            }
        }
    }

    /// <summary>
    /// Version 2.4.1 adds a FieldName02 column to GridName03 and raises the positions of that
    /// grid's columns from FieldName15 onward.
    /// </summary>
    [ComVisible(true)]
    public class UpgradeTo241 : XmlMigration
    {
        public UpgradeTo241()
        {
            log = LogManager.GetLogger(typeof(UpgradeTo241));
            version = new Version(2, 4, 1, 0);
        }

        public override Hashtable GetItems(string section, bool full)
        {
            ArrayList items = new ArrayList();
            if (section == StringTable.GridName03())
            {
                // This definition passes ColumnAction.Center as a seventh argument. UpgradeTo2616
                // later repeats exactly this definition for GridName07.
                items.Add(new ColumnDefinition(1, StringTable.FieldName02(), StringTable.ColumnTitle02(), 50, true, true, ColumnAction.Center));
            }
            return ToHashtable(items);
        }

        public override Hashtable LoadRecord(string section)
        {
            return ToHashtable(new ArrayList());
        }

        /// <summary>
        /// GridName03 gets the position shift and returns without calling base.MigrateSection. All
        /// other sections use the inherited behaviour.
        /// </summary>
        public override void MigrateSection(string section)
        {
            if (section == StringTable.GridName03())
            {
                ShiftPositionsFrom(StringTable.FieldName15(), section);
                return;
            }
            base.MigrateSection(section);
        }

        /// <summary>
        /// Adds one to the position text of the first column whose field name equals fieldName, and
        /// of every column after it in SelectNodes order. Once shifting is set it stays set for the
        /// rest of the loop. Example: columns A, B, C at positions 3, 4, 5 with B matching end at
        /// 3, 5, 6. If no column matches, nothing changes.
        /// </summary>
        private void ShiftPositionsFrom(string fieldName, string section)
        {
            bool shifting = false;
            foreach (XmlNode column in SelectNodes(section))
            {
                XmlNode field = SelectChild(column, StringTable.FieldNameNode());
                // The shifting flag is tested first, so after the first match later columns are
                // shifted whatever their field name, including a second column with the same name.
                if (shifting || field.InnerText == fieldName)
                {
                    shifting = true;
                    XmlNode position = SelectChild(column, StringTable.PositionNode());
                    // int.Parse throws FormatException on non-integer text. Checked arithmetic
                    // makes a position of int.MaxValue throw OverflowException instead of wrapping
                    // to a negative number. Either exception leaves columns earlier in this loop
                    // already incremented.
                    position.InnerText = checked(int.Parse(position.InnerText) + 1).ToString();
                }
            }
        }

        public override StringCollection GetIgnoredNames(string section)
        {
            return new StringCollection();
        }
    }

    /// <summary>
    /// Version 2.4.12 only contributes one FieldName03 column definition to GridName04. It does not
    /// override MigrateSection, so every section gets the inherited behaviour.
    /// </summary>
    [ComVisible(true)]
    public class UpgradeTo2412 : XmlMigration
    {
        public UpgradeTo2412()
        {
            log = LogManager.GetLogger(typeof(UpgradeTo2412));
            version = new Version(2, 4, 12, 0);
        }

        public override Hashtable GetItems(string section, bool full)
        {
            ArrayList items = new ArrayList();
            if (section == StringTable.GridName04())
            {
                items.Add(new ColumnDefinition(1, StringTable.FieldName03(), StringTable.ColumnTitle03(), 150, true, true));
            }
            return ToHashtable(items);
        }

        public override Hashtable LoadRecord(string section)
        {
            return ToHashtable(new ArrayList());
        }

        public override StringCollection GetIgnoredNames(string section)
        {
            return new StringCollection();
        }
    }

    /// <summary>
    /// Version 2.5.11 adds no columns or records. It rewrites two settings of FieldName16 columns
    /// in GridName05 and GridName06.
    /// </summary>
    [ComVisible(true)]
    public class UpgradeTo2511 : XmlMigration
    {
        public UpgradeTo2511()
        {
            log = LogManager.GetLogger(typeof(UpgradeTo2511));
            version = new Version(2, 5, 11, 0);
        }

        public override Hashtable GetItems(string section, bool full)
        {
            return ToHashtable(new ArrayList());
        }

        public override Hashtable LoadRecord(string section)
        {
            return ToHashtable(new ArrayList());
        }

        public override StringCollection GetIgnoredNames(string section)
        {
            return new StringCollection();
        }

        public override void MigrateSection(string section)
        {
            // Both grids share one code path, and neither reaches base.MigrateSection.
            if (section == StringTable.GridName05() || section == StringTable.GridName06())
            {
                UpdateColumnSettings(section);
                return;
            }
            base.MigrateSection(section);
        }

        /// <summary>
        /// For each column, sets SettingNode2 to SettingValue01 and SettingNode3 to SettingValue02.
        /// Both tests must hold: the field name equals FieldName16 and the SettingNode1 text ends
        /// with SettingSuffix. Any other column is left as it was.
        /// </summary>
        private void UpdateColumnSettings(string section)
        {
            foreach (XmlNode column in SelectNodes(section))
            {
                XmlNode field = SelectChild(column, StringTable.FieldNameNode());
                XmlNode setting = SelectChild(column, StringTable.SettingNode1());
                // EndsWith with a single string argument uses the current culture's comparison,
                // while the field-name test uses ordinal ==.
                if (field.InnerText == StringTable.FieldName16() && setting.InnerText.EndsWith(StringTable.SettingSuffix()))
                {
                    SelectChild(column, StringTable.SettingNode2()).InnerText = StringTable.SettingValue01();
                    SelectChild(column, StringTable.SettingNode3()).InnerText = StringTable.SettingValue02();
                }
            }
        }
    }

    /// <summary>
    /// Version 2.5.12 revisits the same two grids as 2.5.11, but rewrites every column whose
    /// SettingNode1 ends with the suffix and picks the values by field name.
    /// </summary>
    [ComVisible(true)]
    public class UpgradeTo2512 : XmlMigration
    {
        public UpgradeTo2512()
        {
            log = LogManager.GetLogger(typeof(UpgradeTo2512));
            version = new Version(2, 5, 12, 0);
        }

        public override Hashtable GetItems(string section, bool full)
        {
            return ToHashtable(new ArrayList());
        }

        public override Hashtable LoadRecord(string section)
        {
            return ToHashtable(new ArrayList());
        }

        public override StringCollection GetIgnoredNames(string section)
        {
            return new StringCollection();
        }

        public override void MigrateSection(string section)
        {
            // Same section test as UpgradeTo2511, so both steps edit GridName05 and GridName06 and
            // skip the base for them.
            if (section == StringTable.GridName05() || section == StringTable.GridName06())
            {
                UpdateColumnSettings(section);
                return;
            }
            base.MigrateSection(section);
        }

        /// <summary>
        /// A column whose SettingNode1 text does not end with SettingSuffix is skipped whatever its
        /// field. Otherwise exactly one branch runs: FieldName16 gets the same pair as in 2.5.11,
        /// FieldName17 gets LocalText511 with SettingValue02, and any other field gets
        /// SettingValue03 with SettingValue04.
        /// </summary>
        private void UpdateColumnSettings(string section)
        {
            foreach (XmlNode column in SelectNodes(section))
            {
                XmlNode field = SelectChild(column, StringTable.FieldNameNode());
                if (SelectChild(column, StringTable.SettingNode1()).InnerText.EndsWith(StringTable.SettingSuffix()))
                {
                    if (field.InnerText == StringTable.FieldName16())
                    {
                        SelectChild(column, StringTable.SettingNode2()).InnerText = StringTable.SettingValue01();
                        SelectChild(column, StringTable.SettingNode3()).InnerText = StringTable.SettingValue02();
                    }
                    else if (field.InnerText == StringTable.FieldName17())
                    {
                        SelectChild(column, StringTable.SettingNode2()).InnerText = StringTable.LocalText511();
                        SelectChild(column, StringTable.SettingNode3()).InnerText = StringTable.SettingValue02();
                    }
                    else
                    {
                        // Because of this else branch, no suffixed column in these grids keeps its
                        // earlier SettingNode2 or SettingNode3 text.
                        SelectChild(column, StringTable.SettingNode2()).InnerText = StringTable.SettingValue03();
                        SelectChild(column, StringTable.SettingNode3()).InnerText = StringTable.SettingValue04();
                    }
                }
            }
        }
    }

    /// <summary>
    /// Version 2.6.0 applies the same three-way settings rewrite as 2.5.12, but to GridName04, with
    /// FieldName18 and FieldName19 as the named cases.
    /// </summary>
    [ComVisible(true)]
    public class UpgradeTo260 : XmlMigration
    {
        public UpgradeTo260()
        {
            log = LogManager.GetLogger(typeof(UpgradeTo260));
            version = new Version(2, 6, 0, 0);
        }

        public override Hashtable GetItems(string section, bool full)
        {
            return ToHashtable(new ArrayList());
        }

        public override Hashtable LoadRecord(string section)
        {
            return ToHashtable(new ArrayList());
        }

        public override StringCollection GetIgnoredNames(string section)
        {
            return new StringCollection();
        }

        public override void MigrateSection(string section)
        {
            // Only GridName04 is rewritten; it returns before base.MigrateSection.
            if (section == StringTable.GridName04())
            {
                UpdateColumnSettings(section);
                return;
            }
            base.MigrateSection(section);
        }

        /// <summary>
        /// For a suffixed column, FieldName18 receives LocalText511 and SettingValue02, FieldName19
        /// receives SettingValue01 and SettingValue02, and every other field receives
        /// SettingValue03 and SettingValue04. Columns without the suffix are untouched.
        /// </summary>
        private void UpdateColumnSettings(string section)
        {
            foreach (XmlNode column in SelectNodes(section))
            {
                XmlNode field = SelectChild(column, StringTable.FieldNameNode());
                if (SelectChild(column, StringTable.SettingNode1()).InnerText.EndsWith(StringTable.SettingSuffix()))
                {
                    if (field.InnerText == StringTable.FieldName18())
                    {
                        SelectChild(column, StringTable.SettingNode2()).InnerText = StringTable.LocalText511();
                        SelectChild(column, StringTable.SettingNode3()).InnerText = StringTable.SettingValue02();
                    }
                    else if (field.InnerText == StringTable.FieldName19())
                    {
                        SelectChild(column, StringTable.SettingNode2()).InnerText = StringTable.SettingValue01();
                        SelectChild(column, StringTable.SettingNode3()).InnerText = StringTable.SettingValue02();
                    }
                    else
                    {
                        SelectChild(column, StringTable.SettingNode2()).InnerText = StringTable.SettingValue03();
                        SelectChild(column, StringTable.SettingNode3()).InnerText = StringTable.SettingValue04();
                    }
                }
            }
        }
    }

    /// <summary>
    /// Version 2.6.16 repeats the 2.4.1 pattern for GridName07: it defines the same FieldName02
    /// column and shifts positions from FieldName15 onward.
    /// </summary>
    [ComVisible(true)]
    public class UpgradeTo2616 : XmlMigration
    {
        public UpgradeTo2616()
        {
            log = LogManager.GetLogger(typeof(UpgradeTo2616));
            version = new Version(2, 6, 16, 0);
        }

        public override Hashtable GetItems(string section, bool full)
        {
            ArrayList items = new ArrayList();
            if (section == StringTable.GridName07())
            {
                items.Add(new ColumnDefinition(1, StringTable.FieldName02(), StringTable.ColumnTitle02(), 50, true, true, ColumnAction.Center));
            }
            return ToHashtable(items);
        }

        public override Hashtable LoadRecord(string section)
        {
            return ToHashtable(new ArrayList());
        }

        public override StringCollection GetIgnoredNames(string section)
        {
            return new StringCollection();
        }

        public override void MigrateSection(string section)
        {
            // GridName07 takes the shift path and returns, skipping the base for that section.
            if (section == StringTable.GridName07())
            {
                ShiftPositionsFrom(StringTable.FieldName15(), section);
                return;
            }
            base.MigrateSection(section);
        }

        /// <summary>
        /// Same algorithm as UpgradeTo241.ShiftPositionsFrom: the first match and all later columns
        /// in node order gain one. Each class has its own private copy, so a change to one copy
        /// does not reach the other.
        /// </summary>
        private void ShiftPositionsFrom(string fieldName, string section)
        {
            bool shifting = false;
            foreach (XmlNode column in SelectNodes(section))
            {
                XmlNode field = SelectChild(column, StringTable.FieldNameNode());
                if (shifting || field.InnerText == fieldName)
                {
                    shifting = true;
                    XmlNode position = SelectChild(column, StringTable.PositionNode());
                    position.InnerText = checked(int.Parse(position.InnerText) + 1).ToString();
                }
            }
        }
    }

    /// <summary>
    /// Version 2.6.19 adds no columns or records. For GridName07 only, it reports FieldName02 as an
    /// ignored name, the same field UpgradeTo2616 defined for that grid.
    /// </summary>
    [ComVisible(true)]
    public class UpgradeTo2619 : XmlMigration
    {
        public UpgradeTo2619()
        {
            log = LogManager.GetLogger(typeof(UpgradeTo2619));
            version = new Version(2, 6, 19, 0);
        }

        public override Hashtable GetItems(string section, bool full)
        {
            ArrayList items = new ArrayList();
            return ToHashtable(items);
        }

        public override Hashtable LoadRecord(string section)
        {
            return ToHashtable(new ArrayList());
        }

        /// <summary>
        /// A new collection is built on every call, so changing a returned collection does not
        /// affect later calls. Sections other than GridName07 get it empty.
        /// </summary>
        public override StringCollection GetIgnoredNames(string section)
        {
            StringCollection names = new StringCollection();
            if (section == StringTable.GridName07())
            {
                names.Add(StringTable.FieldName02());
            }
            return names;
        }
    }

    /// <summary>
    /// Version 2.7.11 supplies one definition through GetItems and one through LoadRecord, both for
    /// GridName01, and leaves existing XML to the inherited MigrateSection.
    /// </summary>
    [ComVisible(true)]
    public class UpgradeTo2711 : XmlMigration
    {
        public UpgradeTo2711()
        {
            log = LogManager.GetLogger(typeof(UpgradeTo2711));
            version = new Version(2, 7, 11, 0);
        }

        public override Hashtable GetItems(string section, bool full)
        {
            ArrayList items = new ArrayList();
            if (section == StringTable.GridName01())
            {
                items.Add(new ColumnDefinition(11, StringTable.FieldName04(), StringTable.ColumnTitle04(), 50, true, true));
            }
            return ToHashtable(items);
        }

        /// <summary>
        /// Unlike most classes here, LoadRecord is not empty: for GridName01 it returns a
        /// FieldName05 definition with leading integer 12, while GetItems returns FieldName04 with
        /// 11.
        /// </summary>
        public override Hashtable LoadRecord(string section)
        {
            ArrayList items = new ArrayList();
            if (section == StringTable.GridName01())
            {
                items.Add(new ColumnDefinition(12, StringTable.FieldName05(), StringTable.ColumnTitle05(), 100, true, true, ColumnAction.Center));
            }
            return ToHashtable(items);
        }

        public override StringCollection GetIgnoredNames(string section)
        {
            return new StringCollection();
        }
    }

    /// <summary>
    /// Version 3.0.4 adds only a LoadRecord entry for GridName08, using the ColumnDefinition
    /// constructor that has no leading integer.
    /// </summary>
    [ComVisible(true)]
    public class UpgradeTo304 : XmlMigration
    {
        public UpgradeTo304()
        {
            log = LogManager.GetLogger(typeof(UpgradeTo304));
            version = new Version(3, 0, 4, 0);
        }

        public override Hashtable GetItems(string section, bool full)
        {
            ArrayList items = new ArrayList();
            return ToHashtable(items);
        }

        public override Hashtable LoadRecord(string section)
        {
            ArrayList items = new ArrayList();
            if (section == StringTable.GridName08())
            {
                items.Add(new ColumnDefinition(StringTable.FieldName06(), StringTable.ColumnTitle06(), 100, true, false));
            }
            return ToHashtable(items);
        }

        public override StringCollection GetIgnoredNames(string section)
        {
            return new StringCollection();
        }
    }

    [ComVisible(true)]
    public class UpgradeTo3200 : XmlMigration
    {
        public UpgradeTo3200()
        {
            log = LogManager.GetLogger(typeof(UpgradeTo3200));
            version = new Version(3, 20, 0, 0);
        }

        /// <summary>
        /// Adds the same FieldName07 column to six grids, and only the leading integer changes by
        /// grid: 10 for GridName09, 5 for GridName10 and GridName11, 9 for GridName12, and 13 for
        /// GridName01 and GridName13. The else-if chain gives a section at most one definition;
        /// unmatched sections get none.
        /// </summary>
        public override Hashtable GetItems(string section, bool full)
        {
            ArrayList items = new ArrayList();
            if (section == StringTable.GridName09())
            {
                items.Add(new ColumnDefinition(10, StringTable.FieldName07(), StringTable.ColumnTitle07(), 50, true, true, ColumnAction.Center));
            }
            else if (section == StringTable.GridName10() || section == StringTable.GridName11())
            {
                items.Add(new ColumnDefinition(5, StringTable.FieldName07(), StringTable.ColumnTitle07(), 50, true, true, ColumnAction.Center));
            }
            else if (section == StringTable.GridName12())
            {
                items.Add(new ColumnDefinition(9, StringTable.FieldName07(), StringTable.ColumnTitle07(), 50, true, true, ColumnAction.Center));
            }
            else if (section == StringTable.GridName01() || section == StringTable.GridName13())
            {
                items.Add(new ColumnDefinition(13, StringTable.FieldName07(), StringTable.ColumnTitle07(), 50, true, true, ColumnAction.Center));
            }
            return ToHashtable(items);
        }

        public override Hashtable LoadRecord(string section)
        {
            ArrayList items = new ArrayList();
            return ToHashtable(items);
        }

        public override StringCollection GetIgnoredNames(string section)
        {
            return new StringCollection();
        }
    }

    [ComVisible(true)]
    public class UpgradeTo32001 : XmlMigration
    {
        public UpgradeTo32001()
        {
            log = LogManager.GetLogger(typeof(UpgradeTo32001));
            version = new Version(3, 20, 0, 1);
        }

        public override Hashtable GetItems(string section, bool full)
        {
            ArrayList items = new ArrayList();
            return ToHashtable(items);
        }

        public override Hashtable LoadRecord(string section)
        {
            ArrayList items = new ArrayList();
            return ToHashtable(items);
        }

        public override void MigrateSection(string section)
        {
            if (section == StringTable.GridName05() || section == StringTable.GridName06())
            {
                RenameField(StringTable.FieldName16(), StringTable.FieldName20(), section);
                return;
            }
            base.MigrateSection(section);
        }

        /// <summary>
        /// Identical to UpgradeTo2218.RenameField. Only exact, case-sensitive matches of oldName
        /// change, so repeating the step has no further effect.
        /// </summary>
        private void RenameField(string oldName, string newName, string section)
        {
            foreach (XmlNode column in SelectNodes(section))
            {
                XmlNode field = SelectChild(column, StringTable.FieldNameNode());
                if (field.InnerText == oldName)
                {
                    field.InnerText = newName;
                }
            }
        }

        public override StringCollection GetIgnoredNames(string section)
        {
            return new StringCollection();
        }
    }

    [ComVisible(true)]
    public class UpgradeTo3210 : XmlMigration
    {
        public UpgradeTo3210()
        {
            log = LogManager.GetLogger(typeof(UpgradeTo3210));
            version = new Version(3, 21, 0, 0);
        }

        public override Hashtable GetItems(string section, bool full)
        {
            ArrayList items = new ArrayList();
            return ToHashtable(items);
        }

        public override StringCollection GetIgnoredNames(string section)
        {
            return new StringCollection();
        }

        public override Hashtable LoadRecord(string section)
        {
            ArrayList items = new ArrayList();
            return ToHashtable(items);
        }

        /// <summary>
        /// Each matched branch passes the StringTable value it has just compared with, which equals
        /// section, and returns without calling base.MigrateSection.
        /// </summary>
        public override void MigrateSection(string section)
        {
            if (section == StringTable.GridName05())
            {
                ResetColumnSettings(StringTable.GridName05(), StringTable.FieldName21());
                return;
            }
            if (section == StringTable.GridName14())
            {
                ResetColumnSettings(StringTable.GridName14(), StringTable.FieldName22());
                return;
            }
            base.MigrateSection(section);
        }

        /// <summary>
        /// Writes CachedString943 to SettingNode4 and SettingValue05 to SettingNode5. This happens
        /// only for columns whose SettingNode1 ends with SettingSuffix and whose field name equals
        /// fieldName. These are different children from the SettingNode2 and SettingNode3 pair
        /// changed by the 2.5.x and 2.6.0 steps.
        /// </summary>
        private void ResetColumnSettings(string section, string fieldName)
        {
            foreach (XmlNode column in SelectNodes(section))
            {
                XmlNode field = SelectChild(column, StringTable.FieldNameNode());
                if (SelectChild(column, StringTable.SettingNode1()).InnerText.EndsWith(StringTable.SettingSuffix()) && field.InnerText == fieldName)
                {
                    SelectChild(column, StringTable.SettingNode4()).InnerText = StringTable.CachedString943();
                    SelectChild(column, StringTable.SettingNode5()).InnerText = StringTable.SettingValue05();
                }
            }
        }
    }

    [ComVisible(true)]
    public class UpgradeTo3220 : XmlMigration
    {
        public UpgradeTo3220()
        {
            log = LogManager.GetLogger(typeof(UpgradeTo3220));
            version = new Version(3, 22, 0, 0);
        }

        /// <summary>
        /// As in UpgradeTo3200, the else-if chain gives each section at most one definition.
        /// GridName12 already received a FieldName07 definition in UpgradeTo3200. Here it gets
        /// FieldName08 with ColumnAction.Date, SortDirection.Descending and a trailing 1.
        /// </summary>
        public override Hashtable GetItems(string section, bool full)
        {
            ArrayList items = new ArrayList();
            if (section == StringTable.GridName06())
            {
                items.Add(new ColumnDefinition(6, StringTable.FieldName07(), StringTable.ColumnTitle07(), 50, true, true, ColumnAction.Center));
            }
            else if (section == StringTable.GridName05())
            {
                items.Add(new ColumnDefinition(9, StringTable.FieldName07(), StringTable.ColumnTitle07(), 50, true, true, ColumnAction.Center));
            }
            else if (section == StringTable.GridName15())
            {
                items.Add(new ColumnDefinition(5, StringTable.FieldName07(), StringTable.ColumnTitle07(), 50, true, true, ColumnAction.Center));
            }
            else if (section == StringTable.GridName16() || section == StringTable.GridName17())
            {
                items.Add(new ColumnDefinition(4, StringTable.FieldName07(), StringTable.ColumnTitle07(), 50, true, true, ColumnAction.Center));
            }
            else if (section == StringTable.GridName12())
            {
                items.Add(new ColumnDefinition(18, StringTable.FieldName08(), StringTable.ColumnTitle08(), 1, true, false, ColumnAction.Date, SortDirection.Descending, 1));
            }
            return ToHashtable(items);
        }

        /// <summary>
        /// For GridName12 returns ten definitions, built with the constructor that has no leading
        /// integer. ApplyWidths reads this same list back through LoadRecord and looks entries up
        /// by field-name text. Other sections get an empty table.
        /// </summary>
        public override Hashtable LoadRecord(string section)
        {
            ArrayList items = new ArrayList();
            if (section == StringTable.GridName12())
            {
                items.Add(new ColumnDefinition(StringTable.FieldName09(), StringTable.ColumnTitle09(), 105, true, true, ColumnAction.Date, SortDirection.Descending, 0));
                items.Add(new ColumnDefinition(StringTable.FieldName10(), StringTable.ColumnTitle10(), 30, true, true, ColumnAction.Left));
                items.Add(new ColumnDefinition(StringTable.GetCachedString18372(), StringTable.ColumnTitle11(), 125, true, true, ColumnAction.Right));
                items.Add(new ColumnDefinition(StringTable.GetCachedString18369(), StringTable.ColumnTitle12(), 125, true, true, ColumnAction.Right));
                items.Add(new ColumnDefinition(StringTable.GetCachedString18373(), StringTable.ColumnTitle13(), 125, true, true, ColumnAction.Right));
                items.Add(new ColumnDefinition(StringTable.GetCachedString18371(), StringTable.ColumnTitle14(), 125, true, true, ColumnAction.Right));
                items.Add(new ColumnDefinition(StringTable.FieldName11(), StringTable.ColumnTitle15(), 320, true, true, ColumnAction.Left));
                items.Add(new ColumnDefinition(StringTable.GetCachedString18374(), StringTable.ColumnTitle16(), 580, true, true));
                items.Add(new ColumnDefinition(StringTable.FieldName07(), StringTable.ColumnTitle07(), 50, true, true, ColumnAction.Center));
                items.Add(new ColumnDefinition(StringTable.FieldName12(), StringTable.ColumnTitle17(), 10, true, false, ColumnAction.Center, SortDirection.None, 2));
            }
            return ToHashtable(items);
        }

        /// <summary>
        /// Unlike the other overrides, this calls base.MigrateSection first for every section. Only
        /// afterwards, for GridName12, does it adjust widths, so the width pass works on the XML as
        /// the base left it.
        /// </summary>
        public override void MigrateSection(string section)
        {
            base.MigrateSection(section);
            if (section == StringTable.GridName12())
            {
                ApplyWidths(section);
            }
        }

        /// <summary>
        /// Rebuilds the GridName12 definitions through LoadRecord. Then, for each column node whose
        /// field-name text is a key in that table, it copies the definition's Width into the width
        /// node. Columns with no matching key keep their width. Example: a saved FieldName10 column
        /// showing 60 becomes 30 if its definition's Width is 30.
        /// </summary>
        private void ApplyWidths(string section)
        {
            Hashtable columns = LoadRecord(section);
            foreach (XmlNode column in SelectNodes(section))
            {
                XmlNode field = SelectChild(column, StringTable.FieldNameNode());
                XmlNode width = SelectChild(column, StringTable.WidthNode());
                if (columns.ContainsKey(field.InnerText))
                {
                    ColumnDefinition definition = (ColumnDefinition)columns[field.InnerText];
                    // Because of this null check, a column lacking a width child is skipped; no
                    // node is created for it.
                    if (width != null)
                    {
                        width.InnerText = definition.Width.ToString();
                    }
                }
            }
        }

        /// <summary>
        /// Returns an empty collection, so at this version no names are ignored in any section.
        /// </summary>
        public override StringCollection GetIgnoredNames(string section)
        {
            return new StringCollection();
        }
    }
}
