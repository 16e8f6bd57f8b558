/*
 * Checks committed inserts into the four claim tables for broken chain links, dispatching on the
 * lowercased table name to pick the row's id column.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Persistence;

namespace GALRIRIX.SyncData
{
    public class FinderConflictsInsertClaims : FinderConflictsClaims
    {
        public FinderConflictsInsertClaims()
        {
        }

        internal FinderConflictsInsertClaims(SyncEngine master)
            : base(master)
        {
        }

        protected override bool IsCheckObject(ObjectSync obj)
        {
            return obj.IsInsert && obj.IsCommit && this.Tables.Count(s => obj.Table.TableName.CompareNoCase(s)) > 0;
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

        /// <summary>
        /// Tries the prev_id side first, where the previous row's next_id must name this row, and
        /// only if that passes the next_id side, so at most one ConflictInsertClaim results. Tables
        /// outside the four reach the switch default and get null.
        /// </summary>
        protected List<Conflict> Find(ObjectSync obj, string field_id)
        {
            List<Conflict> list = new List<Conflict>();

            if (this.IsConflict(obj, field_id, NEXT_ID, PREV_ID))
                list.Add(new ConflictInsertClaim(this.Master, obj));
            else if (this.IsConflict(obj, field_id, PREV_ID, NEXT_ID))
                list.Add(new ConflictInsertClaim(this.Master, obj));

            return list;
        }
    }
}
