using System;
using System.Collections;
using System.Management;
using System.Runtime.CompilerServices;
using App.Resources;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace App.Data4
{
    /// <summary>
    /// Keeps two parallel lists that GetEntry and GetLabel index together. With option 3 or higher,
    /// nothing is queried and both lists stay empty.
    /// </summary>
    internal class AddressList
    {
        public AddressList(int option)
        {
            this.entries = new ArrayList();
            this.labels = new ArrayList();
            if (option < 3)
            {
                ManagementObjectSearcher managementObjectSearcher = new ManagementObjectSearcher(StringTable.aVS());
                using (ManagementObjectCollection.ManagementObjectEnumerator enumerator = managementObjectSearcher.Get().GetEnumerator())
                {
                    while (enumerator.MoveNext())
                    {
                        ManagementObject managementObject = (ManagementObject)enumerator.Current;
                        if (managementObject[StringTable.aVs()] != null && managementObject[StringTable.aVs()].ToString().IndexOf(StringTable.aVT()) >= 0)
                        {
                            // With option 1 or higher, values containing either excluded text are
                            // skipped, but their label is still added. The two lists can then
                            // differ in length, and GetLabel's indexes no longer match GetEntry's.
                            if (option >= 1)
                            {
                                object objectValue = RuntimeHelpers.GetObjectValue(managementObject[StringTable.aVt()]);
                                if (objectValue != null)
                                {
                                    if (objectValue.ToString().IndexOf(StringTable.aVU()) == -1 && objectValue.ToString().IndexOf(StringTable.aVu()) == -1)
                                    {
                                        this.entries.Add(objectValue.ToString());
                                    }
                                }
                                else
                                {
                                    this.entries.Add(string.Empty);
                                }
                            }
                            else
                            {
                                // IIf evaluates both branches, but ToString only runs after the
                                // null test. An absent value becomes an empty entry, so the lists
                                // stay aligned for option 0.
                                this.entries.Add(RuntimeHelpers.GetObjectValue(Interaction.IIf(managementObject[StringTable.aVt()] != null, managementObject[StringTable.aVt()].ToString(), string.Empty)));
                            }
                            this.labels.Add(RuntimeHelpers.GetObjectValue(Interaction.IIf(managementObject[StringTable.aVV()] != null, managementObject[StringTable.aVV()].ToString(), string.Empty)));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The lists are copied as given; no check is made that they have the same length.
        /// </summary>
        public AddressList(ArrayList processors, ArrayList versions)
        {
            this.entries = new ArrayList();
            this.labels = new ArrayList();
            this.entries.AddRange(processors);
            this.labels.AddRange(versions);
        }

        public int Count()
        {
            return this.entries.Count;
        }

        public string GetEntry(int index)
        {
            return Conversions.ToString(this.entries[index]);
        }

        public string GetLabel(int index)
        {
            return Conversions.ToString(this.labels[index]);
        }

        private ArrayList entries;
        private ArrayList labels;
    }
}
