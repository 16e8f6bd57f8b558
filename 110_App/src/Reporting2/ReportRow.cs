/*
 * A plain holder for one line of PeriodReport: a caption, a line code, a key and two value
 * strings, all set once in the constructor.
 */
#pragma warning disable
namespace Reporting2
{
    
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ReportRow
    {
        
        public string Caption;
        
        public int LineCode;
        
        public string Key;
        
        /// <summary>
        /// PeriodReport fills this from its start row, and fills PreviousValue from its end row.
        /// </summary>
        public string CurrentValue;
        
        public string PreviousValue;
        
        public ReportRow(string caption, int lineCode, string key, string currentValue, string previousValue)
        {
            this.Caption = caption;
            this.LineCode = lineCode;
            this.Key = key;
            this.CurrentValue = currentValue;
            this.PreviousValue = previousValue;
        }
    }
}
