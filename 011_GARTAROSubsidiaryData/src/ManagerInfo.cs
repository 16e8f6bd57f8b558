/*
 * Carries a manager's last, first and middle names and Inn as plain strings.
 */
namespace GARTARO.Subsidiary.Data
{
    public class ManagerInfo
    {
        public string Lastname { get; set; }
        public string Firstname { get; set; }
        public string Middlename { get; set; }
        public string Inn { get; set; }
    }
}
