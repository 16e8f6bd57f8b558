/*
 * Sums claim amounts for one creditor summary row and turns the sums into remainders and
 * percentages. AllocateClaims picks the registry items that belong to the summary, plus items of
 * other creditors that share a SupplierId with them, and hands each item to AllocateItem, which
 * adds the matching claim amounts onto summary.Total and summary.DecimalValue1. Items without a
 * supplier link are removed from the caller's items list, and their claims from claims, so a later
 * call on the same lists does not count them again.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using CreditorRegistry;

namespace DataSync
{
    [ComVisible(true)]
    public class ClaimAllocator
    {
        public ClaimAllocator()
        {
        }

        /// <summary>
        /// Totals are added onto the values already in summary and are never reset here, so the
        /// caller sets the starting amounts.
        /// </summary>
        public static void AllocateClaims(CreditorRegistryDataSet.CreditorRow summary, List<CreditorRegistryDataSet.CreditorRegistryRow> items, List<CreditorRegistryDataSet.CreditorRow2> claims, Dictionary<Guid, bool> fullness)
        {
            Dictionary<Guid, Guid> contractIds = new Dictionary<Guid, Guid>();
            List<CreditorRegistryDataSet.CreditorRegistryRow> selected = new List<CreditorRegistryDataSet.CreditorRegistryRow>();
            // For summary Kind 3, only items with a non-null group and a non-empty ReferenceId3
            // are taken; for any other Kind exactly those items are skipped and the rest are
            // taken. Taken items with a SupplierId are recorded so that related rows can be pulled
            // in below.
            foreach (var item in items.Where(candidate => candidate.CreditorId == summary.Id))
            {
                if (summary.Kind == 3 && !item.IsGroupNull() && item.ReferenceId3 != Guid.Empty)
                {
                    selected.Add(item);
                    if (!item.IsColumn45Null() && item.SupplierId != Guid.Empty)
                        contractIds[item.SupplierId] = item.Identifier;
                }

                if (summary.Kind == 3)
                    continue;
                if (!item.IsGroupNull() && item.ReferenceId3 != Guid.Empty)
                    continue;
                selected.Add(item);
                if (item.IsColumn45Null() || !(item.SupplierId != Guid.Empty))
                    continue;
                contractIds[item.SupplierId] = item.Identifier;
            }

            if (contractIds.Any<KeyValuePair<Guid, Guid>>())
            {
                // Adds rows of other creditors whose SupplierId is among the recorded keys, using
                // the same Kind rule; only the keys of contractIds are read.
                foreach (var linked in items.Where(candidate => candidate.CreditorId != summary.Id && !candidate.IsColumn45Null() && candidate.SupplierId != Guid.Empty && contractIds.ContainsKey(candidate.SupplierId)))
                {
                    if (summary.Kind == 3 && !linked.IsGroupNull() && linked.ReferenceId3 != Guid.Empty)
                        selected.Add(linked);
                    if (summary.Kind == 3)
                        continue;
                    if (!linked.IsGroupNull() && linked.ReferenceId3 != Guid.Empty)
                        continue;
                    selected.Add(linked);
                }
            }

            var productsToProcess = selected.ToArray();
            foreach (CreditorRegistryDataSet.CreditorRegistryRow item in productsToProcess)
            {
                // Unlinked items and their claims are removed once counted, while linked items
                // stay in both lists, so a later call for another creditor can still reach them.
                bool unlinked = item.IsColumn45Null() || item.SupplierId == Guid.Empty;
                AllocateItem(summary, item, claims, fullness, unlinked);
                if (unlinked)
                {
                    items.Remove(item);
                }
            }

            // Total is rounded to two places before the differences and percentages below use it.
            summary.Total = Math.Round(summary.Total, 2);
            summary.Rate = decimal.Subtract(summary.Amount, summary.Total);
            summary.DecimalValue2 = decimal.Subtract(summary.Amount, summary.DecimalValue1);
            // Skipped when Amount is zero or negative, which avoids dividing by zero and leaves
            // the four percentage fields unchanged; for example, Amount 200 and Total 50 give
            // Balance 25.00 and Fee 75.00.
            if (decimal.Compare(summary.Amount, decimal.Zero) > 0)
            {
                summary.Balance = Math.Round(decimal.Multiply(decimal.Divide(summary.Total, summary.Amount), new decimal(100L)), 2);
                summary.Fee = decimal.Subtract(new decimal(100L), summary.Balance);
                summary.DecimalValue3 = Math.Round(decimal.Multiply(decimal.Divide(summary.DecimalValue1, summary.Amount), new decimal(100L)), 2);
                summary.DecimalValue4 = decimal.Subtract(new decimal(100L), summary.DecimalValue3);
            }
        }

        public static void AllocateItem(CreditorRegistryDataSet.CreditorRow summary, CreditorRegistryDataSet.CreditorRegistryRow item, List<CreditorRegistryDataSet.CreditorRow2> claims, Dictionary<Guid, bool> fullness, bool removeProcessed = false)
        {
            // Matches are copied to an array first, so claims.Remove below does not change the
            // sequence being looped over.
            CreditorRegistryDataSet.CreditorRow2[] matching = claims.Where(claim => claim.AltId == item.Identifier).ToArray();
            foreach (CreditorRegistryDataSet.CreditorRow2 claim in matching)
            {
                // A claim with no parent, or whose ParentId2 is not in fullness, counts as active;
                // otherwise fullness decides.
                if (claim.IsParentIdNull())
                    claim.IsActive = true;
                else if (fullness.ContainsKey(claim.ParentId2))
                    claim.IsActive = fullness[claim.ParentId2];
                else
                    claim.IsActive = true;

                // Only claims with a non-null Cold value are summed: each such amount goes into
                // Total, and only active ones also go into DecimalValue1.
                if (!claim.IsColdNull())
                {
                    summary.Total = decimal.Add(summary.Total, claim.Amount);
                    if (claim.IsActive)
                    {
                        summary.DecimalValue1 = decimal.Add(summary.DecimalValue1, claim.Amount);
                    }
                }

                if (removeProcessed)
                    claims.Remove(claim);
            }
        }
    }
}
