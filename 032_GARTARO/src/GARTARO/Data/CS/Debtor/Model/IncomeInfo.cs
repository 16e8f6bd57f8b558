/*
 * Plain property bag for an income record over a period (a year plus start and end months), with
 * its totals, source and issuer details. It has no logic, and only some of its properties carry
 * explicit Newtonsoft.Json names.
 */
namespace GARTARO.Data.CS.Debtor.Model
{
    public class IncomeInfo
    {
        private string jobOwner;
        public string JobOwner
        {
            get { return jobOwner; }
            set { jobOwner = value; }
        }

        private string inn;
        public string Inn
        {
            get { return inn; }
            set { inn = value; }
        }

        private int year;
        /// <summary>
        /// Serialized as lowercase "year". Properties without a JsonProperty attribute (JobOwner,
        /// Inn, TaxHolds, FriendlyName, Issuer, Date, SerialNumber) use their C# names, which is
        /// the Json.NET default.
        /// </summary>
        [Newtonsoft.Json.JsonProperty("year")]
        public int Year
        {
            get { return year; }
            set { year = value; }
        }

        /// <summary>
        /// Months are plain ints with no range check, and nothing requires StartMonth to be at most
        /// EndMonth.
        /// </summary>
        private int startMonth;
        [Newtonsoft.Json.JsonProperty("startMonth")]
        public int StartMonth
        {
            get { return startMonth; }
            set { startMonth = value; }
        }

        private int endMonth;
        [Newtonsoft.Json.JsonProperty("endMonth")]
        public int EndMonth
        {
            get { return endMonth; }
            set { endMonth = value; }
        }

        private double incomeAll;
        [Newtonsoft.Json.JsonProperty("incomeAll")]
        public double IncomeAll
        {
            get { return incomeAll; }
            set { incomeAll = value; }
        }

        /// <summary>
        /// AverageIncome is text while IncomeAll is a double, so the average is not computed from
        /// the total here.
        /// </summary>
        private string averageIncome;
        [Newtonsoft.Json.JsonProperty("averageIncome")]
        public string AverageIncome
        {
            get { return averageIncome; }
            set { averageIncome = value; }
        }

        private double taxHolds;
        public double TaxHolds
        {
            get { return taxHolds; }
            set { taxHolds = value; }
        }

        private string infoSource;
        [Newtonsoft.Json.JsonProperty("infoSource")]
        public string InfoSource
        {
            get { return infoSource; }
            set { infoSource = value; }
        }

        private string incomeSource;
        [Newtonsoft.Json.JsonProperty("incomeSource")]
        public string IncomeSource
        {
            get { return incomeSource; }
            set { incomeSource = value; }
        }

        private string friendlyName;
        public string FriendlyName
        {
            get { return friendlyName; }
            set { friendlyName = value; }
        }

        private string issuer;
        public string Issuer
        {
            get { return issuer; }
            set { issuer = value; }
        }

        /// <summary>
        /// Date is kept as a string, with no parsing or format check.
        /// </summary>
        private string date;
        public string Date
        {
            get { return date; }
            set { date = value; }
        }

        private string serialNumber;
        public string SerialNumber
        {
            get { return serialNumber; }
            set { serialNumber = value; }
        }
    }
}
