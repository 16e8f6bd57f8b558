using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Massa
{
    /// <summary>A debtor of the estate chosen for a receivable: its name (Name) and address.</summary>
    public class UIParameterDebitor : UIParameter
    {
        public const string PARAM_ADDRESS = "address";

        public UIParameterDebitor(string name) : base(name)
        {
        }

        public string Address
        {
            set { AddValue(PARAM_ADDRESS, value); }
            get { return GetValue(PARAM_ADDRESS) as string; }
        }
    }
}
