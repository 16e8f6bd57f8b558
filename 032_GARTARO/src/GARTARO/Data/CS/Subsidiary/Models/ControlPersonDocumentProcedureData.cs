/*
 * Holds a case number and a manager's last, first and middle names, and joins the three name parts
 * into one space-separated full name each time it is read.
 */
namespace GARTARO.Data.CS.Subsidiary.Models
{
    using System.Text;

    public class ControlPersonDocumentProcedureData
    {
        public string CaseNumber { get; set; }

        public string ManagerLastname { get; set; }

        public string ManagerFirstname { get; set; }

        public string ManagerMiddlename { get; set; }

        public string ManagerFullname
        {
            get
            {
                var sb = new StringBuilder();
                sb.Append(this.ManagerLastname);
                // A space follows only once something has been written, so a null or empty last
                // name gives no leading space: parts null, "A", "B" yield "A B".
                if (sb.Length > 0) sb.Append(" ");
                sb.Append(this.ManagerFirstname);
                if (sb.Length > 0) sb.Append(" ");
                sb.Append(this.ManagerMiddlename);
                return sb.ToString();
            }
        }
    }
}
