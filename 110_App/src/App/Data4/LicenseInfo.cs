/*
 * Holds one license record and renders it as status text. The two constructors differ only in
 * Level, which the ten-argument one leaves at 0, so no level suffix is shown. GetStatusMessage and
 * ToString choose a branch in the same order (time-limited, no expiry, expired, active) using the
 * NeverExpires and NoDate sentinels. ToString also names Product.
 */
using System;
using System.Runtime.InteropServices;
using log4net;
using App.Resources;


namespace App.Data4
{
    [ComVisible(true)]
    public class LicenseInfo
    {
        internal string Name;

        internal string Company;

        internal string Email;

        internal string Product;

        internal DateTime IssueDate;

        internal string Comment = string.Empty;

        /// <summary>
        /// When false, both text methods skip the date branches and the user and level suffixes
        /// entirely.
        /// </summary>
        internal bool IsValid = false;

        /// <summary>
        /// Zero selects the fixed auH suffix instead of a formatted user count.
        /// </summary>
        internal int UserCount = 0;

        internal DateTime ExpiryDate;

        internal int Level;

        internal string Token = string.Empty;

        internal string Hash = string.Empty;

        private static ILog Log = LogManager.GetLogger(typeof(LicenseInfo));

        /// <summary>
        /// This sentinel is compared by Year only, so any date in 2099 counts as not time-limited.
        /// </summary>
        internal static DateTime NeverExpires = new DateTime(2099, 10, 1);

        /// <summary>
        /// Sentinel for an unset date. An ExpiryDate in year 1900 or earlier, including
        /// default(DateTime), is treated as having no expiry.
        /// </summary>
        internal static DateTime NoDate = new DateTime(1900, 1, 1);

        public LicenseInfo(string name, string company, string email, string product, DateTime issueDate, bool isValid, int userCount, DateTime expiryDate, int level,
            string token, string hash)
        {
            IssueDate = NoDate;
            Name = name;
            Company = company;
            Email = email;
            Product = product;
            IssueDate = issueDate;
            IsValid = isValid;
            UserCount = userCount;
            ExpiryDate = expiryDate;
            Level = level;
            Token = token;
            Hash = hash;
        }

        public LicenseInfo(string name, string company, string email, string product, DateTime issueDate, bool isValid, int userCount, DateTime expiryDate, string token,
            string hash)
        {
            IssueDate = NoDate;
            Name = name;
            Company = company;
            Email = email;
            Product = product;
            IssueDate = issueDate;
            IsValid = isValid;
            UserCount = userCount;
            ExpiryDate = expiryDate;
            Token = token;
            Hash = hash;
        }

        /// <summary>
        /// True when IssueDate falls before year 2099. For example, an IssueDate of 2023-05-01
        /// gives true, while NeverExpires or any other 2099 date gives false.
        /// </summary>
        internal bool IsTimeLimited()
        {
            return IssueDate.Year < NeverExpires.Year;
        }

        /// <summary>
        /// True only when the local time is strictly after IssueDate plus 45 days. A license issued
        /// 2023-03-01 at midnight has a grace period ending 2023-04-15 at midnight, and any later
        /// moment is past it.
        /// </summary>
        internal bool IsPastGrace()
        {
            return IsTimeLimited() && DateTime.Compare(DateTime.Now, IssueDate.AddDays(45.0)) > 0;
        }

        /// <summary>
        /// The local clock must be strictly later than ExpiryDate, including its time of day.
        /// </summary>
        internal bool IsExpiredNow()
        {
            return DateTime.Compare(DateTime.Now, ExpiryDate) > 0;
        }

        /// <summary>
        /// Branch order matters. A time-limited license shows its grace-end date even if ExpiryDate
        /// is set, and the expiry checks run only for licenses issued in 2099 or later.
        /// </summary>
        public string GetStatusMessage()
        {
            string result;
            if (IsValid)
            {
                if (IsTimeLimited())
                {
                    result = string.Format(StringTable.auF(), IssueDate.AddDays(45.0));
                }
                else if (ExpiryDate.Year <= NoDate.Year)
                {
                    result = string.Format(StringTable.auf());
                }
                else if (IsExpiredNow())
                {
                    result = string.Format(StringTable.auG(), ExpiryDate);
                }
                else
                {
                    result = string.Format(StringTable.aug(), ExpiryDate);
                }

                if (UserCount == 0)
                {
                    result += StringTable.auH();
                }
                else
                {
                    result += string.Format(StringTable.auh(), UserCount);
                }

                // Any nonzero Level appends the suffix, negative values included; only exactly 0
                // omits it.
                if (Level != 0)
                {
                    result += string.Format(StringTable.auI(), Level);
                }
            }
            else
            {
                result = string.Format(StringTable.aui());
            }

            return result;
        }

        /// <summary>
        /// Mirrors GetStatusMessage with Product as the first format argument. The user and level
        /// suffix strings are shared with it; only the leading messages differ.
        /// </summary>
        public override string ToString()
        {
            string result;
            if (IsValid)
            {
                if (IsTimeLimited())
                {
                    result = string.Format(StringTable.auJ(), Product, IssueDate.AddDays(45.0));
                }
                else if (ExpiryDate.Year <= NoDate.Year)
                {
                    result = string.Format(StringTable.auj(), Product);
                }
                else if (IsExpiredNow())
                {
                    result = string.Format(StringTable.auK(), Product, ExpiryDate);
                }
                else
                {
                    result = string.Format(StringTable.auk(), Product, ExpiryDate);
                }

                if (UserCount == 0)
                {
                    result += StringTable.auH();
                }
                else
                {
                    result += string.Format(StringTable.auh(), UserCount);
                }

                if (Level != 0)
                {
                    result += string.Format(StringTable.auI(), Level);
                }
            }
            else
            {
                result = string.Format(StringTable.auL(), Product);
            }

            return result;
        }
    }
}
