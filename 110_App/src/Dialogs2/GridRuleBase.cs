/*
 * Serves as the base for objects that locate a particular grid row again. FindRow returns null
 * unless a subclass overrides it, and CreateRowWrapper picks the subclass from the row's runtime
 * type. The protected helpers walk group hierarchies: one collects keys from a group up through
 * its parents, and another finds a group in a list by key.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using App.Formats2;
using Xceed.Grid;

namespace Dialogs2
{
	[ComVisible(true)]
	public abstract class GridRuleBase
	{
		public virtual Row FindRow(GridControl grid)
		{
			return null;
		}

		public static GridRuleBase CreateRowWrapper(Row row, string keyField)
		{
			// A null row, or a null or empty key field, gives null for every row type, including
			// group and value rows whose wrappers do not take the key field.
			bool flag = row == null || string.IsNullOrEmpty(keyField);
			GridRuleBase s;
			if (flag)
			{
				s = null;
			}
			else
			{
				// DataRow is tested first, and a row matching none of the three types yields null.
				bool flag2 = row is DataRow;
				if (flag2)
				{
					s = new DataRowKey((DataRow)row, keyField);
				}
				else
				{
					bool flag3 = row is GroupManagerRow;
					if (flag3)
					{
						s = HeaderRowLocator.Create((GroupManagerRow)row);
					}
					else
					{
						bool flag4 = row is ValueRow;
						if (flag4)
						{
							s = FooterRowLocator.Create((ValueRow)row);
						}
						else
						{
							s = null;
						}
					}
				}
			}
			return s;
		}

		/// <summary>
		/// Adds the group's own key and then recurses through its parents, so keys run from
		/// innermost to outermost: a group with key B inside a group with key A gives [B, A].
		/// </summary>
		protected void CollectGroupKeys(Group group, List<object> keys)
		{
			keys.Add(RuntimeHelpers.GetObjectValue(group.Key));
			Group parent = this.GetParentGroup(group);
			bool flag = parent != null;
			if (flag)
			{
				this.CollectGroupKeys(parent, keys);
			}
		}

		protected Group GetParentGroup(Group group)
		{
			// The as cast yields null both when ParentGroup is null and when it is not a Group,
			// which ends the recursion in CollectGroupKeys.
			Group parent = group.ParentGroup as Group;
			Group group2;
			if (parent != null)
			{
				group2 = parent;
			}
			else
			{
				group2 = null;
			}
			return group2;
		}

		protected Group FindGroup(IList<Group> groups, object key)
		{
			// Returns the first group whose key equals the given one by key.Equals, or null when
			// none does; key must not be null, since Equals is called on it.
			return Enumerable.FirstOrDefault<Group>(groups, (Group candidate) => key.Equals(RuntimeHelpers.GetObjectValue(candidate.Key)));
		}
	}
}
