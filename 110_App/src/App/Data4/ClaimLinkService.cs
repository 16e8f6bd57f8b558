/*
 * Links claims between two record sets inside a caller's transaction. LinkClaims runs only when
 * both read results have rows and both GUIDs resolve through IsLinkedToActiveClaim, which loads a
 * procedure row and passes its key to IsClaimActive. For each stored claim of mailOutGUID it finds
 * the matching manifest row and file row and inserts a link through ClaimRepository, sharing the
 * transaction so nothing is committed here.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using CreditorRegistry;
using Npgsql;
using System.Data;
using log4net;
using DataSync;


namespace App.Data4
{
    [ComVisible(true)]
    public class ClaimLinkService
    {
        public ClaimLinkService()
        {
        }

        public static void LinkClaims(Guid mailOutGUID, Guid packetRIGuid, App.Data.RegistryAdapter resultPacketRIJournal, global::System.Data.IDbTransaction Transaction, DebtAccount readManifestResult, CreditorRegistryDataSet readListFilesResult)
        {
            // Cheap in-memory checks come first; the two database lookups run only if both result
            // sets are non-empty.
            if (readManifestResult.A.Any() && readListFilesResult.a.Any() && IsLinkedToActiveClaim(mailOutGUID, Transaction) && IsLinkedToActiveClaim(packetRIGuid, Transaction))
            {
                ReferenceDataSet PIData = ClaimRepository.LoadClaims(mailOutGUID, Transaction);
                foreach (ReferenceDataSet.eyy packetData in PIData.A)
                {
                    // FirstOrDefault takes the first match only; claims without a manifest or file
                    // row are skipped silently.
                    DebtAccount.ItemListRow itemManifest = readManifestResult.A.FirstOrDefault(x => x.ac == packetData.A);
                    if ((itemManifest != null))
                    {
                        CreditorRegistryDataSet.CreditorRegistryRow itemFile = readListFilesResult.a.FirstOrDefault(x => x.OwnerId2 == packetData.a);
                        if ((itemFile != null))
                        {
                            ClaimRepository.AddClaimLink(itemFile.BranchId, itemManifest.aC, Transaction);
                        }
                    }
                }
            }
        }

        public static bool IsClaimActive(Guid RIGuid, IDbTransaction ts = null)
        {
            // Guid.Empty is rejected without a database call.
            if ((RIGuid == Guid.Empty))
            {
                return false;
            }
            else
            {
                // Six ownership types count as active; any other type returned falls to default
                // and yields false.
                switch (RecordHelper.FindAssetType(RIGuid, ts))
                {
                    case RecordHelper.OwnershipType2.Secondary:
                    case RecordHelper.OwnershipType2.b:
                    case RecordHelper.OwnershipType2.Primary:
                    case RecordHelper.OwnershipType2.d:
                    case RecordHelper.OwnershipType2.e:
                    case RecordHelper.OwnershipType2.F:
                        return true;
                    default:
                        return false;
                }
            }
        }

        public static bool IsLinkedToActiveClaim(Guid packetRIGuid, System.Data.IDbTransaction Transaction)
        {
            if ((packetRIGuid == Guid.Empty))
            {
                return false;
            }
            else
            {
                ManagerProcedureDataSet readData = ProcedureService.LoadByIdentifierInTransaction(packetRIGuid, Transaction);
                if (readData.A.Any())
                {
                    // Only the first returned row is checked; further rows are ignored.
                    return IsClaimActive(readData.A[0].a, Transaction);
                }
                else
                {
                    return false;
                }
            }
        }
    }
}
