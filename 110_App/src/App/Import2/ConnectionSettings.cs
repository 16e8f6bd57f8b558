using System;
using System.Text;

namespace App.Import2
{
    /// <summary>
    /// Represents connection string 
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ConnectionSettings
    {
        /// <summary>
        /// Value of NetworkLibrary key
        /// </summary>
        public string serverName = string.Empty;
        /// <summary>
        /// Value of Password key
        /// </summary>
        public string password = string.Empty;
        /// <summary>
        /// Microsoft SQL Server entrance login
        /// </summary>
        public string userName = string.Empty;
        /// <summary>
        /// Value of AttachDBFileName key
        /// </summary>
        public string databaseName = string.Empty;
        /// <summary>
        /// Microsoft SQL Server name or IP address or full path to the catalog
        /// </summary>
        public string dataSource = string.Empty;
        /// <summary>
        /// Checks for using of the user name and database file keys instead of the data source.
        /// </summary>
        public bool IsExtended = false;
        /// <summary>
        /// Clears this instance of the ConnectionSettings class
        /// </summary>
        public void Reset()
        {
            serverName = string.Empty;
            password = string.Empty;
            userName = string.Empty;
            databaseName = string.Empty;
            dataSource = string.Empty;
            IsExtended = false;
        }

        /// <summary>
        /// Parses string from the Web.config file for being used as a value of a connection string
        /// </summary>
        /// <param name="aa">SQL Server or OLE DB connection string</param>
        private void ParseConfigString(string aa)
        {
            int loc0, loc1 = 0;
            while (true)
            {
                // Each segment runs from one '/' to the next, and its key is the single character
                // after the slash: 'n' gives the server name, 'd' the data source.
                loc0 = aa.IndexOf('/', loc1);
                if (loc0 == -1)
                    break;
                loc1 = aa.IndexOf('/', loc0 + 1);
                if (loc1 == -1)
                    loc1 = aa.Length;
                string loc2 = aa.Substring(loc0, loc1 - loc0);
                char loc3 = aa[loc0 + 1];
                // The value is the text between the first and last double quote; a segment without
                // two quotes gives a negative length and throws.
                loc2 = loc2.Substring(loc2.IndexOf('"') + 1, loc2.LastIndexOf('"') - loc2.IndexOf('"') - 1);
                if (loc2.Length > 0)
                {
                    if (loc3 == 'n')
                        serverName = loc2;
                    else if (loc3 == 'd')
                        dataSource = loc2;
                }
            }
        }
        /// <summary>
        /// Parses string from the connection string file for being used as a value of a connection string
        /// </summary>
        /// <param name="aa"><para>SQL Server or OLE DB connection string. Must be not empty or null reference.</para></param>
        private void ParseConnectionString(string aa)
        {
            int loc0 = 0, loc1 = 0;
            while (true)
            {
                // Only pairs ending in ';' are read, so a trailing pair without a semicolon is
                // ignored.
                loc1 = aa.IndexOf(';', loc0);
                if (loc1 == -1)
                    break;
                string loc2 = aa.Substring(loc0, loc1 - loc0);
                // A pair without '=' or without two quotes makes Substring throw.
                string loc3 = loc2.Substring(0, loc2.IndexOf('='));
                loc2 = loc2.Substring(loc2.IndexOf('"') + 1, loc2.LastIndexOf('"') - loc2.IndexOf('"') - 1);
                loc0 = loc1 + 1;
                // Empty quoted values and unknown keys are skipped, so the field keeps its reset
                // value.
                if (loc2.Length > 0)
                {
                    if (loc3 == DataTransfer.Resource.NeLi)
                        serverName = loc2;
                    else if (loc3 == DataTransfer.Resource.DataSo)
                        dataSource = loc2;
                    else if (loc3 == DataTransfer.Resource.UsId)
                        userName = loc2;
                    else if (loc3 == DataTransfer.Resource.AtDBFileNa)
                        databaseName = loc2;
                }
            }
        }
        /// <summary>
        /// Sets the fields from the given string for the given kind of source
        /// </summary>
        /// <param name="aa"><para>Type of the search string.</para></param>
        /// <param name="ab"><para>SQL Server or OLE DB connection string. Include a set of semicolon-separated parameter = value pairs. Must be not empty or null reference.</para></param>
        /// <returns>true if the parts was created or vice versa.</returns>
        public bool Load(StatusCode aa, string ab)
        {
            // Reset first so no field carries over from an earlier Load, including for an
            // unsupported kind that returns false.
            Reset();
            switch (aa)
            {
                case StatusCode.Code4:
                    IsExtended = false;
                    ParseConfigString(ab);
                    return true;
                case StatusCode.Code5:
                    ParseConnectionString(ab);
                    // Extended mode is on exactly when a user name was found, which switches the
                    // description and detailed output to user and file fields.
                    IsExtended = ((userName.Length > 0) ? true : false);
                    return true;
                default:
                    break;
            }
            return false;
        }
        /// <summary>
        /// Combines and returns the result string of the parts
        /// </summary>
        /// <returns>Result connection string.</returns>
        public string BuildDescription()
        {
            System.Text.StringBuilder loc0 = new System.Text.StringBuilder();
            if (serverName != string.Empty && serverName != null)
            {
                loc0.AppendFormat(DataTransfer.Resource.LoadHelper1, serverName);
            }
            if (password != string.Empty && password != null)
            {
                // Only asterisks are shown, one per character, so the length of the password stays
                // visible.
                loc0.AppendFormat(DataTransfer.Resource.PasswordMask, MaskValue(password));
            }
            if (!IsExtended)
            {
                if (dataSource != string.Empty && dataSource != null)
                {
                    loc0.AppendFormat(DataTransfer.Resource.Error48, dataSource);
                }
            }
            else
            {
                if (userName != string.Empty && userName != null)
                {
                    loc0.AppendFormat(DataTransfer.Resource.Error34, userName);
                }
                if (databaseName != string.Empty && databaseName != null)
                {
                    loc0.AppendFormat(DataTransfer.Resource.DBFileName, databaseName);
                }
            }
            // With every field empty, a fallback message is returned so the description is never
            // blank.
            if (loc0.ToString() == string.Empty)
            {
                loc0.Append(DataTransfer.Resource.Error20);
            }
            return loc0.ToString();
        }
        /// <summary>
        /// Creates string for password view
        /// </summary>
        /// <param name="aa">Value to hide</param>
        public string MaskValue(string aa)
        {
            System.Text.StringBuilder loc0 = new System.Text.StringBuilder();
            for (int loc1 = 0; loc1 < aa.Length; loc1++)
            {
                loc0.Append("*");
            }
            return loc0.ToString();
        }
        /// <summary>
        /// Checks for fully created of result connection string.
        /// </summary>
        /// <param name="aa"><para>See StatusCode.</para></param>
        /// <returns>true if fully created and false otherwise.</returns>
        public bool IsSourceValid(StatusCode aa)
        {
            bool loc0 = false;
            switch (aa)
            {
                // Code4 always counts as valid, even with all fields empty.
                case StatusCode.Code4:
                    loc0 = true;
                    break;
                case StatusCode.Code5:
                    if (IsExtended)
                        loc0 = !string.IsNullOrEmpty(userName) && !string.IsNullOrEmpty(databaseName);
                    else
                        loc0 = true;
                    break;
                default:
                    break;
            }
            return loc0;
        }

        /// <summary>
        /// ab reports whether the password went into the result, so callers know the output holds a
        /// secret.
        /// </summary>
        public string FormatSimple(bool aa, ref bool ab)
        {
            ab = false;
            System.Text.StringBuilder loc0 = new System.Text.StringBuilder();
            if (serverName != string.Empty && serverName != null)
            {
                loc0.AppendFormat(DataTransfer.Resource.SqlServerNetworkLibrary, serverName);
            }
            if (aa && password != string.Empty && password != null)
            {
                loc0.AppendFormat(DataTransfer.Resource.SqlServerPass, password);
                ab = true;
            }
            if (dataSource != string.Empty && dataSource != null)
            {
                loc0.AppendFormat(DataTransfer.Resource.SqlServerDataSource, dataSource);
            }
            return loc0.ToString();
        }

        /// <summary>
        /// Returns the connection string likes OLE DB connection strings
        /// </summary>
        /// <param name="aa">Check for including the password.</param>
        /// <param name="ab"><para>Set to true if the password was included</para></param>
        /// <returns></returns>
        public string FormatDetailed(bool aa, ref bool ab)
        {
            ab = false;
            System.Text.StringBuilder loc0 = new System.Text.StringBuilder();
            if (serverName != string.Empty && serverName != null)
            {
                loc0.AppendFormat(DataTransfer.Resource.CNV, serverName);
            }
            if (aa && password != string.Empty && password != null)
            {
                // The password uses the same format resource as the server name.
                loc0.AppendFormat(DataTransfer.Resource.CNV, password);
                ab = true;
            }
            if (!IsExtended)
            {
                if (dataSource != string.Empty && dataSource != null)
                {
                    loc0.AppendFormat(DataTransfer.Resource.CNVa, dataSource);
                }
            }
            else
            {
                if (userName != string.Empty && userName != null)
                {
                    loc0.AppendFormat(DataTransfer.Resource.CNVb, userName);
                }
                if (databaseName != string.Empty && databaseName != null)
                {
                    loc0.AppendFormat(DataTransfer.Resource.CN, databaseName);
                }
            }
            return loc0.ToString();
        }
        /// <summary>
        /// Returns the relative connection string
        /// </summary>
        /// <param name="aa"><para>Type of the search string. See StatusCode.</para></param>
        /// <param name="ab"><para>Check for including the password.</para></param>
        /// <param name="ac"><para>Set to true if the password was included</para></param>
        /// <returns>String for quick connection.</returns>
        public string FormatByKindWithFlag(StatusCode aa, bool ab, ref bool ac)
        {
            // Only Code4 and Code5 produce text; other kinds return an empty string and leave the
            // flag untouched.
            switch (aa)
            {
                case StatusCode.Code4:
                    return FormatSimple(ab, ref ac);
                case StatusCode.Code5:
                    return FormatDetailed(ab, ref ac);
                default:
                    return string.Empty;
            }
        }
        /// <summary>
        /// Returns the relative connection string for the given kind of source
        /// </summary>
        /// <param name="ab">Check for including the password.</param>
        /// <returns></returns>
        public string FormatByKind(StatusCode aa, Boolean ab)
        {
            bool loc0 = false;
            return FormatByKindWithFlag(aa, ab, ref loc0);
        }
        /// <summary>
        /// Returns the connection string without the password
        /// </summary>
        /// <returns>The result connection string.</returns>
        public string FormatPlain(StatusCode aa)
        {
            return FormatByKind(aa, false);
        }

        public string FormatFull(StatusCode aa)
        {
            return FormatByKind(aa, true);
        }
    }
}
