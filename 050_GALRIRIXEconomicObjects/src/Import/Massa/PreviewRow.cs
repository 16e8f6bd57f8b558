/*
 * Builds one preview row of the Massa import. The constructor creates an item of the type held in
 * ColumnFormat.TypeMassa and sets its note. Then, for each mapped column, it passes the cell text
 * to every parser of that column's format. Before a parser titled "Группа" runs, the text is
 * matched against a group list, normally the one GetAllListGroups returns. Type gives a display
 * label chosen from the item's interfaces.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects.Import;
using GALRIRIX.Economic.Objects;
using GALRIRIX.Economic.Objects.Massa;
using System.Windows.Forms;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System.Data;



namespace GALRIRIX.Economic.Objects.Import.Massa
{
    class PreviewRow : PreviewRowBase
    {
        IMassa m;

        public override IEconomicItem Item { get { return m; } }

        public override string Name { get { return m.Name; } }


        public override string Type
        {
            get
            {
                // The interfaces are checked in this order, and a type implementing none of them
                // gets an empty label.
                Type[] ts = (m).GetType().GetInterfaces();
                if (ts.Contains(typeof(IMassaObject))) return "объект км";
                if (ts.Contains(typeof(IMassaCash))) return "денежные средства";
                if (ts.Contains(typeof(IMassaNDS))) return "НДС";
                if (ts.Contains(typeof(IMassaDeptorsDebt))) return "Дебиторская задолженность";
                return string.Empty;
            }
        }

        object[] gallGroups = null;

        /// <summary>
        /// Top-level item groups are listed except four excluded by id, ordered by kind,
        /// report_order_by and group_id. Each is followed by its child groups, indented by five
        /// spaces. For example, a group "A" with a child "B" yields "A" and then "     B". Each
        /// entry carries the group id and its data row.
        /// </summary>
        public object[] GetAllListGroups()
        {

            List<UIParameter> l = new List<UIParameter>();

            //========== Группы ==========
            ItemGroupDS data_group = ItemGroupBO.GetAllList();
            string criteria_group = string.Format("parent_group_id Is Null And Not {0} And Not group_id='{1}' And Not group_id='{2}' And Not group_id='{3}'",
                "group_id = '00000001-0000-0000-0000-000000000000'",
                DBCommon.GetGuid(DBCommon.SystemItemGroups.GoodForResale),
                DBCommon.GetGuid(DBCommon.SystemItemGroups.GoodWarehouseSaled),
                DBCommon.GetGuid(DBCommon.SystemItemGroups.GoodTransitsion));

            foreach (DataRow r in data_group.ItemGroup.Select(criteria_group, "kind, report_order_by, group_id ASC"))
            {
                ItemGroupDS.ItemGroupRow row_group = (ItemGroupDS.ItemGroupRow)r;

                l.Add(new UIParameter(row_group.name) { Id = row_group.group_id, Obj = row_group });

                string criteria_group2 = string.Format("parent_group_id = '{0}'", row_group.group_id);
                // Children have their own order: iscustom, then group_id, then report_order_by.
                foreach (DataRow r2 in data_group.ItemGroup.Select(criteria_group2, "iscustom ASC, group_id, report_order_by"))
                {
                    ItemGroupDS.ItemGroupRow row_group2 = (ItemGroupDS.ItemGroupRow)r2;
                    // The indent is part of the name; group matching trims it off before comparing
                    // names.
                    string prefix = new String(' ', 5);
                    l.Add(new UIParameter(prefix + row_group2.name) { Id = row_group2.group_id, Obj = row_group2 });

                }
            }

            return  l.ToArray();
        }

        public PreviewRow() { }

        public PreviewRow(SettingsBase settings, DataRow orow, int[] cvmap, int itypecolumn, string note, object[] allGroups = null)
        {
           original_row = orow;
           column_values_map = cvmap;
           status = Status.undefined;
           type = ColumnFormat.TypeMassa;
           // The item type comes from the static ColumnFormat.TypeMassa, which WizardForm sets
           // before the wizard runs.
           m = Activator.CreateInstance(type) as IMassa;
           ((INoteable)m).Note = note;
           gallGroups = allGroups;
           // Each map entry serves both as the index into settings.columns and as the cell index
           // in the original row.
           foreach (int i in column_values_map)
           	{         		
                ColumnFormatBase cf = (ColumnFormatBase)settings.columns[i];
                string txt = original_row[i].ToString();                
                foreach (ICellParser parser in cf.Parsers)
                {
                    if (parser.Name == "Группа")
                    {
                        // The loop does not stop at a match, so the last group whose trimmed name
                        // equals the text wins. An empty cell matches no group.
                        for (int j = 0; j < gallGroups.Length; j++)
                        {
                            UIParameter uipar = (UIParameter)gallGroups[j];
                            if (txt.Trim().Length > 0 && uipar.Name.Trim() == txt.Trim())
                            {
                                ((IMassaObject)(m)).Group = gallGroups[j];
                            }
                        }
                    }
                    // Runs for every parser, the group one included, so a group column sets both
                    // Group (when matched) and GroupName.
                    parser.ParseToItem(txt, m);
                }

        	}
        }       
    }
}
