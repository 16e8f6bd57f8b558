/*
 * Checks a code against every FileFormat in SummarySettings.Exported. Both sides are trimmed and
 * lower-cased, and the code matches either the format code alone or that code with a StringTable
 * prefix in front; a null argument makes Trim throw.
 */
using System;
using App.Formats2;
using App.Forms3;
using App.Resources;

namespace App.Access
{
    public abstract class AccessChecker
    {
        public static bool IsAuthorized(string aa)
        {
            string ab = aa.Trim().ToLower();
            foreach (object ad in SummarySettings.Exported())
            {
                if (ad is FileFormat)
                {
                    string ae = (ad as FileFormat).Code.Trim().ToLower();
                    if (ab == ae || ab == StringTable.BJ() + ae)
                    {
                        return true;
                    }
                }
            }
            return false;
        }
    }
}
