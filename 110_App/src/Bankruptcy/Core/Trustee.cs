/*
 * Defines trustee asset records with the same field layout and defaults as the creditor types;
 * they are reached through CaseBundle.Trustee.Data. TrusteeSet keeps general, secured and priority
 * assets in separate lists, each created empty. ReportBuilder's FillTrustee splits only the
 * general list by case, matching TrusteeAsset.Id against CaseFile.CaseId, and passes the other two
 * lists through unchanged.
 */
using App.Resources;
using System;
using System.Collections.Generic;

namespace Bankruptcy.Core
{
    public class TrusteeSection
    {
        /// <summary>
        /// Left null by this class. CaseBundle assigns a new TrusteeSet, and FillTrustee reads Data
        /// without a null check.
        /// </summary>
        public TrusteeSet Data;
    }

    public class TrusteeSet
    {
        public IList<TrusteeAsset> Assets;
        public IList<SecuredTrusteeAsset> SecuredAssets;
        public IList<PriorityTrusteeAsset> PriorityAssets;

        public TrusteeSet()
        {
            Assets = new List<TrusteeAsset>();
            SecuredAssets = new List<SecuredTrusteeAsset>();
            PriorityAssets = new List<PriorityTrusteeAsset>();
        }
    }

    public class TrusteeAsset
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
        /// Id starts as the Guid.Empty string, so a default asset has a non-null Id. All default
        /// assets share that Id and are grouped only under a case file whose CaseId equals it.
        /// </summary>
        public TrusteeAsset()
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

    public class SecuredTrusteeAsset
    {
        public string Id;
        public bool IsPerfected;
        public string Name;
        public string Address;
        public string City;
        public string State;
        public string Collateral;

        public SecuredTrusteeAsset()
        {
            // The Collateral default comes from the same StringTable entry as
            // SecuredCreditor.Collateral.
            Collateral = StringTable.aGo();
            Id = Guid.Empty.ToString();
            Name = string.Empty;
            IsPerfected = false;
            Address = string.Empty;
            City = string.Empty;
            State = string.Empty;
        }
    }

    public class PriorityTrusteeAsset
    {
        public string Id;
        public string Name;
        public bool IsPreferred;
        public string Address;
        public string City;
        public string State;
        public string Zip;
        public string Priority;

        public PriorityTrusteeAsset()
        {
            // The Priority default matches PriorityCreditor.Priority and Asset.Category.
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
