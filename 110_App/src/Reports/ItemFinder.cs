/*
 * Finds rows of a flag table by a linear scan in table order: by the lowercased text before the
 * first period of the row name, by identifier, or by that segment plus a substring built from a
 * file name's numeric suffix. Each method walks table.Rows with an explicit enumerator, disposes
 * it in finally if it is disposable, and returns the first match, or null or false when none
 * matches.
 */
using App.Resources;
using CreditorRegistry;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace Reports
{
    [ComVisible(true)]
    public class ItemFinder
    {
        /// <summary>
        /// Shared by every lookup, so changing it changes how all names and file names are split.
        /// </summary>
        protected static char[] separators = new char[] {'.'};

        public static InternalDataSet.FlagRow2 FindByFirstSegment(InternalDataSet.FlagTable table, string firstSegment) {
            IEnumerator enumerator = default;

            try
            {
                enumerator = table.Rows.GetEnumerator();

                while (enumerator.MoveNext())
                {
                    var row = (InternalDataSet.FlagRow2)enumerator.Current;

                    // Only the row side is lowercased and the compare is binary, so firstSegment
                    // must already be lowercase to match; for example, a row named "Main.x"
                    // matches "main" but not "Main".
                    if (Operators.CompareString(row.Name.Split(separators)[0].ToLower(), firstSegment, false) == 0)
                    {
                        return row;
                    }
                }
            }
            finally
            {
                (enumerator as IDisposable)?.Dispose();
            }

            return null;
        }

        public static InternalDataSet.FlagRow2 FindByGuid(InternalDataSet.FlagTable table, System.Guid identifier) {
            IEnumerator enumerator = default;

            try
            {
                enumerator = table.Rows.GetEnumerator();

                while (enumerator.MoveNext())
                {
                    var row = (InternalDataSet.FlagRow2)enumerator.Current;

                    // Returns the first row with an equal Guid; later duplicates are never
                    // reached.
                    if ((row.Identifier.Equals(identifier)))
                    {
                        return row;
                    }
                }
            }
            finally
            {
                (enumerator as IDisposable)?.Dispose();
            }

            return null;
        }

        public static InternalDataSet.FlagRow2 FindByPrefixAndIndex(InternalDataSet.FlagTable table, string fileName, string prefix, string firstSegment) {
            IEnumerator enumerator = default;

            // The last period-separated part is taken, so "report.3" gives "3"; a name without a
            // period uses the whole name.
            string[] parts = fileName.Split(separators);
            string suffix = parts[parts.Length - 1];
            int index = default;

            try {
                // "007" parses to 7, so leading zeros are dropped from the rebuilt suffix; a
                // number beyond the int range raises OverflowException, which this catch does not
                // handle.
                index = int.Parse(suffix);
                suffix = StringTable.IndexPrefix() + index;
            } catch (FormatException ex) {
                ProjectData.SetProjectError(ex);

                // Any non-numeric ending, such as "txt", falls back to the unnumbered suffix.
                suffix = StringTable.UnnumberedSuffix();
                ProjectData.ClearProjectError();
            }

            try
            {
                enumerator = table.Rows.GetEnumerator();

                while (enumerator.MoveNext())
                {
                    var row = (InternalDataSet.FlagRow2)enumerator.Current;

                    if (Operators.CompareString(row.Name.Split(separators)[0].ToLower(), firstSegment, false) == 0)
                    {
                        // The row name is lowercased but prefix and suffix are not, and they may
                        // appear anywhere in the name.
                        if (row.Name.ToLower().IndexOf(prefix + suffix) > -1)
                        {
                            return row;
                        }
                    }
                }
            }
            finally
            {
                (enumerator as IDisposable)?.Dispose();
            }

            return null;
        }

        /// <summary>
        /// Same scan as FindByGuid, but only reports whether a match exists.
        /// </summary>
        public static bool ContainsGuid(InternalDataSet.FlagTable table, System.Guid identifier) {
            IEnumerator enumerator = default;

            try
            {
                enumerator = table.Rows.GetEnumerator();

                while (enumerator.MoveNext())
                {
                    var row = (InternalDataSet.FlagRow2)enumerator.Current;

                    if (row.Identifier.Equals(identifier))
                    {
                        return true;
                    }
                }
            }
            finally
            {
                (enumerator as IDisposable)?.Dispose();
            }

            return false;
        }
    }
}
