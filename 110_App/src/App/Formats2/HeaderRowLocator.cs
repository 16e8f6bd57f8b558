/*
 * Records where a group header or footer row sits in an Xceed grid as a list of group keys, so
 * that the row can be looked up again later from a GridControl. Each locator fills its key list
 * from the row's parent group through CollectGroupKeys and then reverses it. FindRow starts at the
 * grid's top-level groups and descends one level for each key. HeaderRowLocator returns the
 * reached group's first header row, FooterRowLocator the footer row at the index it remembered,
 * and both return null when a level finds no match.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Windows.Forms;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Data.SqlClient;
using Xceed.Grid;
using Dialogs2;

namespace App.Formats2
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class HeaderRowLocator : GridRuleBase
    {
        /// <summary>
        /// Keys in the order FindRow consumes them: the first key is matched against grid.Groups,
        /// and each next key against the Groups of the group just matched.
        /// </summary>
        private List<object> groupKeys;

        // Methods
        public static HeaderRowLocator Create(GroupManagerRow row)
        {
            // Null is returned instead of throwing, so callers must check the result; a row whose
            // parent group is not a Group cannot be described by keys.
            if (((row == null) || (row.ParentGroup == null)) || !(row.ParentGroup is Group))
            {
                return null;
            }
            else
            {
                return new HeaderRowLocator(row);
            }
        }

        public HeaderRowLocator(GroupManagerRow row)
        {
            this.groupKeys = new List<object>();
            this.CollectGroupKeys((Group)row.ParentGroup, this.groupKeys);
            // The list is reversed after collecting because FindRow walks it from the top level of
            // the grid downward.
            this.groupKeys.Reverse();
            return;
        }

        public override Row FindRow(GridControl grid)
        {
            IList<Group> groups = grid.Groups.Cast<Group>().ToList<Group>();
            Group group = null;
            // When no keys were collected, group stays null and FindRow returns null.
            foreach (object key in this.groupKeys)
            {
                group = this.FindGroup(groups, key);
                if (group == null)
                {
                    // A key that matches nothing at its level stops the descent, and the null
                    // group makes FindRow return null.
                    break;
                }

                groups = group.Groups.Cast<Group>().ToList<Group>();
            }

            if ((group != null) && (group.HeaderRows.Count > 0))
            {
                return group.HeaderRows[0];
            }
            else
            {
                return null;
            }
        }
    }
}
namespace App.Formats2
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class FooterRowLocator : GridRuleBase
    {
        private List<object> groupKeys;
        private int footerIndex;

        // Methods
        public static FooterRowLocator Create(ValueRow row)
        {
            // Unlike HeaderRowLocator.Create this does not test row for null, so a null row throws
            // here.
            if (!(row.ParentGroup is Group))
            {
                return null;
            }
            else
            {
                return new FooterRowLocator(row);
            }
        }

        public FooterRowLocator(ValueRow row)
        {
            this.groupKeys = new List<object>();
            Group group = (Group)row.ParentGroup;
            // IndexOf returns -1 if the row is not among its group's footers; FindRow then refuses
            // to return anything.
            this.footerIndex = group.FooterRows.IndexOf(row);
            this.CollectGroupKeys(group, this.groupKeys);
            this.groupKeys.Reverse();
            return;
        }

        public override Row FindRow(GridControl grid)
        {
            IList<Group> groups = grid.Groups.Cast<Group>().ToList<Group>();
            Group group = null;
            foreach (object key in this.groupKeys)
            {
                group = this.FindGroup(groups, key);
                if (group == null)
                {
                    break;
                }

                groups = group.Groups.Cast<Group>().ToList<Group>();
            }

            // The index is checked against the current footer count, because the group found later
            // may have fewer footer rows, e.g. index 2 with only 2 footers gives null.
            if ((group != null) && (this.footerIndex >= 0) && (group.FooterRows.Count > this.footerIndex))
            {
                return group.FooterRows[this.footerIndex];
            }
            else
            {
                return null;
            }
        }
    }
}
