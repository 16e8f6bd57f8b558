/*
 * Helpers for objects exposed to COM script callers. ComBoolConverter maps between .NET booleans
 * and the doubles 1.0 and 0.0 that script uses for true and false, element by element for arrays.
 * RecentEntryLoader fills its entries list once in the constructor from a source chosen by
 * StatusCode: a settings file under the user's ApplicationData folder or a chain of keys under the
 * current user's registry hive. Each found source becomes a ListEntry whose Text is shown in lists
 * and whose Key holds the data source.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;

namespace App.Import2
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ComBoolConverter
    {
        /// <summary>
        /// Checks whether a value received from script equals 1 (TRUE)
        /// </summary>
        /// <param name="aa">Checked value</param>
        /// <returns>Returns true if the value is 1, otherwise false</returns>
        public static bool IsComTrue(object aa)
        {
            // Only a boxed double equal to 1.0 counts as true; a boxed int 1 or a bool true
            // returns false, and aa must not be null.
            if (aa.Equals(1.0))
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Converts .Net system boolean value to its ECMAScript representation
        /// </summary>
        /// <param name="aa">Converted value</param>
        /// <returns>Returns 1 (TRUE) or 0 (FALSE) for argument</returns>
        public static object ToComBool(bool aa)
        {
            if (aa)
                return 1.0;
            return 0.0;
        }

        /// <summary>
        /// Returns a new array of the same length; bool elements become 1.0 or 0.0 and every other
        /// element is copied over unchanged.
        /// </summary>
        public static object[] ToComArray(object[] aa)
        {
            object[] loc0 = new object[aa.Length];
            for (int loc1 = 0; loc1 < aa.Length; loc1++)
            {
                if (aa[loc1] is bool)
                    loc0[loc1] = ToComBool((bool)aa[loc1]);
                else
                    loc0[loc1] = aa[loc1];
            }
            return loc0;
        }
    }
    [System.Runtime.InteropServices.ComVisible(true)]
    public class RecentEntryLoader
    {
        public System.Collections.IList entries = null;

        /// <summary>
        /// Constructs the list of entries for the given kind of source
        /// </summary>
        /// <param name="aa">Kind of source to search</param>
        public RecentEntryLoader(StatusCode aa)
        {
            string loc0;
            // Code5 and Code6 differ only in the file name appended to the ApplicationData path;
            // any unhandled kind leaves entries as an empty list, so entries is never null after
            // construction.
            switch (aa)
            {
                case StatusCode.Code5:
                    loc0 = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData);
                    loc0 += DataTransfer.Resource.NET_TransferKey1;
                    entries = LoadFromFile(loc0);
                    break;
                case StatusCode.Code6:
                    loc0 = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData);
                    loc0 += DataTransfer.Resource.NET_TransferKey2;
                    entries = LoadFromFile(loc0);
                    break;
                case StatusCode.Code4:
                    entries = LoadFromRegistry();
                    break;
                default:
                    entries = new System.Collections.ArrayList();
                    break;
            }
        }

        private System.Collections.IList LoadFromRegistry()
        {
            // Data bases list
            System.Collections.ArrayList loc0 = new System.Collections.ArrayList();
            Microsoft.Win32.RegistryKey loc1 = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(DataTransfer.Resource.NET_TransferKey3);

            // Each step opens the next nested subkey only if the previous one exists, so a missing
            // key anywhere in the chain ends with an empty list.
            loc1 = (loc1 == null) ? null : loc1.OpenSubKey(DataTransfer.Resource.NET_TransferKey4);
            loc1 = (loc1 == null) ? null : loc1.OpenSubKey(DataTransfer.Resource.NET_TransferKey5);
            loc1 = (loc1 == null) ? null : loc1.OpenSubKey(DataTransfer.Resource.NET_TransferKey6);
            loc1 = (loc1 == null) ? null : loc1.OpenSubKey(DataTransfer.Resource.NET_TransferKey7);
            if (loc1 != null)
            {
                foreach (String loc2 in loc1.GetValueNames())
                {
                    ListEntry loc3 = new ListEntry(); // Source
                    // Each value name becomes the formatted Key and the value data becomes Text.
                    loc3.Key = String.Format(DataTransfer.Resource.NET_Data_Source_Format, loc2);
                    loc3.Text = loc1.GetValue(loc2).ToString();//Catalog
                    loc0.Add(loc3);
                }
                loc1.Close();
            }
            return loc0;
        }

        private System.Collections.IList LoadFromFile(string aa)
        {
            // Data bases list
            System.Collections.ArrayList loc0 = new System.Collections.ArrayList();
            if (System.IO.File.Exists(aa))
            {
                System.IO.FileStream loc1 = new System.IO.FileStream(aa, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read);
                System.IO.StreamReader loc2 = new System.IO.StreamReader(loc1, System.Text.Encoding.UTF8);
                String loc3 = loc2.ReadLine();
                while (loc3 != null)
                {
                    // A line starting with '[' opens an entry whose Text is the header with the
                    // two resource strings removed.
                    if (loc3.Length > 0 && loc3[0] == '[')
                    {
                        ListEntry loc4 = new ListEntry(); // Catalog
                        loc4.Text = loc3.Replace(DataTransfer.Resource.Connection, string.Empty).Replace(DataTransfer.Resource.Connection1, string.Empty);
                        // Skips forward to the first line starting with the data source prefix,
                        // even past later '[' headers; if the file ends first, the entry is
                        // dropped.
                        while ((loc3 != null) && (!loc3.StartsWith(DataTransfer.Resource.NET_Data_Source)))
                            loc3 = loc2.ReadLine();
                        if (loc3 != null && loc3.StartsWith(DataTransfer.Resource.NET_Data_Source))
                        {
                            loc4.Key = loc3.Replace(DataTransfer.Resource.NET_Data_Source, string.Empty);
                            loc0.Add(loc4);
                        }
                    }
                    loc3 = loc2.ReadLine();
                }
                loc2.Close();
                loc1.Close();
            }
            return loc0;
        }
    }
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ListEntry
    {
        /// <summary>
        /// List controls show Text, while Key carries the data source.
        /// </summary>
        public override string ToString()
        {
            return Text;
        }

        public string Text = string.Empty;
        public string Key = string.Empty;
    }
}
