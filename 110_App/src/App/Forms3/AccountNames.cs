/*
 * Adds three string constants to the CustomFieldNames set, each equal to its own member name.
 */
using PersonalPropertyReports;

namespace App.Forms3
{
    public class AccountNames : CustomFieldNames
    {
        public const string AccountTransaction = "AccountTransaction";

        public const string Income = "Income";

        public const string Outcome = "Outcome";
    }
}
