/*
 * Builds a text report from three lists of debtor records, appending it to a caller's
 * StringBuilder; an empty exception type sits alongside. Callers assign Inputs, Outputs and
 * Warnings, then call AppendReport, which writes each list as a section with a header and one line
 * per record.
 */
namespace DataAccess
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ReportException : System.Exception
    {
        public ReportException(){}
    }//end of ReportException
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ReportWriter
    {
        //ArrayList<DebtorRecord>
        public System.Collections.ArrayList Warnings;
        //ArrayList<DebtorRecord>
        public System.Collections.ArrayList Outputs;
        //ArrayList<DebtorRecord>
        public System.Collections.ArrayList Inputs;
        /// <summary>
        /// The lists stay null here, and a foreach over a null list throws NullReferenceException.
        /// </summary>
        public ReportWriter(){}

        public void AppendReport(System.Text.StringBuilder builder)
        {
            builder.Append(App.Resources.StringTable.alq());
            // Each element is cast to DebtorRecord, so any other type throws InvalidCastException
            // after earlier text is already appended.
            foreach(DebtorRecord input in Inputs)
            {
                // Code is format argument 0 and Title is argument 1.
                builder.AppendFormat(App.Resources.StringTable.alR(), input.Code, input.Title);
            }
            builder.Append(App.Resources.StringTable.CachedString745());
            builder.Append(App.Resources.StringTable.alr());
            foreach(DebtorRecord output in Outputs)
            {
                builder.AppendFormat(App.Resources.StringTable.alR(), output.Code, output.Title);
            }
            builder.Append(App.Resources.StringTable.CachedString745());
            builder.Append(App.Resources.StringTable.alS());
            foreach(DebtorRecord warning in Warnings)
            {
                builder.AppendFormat(App.Resources.StringTable.alR(), warning.Code, warning.Title);
            }
        }// end of AppendReport
    }//end of ReportWriter
}
