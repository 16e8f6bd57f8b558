/*
 * Abstract view of one DataRow in a result grid. ColumnIndexes maps logical columns 0 to 29 to
 * DataRow column positions, and State selects a status color and text. Subclasses supply the
 * status object, label and note. ResultEnumerator yields GetStatus only for rows whose State is
 * Passed.
 */
using System;
using System.Data;
using System.Drawing;
using App.Resources;

namespace App.Import2
{
    #region Internal

    public abstract class ReportRow
    {
        #region Nested types

        /// <summary>
        /// Neutral is the zero value, so a new row reports Neutral until State is set.
        /// </summary>
        public enum ResultState
        {
            Neutral = 0,
            Passed = 1,
            Failed = 2,
        }

        #endregion

        #region Public methods

        public DataRow Row;
        public int[] ColumnIndexes;
        public ResultState State;
        public Type ValueType;

        public abstract ITypeProvider GetStatus();
        public abstract string GetLabel();
        public abstract string GetNote();

        /// <summary>
        /// Passed maps to green and Failed to red; any other value, including Neutral, maps to
        /// light gray.
        /// </summary>
        public Color GetStateColor()
        {
            switch (State)
            {
                case ResultState.Passed:
                    return PassedColor;
                case ResultState.Failed:
                    return FailedColor;
                default:
                    return NeutralColor;
            }
        }

        /// <summary>
        /// Neutral rows show the gray, and rows in any other state keep the colour the caller
        /// passes in.
        /// </summary>
        public Color ResolveColor(Color color)
        {
            if (State == ResultState.Neutral)
                return NeutralColor;
            else
                return color;
        }
        #endregion

        #region Public properties

        /// <summary>
        /// Neutral and any unlisted value give the empty text.
        /// </summary>
        public string GetStateText()
        {
            switch (State)
            {
                case ResultState.Passed:
                    return StringTable.StatePassedText();
                case ResultState.Failed:
                    return StringTable.StateFailedText();
                default:
                    return StringTable.EmptyText();
            }
        }

        #endregion

        #region Protected methods

        /// <summary>
        /// The index is a logical column, and ColumnIndexes[index] picks the DataRow column; for
        /// example, ColumnIndexes = {4, 0} makes GetColumn0 read column 4. An index past
        /// ColumnIndexes throws IndexOutOfRangeException, and a DBNull value gives an empty string.
        /// </summary>
        private string GetValue(int index)
        {
            return Row[ColumnIndexes[index]].ToString();
        }
        #endregion

        #region Column indexes
        
        /// <summary>
        /// Count of the GetColumnN accessors, 0 to 29. The field is static and writable, and the
        /// accessors do not read it.
        /// </summary>
        internal static int ColumnCount = 30;

        #region Public properties

        /// <summary>
        /// Each accessor returns GetValue of its own number, so GetColumnN needs at least N+1
        /// entries in ColumnIndexes.
        /// </summary>
        public string GetColumn0() { return GetValue(0); }
        public string GetColumn1() { return GetValue(1); }
        public string GetColumn2() { return GetValue(2); }
        public string GetColumn3() { return GetValue(3); }
        public string GetColumn4() { return GetValue(4); }
        public string GetColumn5() { return GetValue(5); }
        public string GetColumn6() { return GetValue(6); }
        public string GetColumn7() { return GetValue(7); }
        public string GetColumn8() { return GetValue(8); }
        public string GetColumn9() { return GetValue(9); }
        public string GetColumn10() { return GetValue(10); }
        public string GetColumn11() { return GetValue(11); }
        public string GetColumn12() { return GetValue(12); }
        public string GetColumn13() { return GetValue(13); }
        public string GetColumn14() { return GetValue(14); }
        public string GetColumn15() { return GetValue(15); }
        public string GetColumn16() { return GetValue(16); }
        public string GetColumn17() { return GetValue(17); }
        public string GetColumn18() { return GetValue(18); }
        public string GetColumn19() { return GetValue(19); }
        public string GetColumn20() { return GetValue(20); }
        public string GetColumn21() { return GetValue(21); }
        public string GetColumn22() { return GetValue(22); }
        public string GetColumn23() { return GetValue(23); }
        public string GetColumn24() { return GetValue(24); }
        public string GetColumn25() { return GetValue(25); }
        public string GetColumn26() { return GetValue(26); }
        public string GetColumn27() { return GetValue(27); }
        public string GetColumn28() { return GetValue(28); }
        public string GetColumn29() { return GetValue(29); }

        #endregion

        #endregion
        protected ReportRow()
        {
        }
        #region Fields

        /// <summary>
        /// These are instance fields, so every row carries its own copy of the green (0,128,0), red
        /// and light gray (222,222,222) colours.
        /// </summary>
        private Color PassedColor = Color.FromArgb(0, 128, 0);
        private Color FailedColor = Color.FromArgb(255, 0, 0);
        private Color NeutralColor = Color.FromArgb(222, 222, 222);

        #endregion
    }

    #endregion
}
