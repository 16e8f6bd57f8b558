/*
 * Defines the creditor records that ReportBuilder reads through CaseBundle.Creditors.Creditors.
 * CreditorSet keeps general, secured and priority creditors in separate lists, each created empty
 * in its constructor. Only the general Creditor2 list is split by case, by matching Creditor2.Id
 * against CaseFile.CaseId; the other two lists go into the report whole.
 */
using App.Resources;
using System;
using System.Collections.Generic;

namespace Bankruptcy.Core
{
    public class CreditorHolder
    {
        /// <summary>
        /// Left null by this class; CaseBundle's constructor assigns a new CreditorSet.
        /// </summary>
        public CreditorSet Creditors;
    }

    public class CreditorSet
    {
        public IList<Creditor2> Creditors;
        public IList<SecuredCreditor> SecuredCreditors;
        public IList<PriorityCreditor> PriorityCreditors;

        /// <summary>
        /// The lists start empty, not null, so ReportBuilder's Where call and list assignments work
        /// on a new set.
        /// </summary>
        public CreditorSet()
        {
            Creditors = new List<Creditor2>();
            SecuredCreditors = new List<SecuredCreditor>();
            PriorityCreditors = new List<PriorityCreditor>();
        }
    }

    public class Creditor2
    {
        public string Id;
        public string Name;
        public bool IsActive;
        public string Address;
        public string City;
        public string State;
        public string Zip;
        public string Phone;
        public string Email;
        public string Notes;
        public string Category;

        /// <summary>
        /// Id starts as the string form of Guid.Empty rather than null, so ReportBuilder's Id
        /// comparison never meets a null Id from a default creditor. Every creditor whose Id is
        /// never assigned shares that same Id.
        /// </summary>
        public Creditor2()
        {
            Category = StringTable.LocalText511();
            Id = Guid.Empty.ToString();
            State = string.Empty;
            City = string.Empty;
            Address = string.Empty;
            IsActive = false;
            Name = string.Empty;
            Notes = string.Empty;
            Email = string.Empty;
            Phone = string.Empty;
            Zip = string.Empty;
        }
    }

    public class SecuredCreditor
    {
        public string Id;
        public bool IsPerfected;
        public string Name;
        public string Address;
        public string City;
        public string State;
        public string Collateral;

        /// <summary>
        /// Collateral starts from a StringTable entry, and Id uses the same Guid.Empty default as
        /// Creditor2.
        /// </summary>
        public SecuredCreditor()
        {
            Collateral = StringTable.aGo();
            Id = Guid.Empty.ToString();
            IsPerfected = false;
            Address = string.Empty;
            State = string.Empty;
            Name = string.Empty;
            City = string.Empty;
        }
    }

    public class PriorityCreditor
    {
        public string Id;
        public string Name;
        public bool IsPreferred;
        public string Address;
        public string City;
        public string State;
        public string Zip;
        public string Priority;

        public PriorityCreditor()
        {
            Priority = StringTable.Bpa();
            Id = Guid.Empty.ToString();
            State = string.Empty;
            City = string.Empty;
            Address = string.Empty;
            IsPreferred = false;
            Name = string.Empty;
            Zip = string.Empty;
        }
    }
}
