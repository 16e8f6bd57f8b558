/*
 * Base for conflict finders over the four creditor claim tables, whose rows are chained through
 * prev_id and next_id. IsConflict checks that a link from a row is matched by a back-pointer on
 * the row it names. It looks for that row first among pending changes and then in the master.
 */
using System;
using System.Data;
using Persistence;

namespace GALRIRIX.SyncData
{
    public abstract class FinderConflictsClaims : FinderConflicts
    {
        protected const string CLAIM_ID = "claim_id";
        protected const string HIST_ID = "hist_id";
        protected const string REGISTRY_ID = "registry_id";
        protected const string PAWN_ID = "pawn_id";
        protected const string PREV_ID = "prev_id";
        protected const string NEXT_ID = "next_id";

        protected const string TABLE_CLAIM = "creditorclaim";
        protected const string TABLE_HIST = "creditorclaimhistory";
        protected const string TABLE_REGISTRY = "creditorregistry";
        protected const string TABLE_PAWN = "creditorclaimpawn";

        /// <summary>
        /// Lowercased names; subclasses test membership with CompareNoCase and dispatch with a
        /// switch on ToLower.
        /// </summary>
        protected string[] Tables = new string[] { TABLE_CLAIM, TABLE_HIST, TABLE_PAWN, TABLE_REGISTRY };

        public FinderConflictsClaims()
        {
        }

        internal FinderConflictsClaims(SyncEngine master)
            : base(master)
        {
        }

        /// <summary>
        /// Example with field_child prev_id and field_parent next_id: row 7 has prev_id 5, and the
        /// row found for 5 has next_id 8, so this is a conflict. A next_id of 7 gives none. A null
        /// next_id also counts as a conflict, because DBNull differs from 7. A null link or an
        /// unfound target gives no conflict.
        /// </summary>
        protected bool IsConflict(ObjectSync obj, string field_id, string field_parent, string field_child)
        {
            DataRow row = obj.Row.Row;
            object child = row[field_child];
            if (child != null && !(child is DBNull))
            {
                object id = row[field_id];
                LinkObject link = new LinkObject(obj.Table, new string[] { field_child }, new FieldValue[] {
                    new FieldValue(field_id, child)
                });
                DataRow row1 = this.Master.FindInChanges(this.Master.ListObjectsChanges, link);
                if (row1 == null)
                    row1 = this.Master.FindInMaster(this.Master.MasterDb, link);
                if (row1 != null)
                {
                    object parent = row1[field_parent];
                    if (!id.Equals(parent))
                        return true;
                }
            }
            return false;
        }
    }
}
