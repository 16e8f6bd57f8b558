/*
 * Reports whether an asset id maps to one of six ownership types from RecordHelper.FindAssetType.
 */
using System;
using App.Data4;

namespace Accounting
{
    public class StatusChecker
    {
        public static bool IsActive(Guid assetId)
        {
            // Guid.Empty is rejected before any lookup runs.
            if (assetId == Guid.Empty)
            {
                return false;
            }

            RecordHelper.OwnershipType2 ownershipType = RecordHelper.FindAssetType(assetId, null);
            switch (ownershipType)
            {
                case RecordHelper.OwnershipType2.Secondary:
                case RecordHelper.OwnershipType2.Joint:
                case RecordHelper.OwnershipType2.Primary:
                case RecordHelper.OwnershipType2.Shared:
                case RecordHelper.OwnershipType2.Common:
                case RecordHelper.OwnershipType2.Mixed:
                    return true;

                // Any type outside the six listed, including values added to the enum later,
                // counts as not active.
                default:
                    return false;
            }
        }
    }
}
