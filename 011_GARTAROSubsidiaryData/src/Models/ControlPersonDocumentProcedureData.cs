/*
 * Holds a case number and the manager's name parts, and composes the manager's full name from
 * them.
 */
using System.Linq;
using System.Text;

namespace GARTARO.Subsidiary.Data.Models
{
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

                sb.Append(ManagerLastname);

                // A space follows each part once anything has been written, so "Smith", "John",
                // "Lee" gives "Smith John Lee"; an empty middle name still leaves the space after
                // the first name.
                if (sb.Length > 0)
                    sb.Append(" ");

                sb.Append(ManagerFirstname);

                if (sb.Length > 0)
                    sb.Append(" ");

                sb.Append(ManagerMiddlename);

                return sb.ToString();
            }
        }
    }
}
