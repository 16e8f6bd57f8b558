/*
 * One node of a singly linked chain. LoadLicenses walks the chain through Next and copies each
 * node's fields onto a stored record. Unset dates default to LicenseInfo.NoDate, except StartDate,
 * which defaults to today.
 */
using System;


namespace App.Data4
{
    internal class RecordChainNode
    {
        internal int Kind;

        internal int Index;

        internal string Key;

        internal DateTime StartDate;

        internal DateTime EndDate;

        internal int Rank;

        internal int Flags;

        internal string Owner;

        internal RecordChainNode Next;

        internal DateTime LastSeen;

        internal string Reference;

        public RecordChainNode()
        {
            Kind = 0;
            Index = 0;
            Key = string.Empty;
            StartDate = DateTime.Today;
            EndDate = LicenseInfo.NoDate;
            Rank = 0;
            Flags = 0;
            Owner = string.Empty;
            Next = null;
            LastSeen = LicenseInfo.NoDate;
            Reference = string.Empty;
        }

        /// <summary>
        /// Counts nodes from this one to the tail inclusive, so a lone node gives 1 and a
        /// three-node chain gives 3. If the chain is cyclic, the checked addition throws
        /// OverflowException once the count passes int.MaxValue.
        /// </summary>
        public int GetChainLength()
        {
            var num = 1;
            var node = this;
            while (node.Next != null)
            {
                node = node.Next;
                num = checked(num + 1);
            }

            return num;
        }
    }
}
