/*
 * Checks committed updates to the four claim tables. Re-pointing a chain link that already held a
 * value yields an insert-type conflict. Only when no such change exists does it check
 * back-pointers as the insert finder does, reporting ConflictUpdateClaim instead.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Persistence;

namespace GALRIRIX.SyncData
{
    public class FinderConflictsUpdateClaims : FinderConflictsClaims
    {
        public FinderConflictsUpdateClaims()
        {
        }

        internal FinderConflictsUpdateClaims(SyncEngine master)
            : base(master)
        {
        }

        protected override bool IsCheckObject(ObjectSync obj)
        {
            return obj.IsUpdate && obj.IsCommit && this.Tables.Count(s => obj.Table.TableName.CompareNoCase(s)) > 0;
        }

        protected override List<Conflict> Find(ObjectSync obj)
        {
            switch (obj.Table.TableName.ToLower())
            {
                case TABLE_CLAIM:
                    return Find(obj, CLAIM_ID);
                case TABLE_HIST:
                    return Find(obj, HIST_ID);
                case TABLE_PAWN:
                    return Find(obj, PAWN_ID);
                case TABLE_REGISTRY:
                    return Find(obj, REGISTRY_ID);
                default:
                    return null;
            }
        }

        protected List<Conflict> Find(ObjectSync obj, string field_id)
        {
            List<Conflict> list = new List<Conflict>();

            RowSyncUpdate row = obj.Row as RowSyncUpdate;
            // Each changed prev_id or next_id whose old value was non-null adds a
            // ConflictInsertClaim. Moving prev_id from 5 to 9 conflicts, setting it from null to 9
            // does not, and changing both links that had old values adds two.
            foreach (FieldChange fc in row.ChangeFields)
            {
                if (fc.ChangeColumn.Name.CompareNoCase(FinderConflictsUpdateClaims.PREV_ID))
                {
                    if (!this.IsNull(row.RowOld[FinderConflictsUpdateClaims.PREV_ID]))
                        list.Add(new ConflictInsertClaim(this.Master, obj));
                }
                else if (fc.ChangeColumn.Name.CompareNoCase(FinderConflictsUpdateClaims.NEXT_ID))
                {
                    if (!this.IsNull(row.RowOld[FinderConflictsUpdateClaims.NEXT_ID]))
                        list.Add(new ConflictInsertClaim(this.Master, obj));
                }
            }
            
            if (list.Count == 0)
            {
                // The back-pointer check reads obj.Row.Row rather than RowOld, tries the prev side
                // first, and adds at most one ConflictUpdateClaim.
                if (IsConflict(obj, field_id, NEXT_ID, PREV_ID))
                    list.Add(new ConflictUpdateClaim(this.Master, obj));
                else if (IsConflict(obj, field_id, PREV_ID, NEXT_ID))
                    list.Add(new ConflictUpdateClaim(this.Master, obj));
            }

            return list;
        }

        /// <summary>
        /// Treats both null and DBNull as empty.
        /// </summary>
        private bool IsNull(object v)
        {
            return v == null || v is DBNull;
        }
    }
}
