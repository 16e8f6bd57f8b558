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
        public ReportWriter(){}

        public void AppendReport(System.Text.StringBuilder aa)
        {
            aa.Append(App.Resources.StringTable.alq());
            // Inputs, Outputs and Warnings must be assigned before this call; a null list throws
            // NullReferenceException, while an empty one leaves only its heading.
            foreach(DebtorRecord ac in Inputs)
            {
                // Each element is cast to DebtorRecord by foreach, so any other type in the
                // ArrayList throws InvalidCastException.
                aa.AppendFormat(App.Resources.StringTable.alR(), ac.Code, ac.Title);
            }
            // The same separator follows Inputs and Outputs but not Warnings, so the text ends
            // right after the last warning line.
            aa.Append(App.Resources.StringTable.CachedString745());
            aa.Append(App.Resources.StringTable.alr());
            foreach(DebtorRecord ae in Outputs)
            {
                aa.AppendFormat(App.Resources.StringTable.alR(), ae.Code, ae.Title);
            }
            aa.Append(App.Resources.StringTable.CachedString745());
            aa.Append(App.Resources.StringTable.alS());
            foreach(DebtorRecord ag in Warnings)
            {
                aa.AppendFormat(App.Resources.StringTable.alR(), ag.Code, ag.Title);
            }
        }// end of AppendReport
    }//end of ReportWriter
}
