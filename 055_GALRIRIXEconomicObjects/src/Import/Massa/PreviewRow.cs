/*
 * One row of the Massa import preview. The internal constructor creates an item of the type held
 * in the static ColumnFormat.TypeMassa, sets its note, and runs every parser of each mapped column
 * over that column's cell text. Name and Type read the created item. GetAllListGroups builds the
 * selectable group list from the database: root groups, each followed by its indented children.
 * The parameterless constructor lets Step_ParseRows reach that method.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GALRIRIX.Economic.Import;
using OBVEVO.Data.BO;
using OBVEVO.Data;
using System.Data;
using GALRIRIX.Economic.Objects.Massa;
namespace GALRIRIX.Economic.Objects.Import.Massa
{
    class PreviewRow : PreviewRowBase
    {
        private IMassa _item;
        public override IEconomicItem Item
        {
            get
            {
                return _item;
            }
        }

        public override string Name
        {
            get
            {
                return _item.Name;
            }
        }


        public override string Type
        {
            get
            {
                // Interfaces are checked in the same order as PredefinedMassa.GetPredefined, so
                // the first match picks the label. An item with none of these interfaces gets an
                // empty string.
                var iTypes = _item.GetType().GetInterfaces();
                if (iTypes.Contains(typeof(IMassaObject)))
                {
                    return "объект км";
                }
                else if (iTypes.Contains(typeof(IMassaCash)))
                {
                    return "денежные средства";
                }
                else if (iTypes.Contains(typeof(IMassaNDS)))
                {
                    return "НДС";
                }
                else if (iTypes.Contains(typeof(IMassaDeptorsDebt)))
                {
                    return "Дебиторская задолженность";
                }

                return string.Empty;
            }
        }

        public PreviewRow() { }

        /// <summary>
        /// Список групп
        /// </summary>
        /// <returns></returns>

        #region Массив UIParameters - статические типы объектов о.о UIParameters.Obj группы
        public object[] GetAllListGroups()
        {
            List<UIParameter> lst = new List<UIParameter>();

            ItemGroupDS ds_group = ItemGroupBO.GetAllList((IDbConnection)null);
            // Roots are groups with no parent, excluding one fixed id and three system groups
            // whose ids come from DBCommon.GetGuid.
            string f_root = string.Format("parent_group_id Is Null And Not {0} And Not group_id='{1}' And Not group_id='{2}' And Not group_id='{3}'",
                "group_id = '00000001-0000-0000-0000-000000000000'",
                                                            DBCommon.GetGuid(DBCommon.SystemItemGroups.mcVerification),
                                                            DBCommon.GetGuid(DBCommon.SystemItemGroups.mcPretensions),
                                                            DBCommon.GetGuid(DBCommon.SystemItemGroups.mcTransactionsCourt));
            // Roots are sorted by kind, report order and id, and each root is followed directly by
            // its own children, so the list reads as a two-level tree.
            foreach (DataRow dr1 in ds_group.ItemGroup.Select(f_root, "kind, report_order_by, group_id ASC"))
            {
                ItemGroupDS.ItemGroupRow root = (ItemGroupDS.ItemGroupRow)dr1;
                lst.Add(new UIParameter(root.name) { Id = root.group_id, Obj = root });
                string f_children = string.Format("parent_group_id = '{0}'", root.group_id);
                foreach (DataRow dr2 in ds_group.ItemGroup.Select(f_children, "iscustom ASC, group_id, report_order_by"))
                {
                    ItemGroupDS.ItemGroupRow child = (ItemGroupDS.ItemGroupRow)dr2;
                    // Five leading spaces mark a child. The constructor matches with EndsWith, so
                    // the indent does not stop a child from matching its plain name.
                    string name = new string(' ', 5) + child.name;
                    lst.Add(new UIParameter(name) { Id = child.group_id, Obj = child });
                }
            }
            // The elements are UIParameter objects returned as object[]; the constructor casts
            // each one back to UIParameter.
            return (lst as List<UIParameter>).ToArray();
        }
        #endregion

        object[] all_groups;
        /// <summary>
        /// Each entry of cvmap is a column index, used both to pick the settings column and to read
        /// the cell of orow with that index.
        /// </summary>
        internal PreviewRow(SettingsBase settings, DataRow orow, int[] cvmap, int itypecolumn, string note, object[] allGroups = null)
        {
            original_row = orow;
            column_values_map = cvmap;
            status = Status.isUndefined;
            type = ColumnFormat.TypeMassa;
            // TypeMassa is static and set by WizardForm, so it must be set before any preview row
            // is built.
            _item = Activator.CreateInstance(type) as IMassa;//создаем объекты которые можно добавить

            ((INoteable)_item).Note = note;
            all_groups = allGroups;

            foreach (int cvalue in column_values_map)
            {
                ColumnFormatBase cf = (ColumnFormatBase)settings.columns[cvalue];
                string str = original_row[cvalue].ToString();
                foreach (ICellParser cp in cf.Parsers)
                {
                    if (cp.Name == "Группа")
                    {
                        // Every entry is checked and the last match wins, and empty text matches
                        // nothing. For example, cell "Cars" matches root "Cars" and child "
                        // Old Cars"; the child comes later in the list, so it becomes the Group.
                        for (int i = 0; i < all_groups.Length; i++)
                        {
                            if (!string.IsNullOrEmpty(str) && ((UIParameter)all_groups[i]).Name.EndsWith(str))
                            {
                                ((IMassaObject)_item).Group = all_groups[i];
                            }
                        }
                    }
                    // The matched group does not replace normal parsing: every parser, including
                    // the group one, still receives the raw text.
                    cp.ParseToItem(str, _item);
                }
            }
        }
    }
}
