/*
 * Builds the list of 1C information bases known to the current Windows user, as App1CBaseSettings
 * pairs of a display name and a connection string. BasesListProvider picks the source in its
 * constructor from the requested version. For 8.0 and 8.1 it parses a per-user list file under the
 * roaming application data folder. For 7.7 it reads a registry titles key, and for any other
 * version the list is empty. The list is filled once, at construction, and exposed through the
 * public BasesList field.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Collections;
using System.IO;
using Microsoft.Win32;

namespace GALRIRIX.Interop.Application1C
{
    /// <summary>
    /// Параметры подключения информационной базы 1С
    /// </summary>
    public class App1CBaseSettings
    {
        /// <summary>
        /// Имя базы
        /// </summary>
        public string BaseName = "";
        /// <summary>
        /// строка подключения
        /// </summary>
        public string BaseString = "";

        /// <summary>
        ///  Возвращает имя информационной базы
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return this.BaseName;
        }

    }

    public class BasesListProvider
    {
        /// <summary>
        /// Holds App1CBaseSettings items. It is never null after construction and is simply empty
        /// when the file or registry key is missing.
        /// </summary>
        public IList BasesList;

        public BasesListProvider(Version app1CVersion)
        {
            string filename;

            switch (app1CVersion)
            {
                // The 8.0 and 8.1 cases differ only in the file path. Both files use the section
                // format that GetBasesList1C8x parses.
                case Version.r1С80:
                    filename = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
                    filename += "\\1C\\1Cv8\\v8ib.lst";
                    BasesList = GetBasesList1C8x(filename);
                    break;
                case Version.r1С81:
                    filename = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
                    filename += "\\1C\\1Cv81\\ibases.v8i";
                    BasesList = GetBasesList1C8x(filename);
                    break;
                case Version.r1C77:
                    BasesList = this.GetBasesList1C77();
                    break;
                default:
                    BasesList = new ArrayList();
                    break;
            }
            
        }

        private IList GetBasesList1C77()
        {
            ArrayList list = new ArrayList();
            
            // Each OpenSubKey step is guarded, so a missing level yields null instead of throwing.
            // In that case the method returns an empty list.
            RegistryKey key = Registry.CurrentUser.OpenSubKey("Software");
            key = (key == null) ? null : key.OpenSubKey("1C");
            key = (key == null) ? null : key.OpenSubKey("1Cv7");
            key = (key == null) ? null : key.OpenSubKey("7.7");
            key = (key == null) ? null : key.OpenSubKey("Titles");
            
            if (key != null)
            {
                string[] names = key.GetValueNames();

                foreach (string str in names)
                {
                    App1CBaseSettings bsetting = new App1CBaseSettings();
                    // The registry value name becomes a /d switch: a value named C:\DB gives
                    // /d"C:\DB", the form ConnectionParams.Process1C77String reads into
                    // LocalFile1C. The value data becomes the display name.
                    bsetting.BaseString = String.Format("/d\"{0}\"", str);
                    bsetting.BaseName = key.GetValue(str).ToString();
                    list.Add(bsetting);
                }

                key.Close();
            }
            
            return list;
        }

        private IList GetBasesList1C8x(string filename)
        {
            ArrayList list = new ArrayList();

            if (File.Exists(filename))
            {
                FileStream f = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read);
                
                StreamReader sr = new StreamReader(f, Encoding.UTF8);

                string str = sr.ReadLine();

                while (str != null)
                {
                    // A line starting with '[' opens a section. For example, [Demo] gives the name
                    // Demo, because every bracket in the line is removed.
                    if (str.Length > 0 && str[0]=='[')
                    {
                        App1CBaseSettings bsetting = new App1CBaseSettings();
                        bsetting.BaseName = str.Replace("[", "").Replace("]", "");  
                        
                        // Lines are read forward until the section's Connect= line. If the file
                        // ends first, str is null and the base is not added.
                        while (str != null && !str.StartsWith("Connect="))
                        {
                            str = sr.ReadLine();
                        }
                        
                        if (str != null && str.StartsWith("Connect="))
                        {
                            // Everything after the prefix, for example File="C:\DB"; is kept as
                            // the connection string, in the key=value form that
                            // ConnectionParams.Process1C8XString parses.
                            bsetting.BaseString = str.Replace("Connect=", "");
                            list.Add(bsetting);
                        }
                        else { }
                        
                    }

                    str = sr.ReadLine();

                }
                sr.Close();
                f.Close();
            }
            else { }

            return list;
        }

    }

}
