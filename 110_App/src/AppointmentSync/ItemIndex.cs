/*
 * Reads lists of group names and id–name pairs from AccountDataSets that RecordRepository loads by
 * StringTable codes. Each list is cached in a field on first access. UniqueNames and
 * FindUniqueNameById share one data set, which LoadUniqueNames loads once. FindNameById loads its
 * data set again on every call. No call order is needed, because every member loads what it uses.
 */
using DataSync;
using App.Resources;
using System;
using System.Collections;
using System.Data;
using System.Runtime.InteropServices;
namespace AppointmentSync
{
    [ComVisible(true)]
    public class ItemIndex
    {
        private ArrayList names;

        private ArrayList uniqueNames;

        /// <summary>
        /// Maps each name in uniqueNames to the GroupId of the first row that carries it, and also
        /// serves as the seen-set while duplicates are dropped.
        /// </summary>
        private Hashtable uniqueNameIds;

        /// <summary>
        /// Kept so FindUniqueNameById can search every row, duplicates included, without loading
        /// again.
        /// </summary>
        private AccountDataSet uniqueNameData;

        private ArrayList titles;
        private ArrayList items;

        public string[] Names
        {
            get
            {
                // Null means not yet loaded. An empty data set leaves an empty list that stays
                // cached and is never reloaded.
                if (this.names == null)
                {
                    this.names = new ArrayList();
                    AccountDataSet dataSet = RecordRepository.LoadByCode(StringTable.CachedString971());
                    foreach (AccountDataSet.GroupRow row in dataSet.Groups)
                    {
                        this.names.Add(row.GroupName);
                    }
                }
                // ToArray builds a new array on each call, so callers cannot change the cache
                // through it.
                return (string[])this.names.ToArray(typeof(string));
            }
        }
        private void LoadUniqueNames()
        {

            if (this.uniqueNames == null)
            {
                this.uniqueNames = new ArrayList();
                this.uniqueNameIds = new Hashtable();
                this.uniqueNameData = RecordRepository.LoadByCode(StringTable.Uy());
                foreach (AccountDataSet.GroupRow row in this.uniqueNameData.Groups)
                {
                    // Only the first row with a given name is kept. For rows (A,g1),(B,g2),(A,g3),
                    // uniqueNames is A,B and A maps to g1.
                    if (!this.uniqueNameIds.ContainsKey(row.GroupName))
                    {
                        this.uniqueNames.Add(row.GroupName);
                        this.uniqueNameIds.Add(row.GroupName, row.GroupId);
                    }
                }
            }
        }
        public string[] UniqueNames
        {
            get
            {
                this.LoadUniqueNames();
                return (string[])this.uniqueNames.ToArray(typeof(string));
            }
        }


        public string FindNameById(Guid id)
        {
            // Formats the id into a string-table filter pattern for DataTable.Select.
            DataRow[] rows = RecordRepository.LoadByCode(StringTable.CachedString971()).Groups.Select(string.Format(StringTable.ud(), id.ToString()));
            // No match gives an empty string rather than null. With several matches, the first is
            // used.
            if (rows.Length <= 0)
            {
                return string.Empty;
            }
            return ((AccountDataSet.GroupRow)rows[0]).GroupName;
        }
        public string FindUniqueNameById(Guid id)
        {
            this.LoadUniqueNames();
            // Searches all cached rows, so g3 above still yields A.
            DataRow[] rows = this.uniqueNameData.Groups.Select(string.Format(StringTable.ud(), id.ToString()));
            if (rows.Length <= 0)
            {
                return string.Empty;
            }
            return ((AccountDataSet.GroupRow)rows[0]).GroupName;
        }


        public string[] Titles
        {
            get
            {
                if (this.titles == null)
                {
                    this.titles = new ArrayList();
                    AccountDataSet dataSet = RecordRepository.LoadByCode(StringTable.CachedString961());
                    foreach (AccountDataSet.GroupRow row in dataSet.Groups)
                    {
                        this.titles.Add(row.GroupName);
                    }
                }
                return (string[])this.titles.ToArray(typeof(string));
            }
        }
        public ArrayList Items
        {
            get
            {
                if (this.items == null)
                {
                    this.items = new ArrayList();
                    AccountDataSet dataSet = RecordRepository.LoadByCode(StringTable.uE());
                    foreach (AccountDataSet.GroupRow row in dataSet.Groups)
                    {
                        this.items.Add(new NamedItem(row.GroupId, row.GroupName));
                    }
                }
                // Returns the cached list itself, so a caller's additions or removals persist.
                return this.items;
            }
        }
    }
}
