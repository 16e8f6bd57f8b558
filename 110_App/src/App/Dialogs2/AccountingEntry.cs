/*
 * Holds one accounting entry as plain settable properties: its own id, a parent id, a label, an
 * amount and a group.
 */
using System;
using GARTARO.Domain;
using Npgsql;
using AmaCore;
using NpgsqlTypes;

namespace App.Dialogs2
{
    public class AccountingEntry
    {
        public Guid EntryId { get; set; }

        public Guid ParentId { get; set; }

        public string Label { get; set; }

        public decimal Amount { get; set; }

        public AccountingGroupsEnum Group { get; set; }
    }
}
