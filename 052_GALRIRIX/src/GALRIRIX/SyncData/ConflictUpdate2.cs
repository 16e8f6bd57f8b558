/*
 * Strips from a replica update each column listed in Changes, matched by name, and withholds the
 * update once no columns remain. For example, an update of a and b that conflicts on b keeps only
 * a.
 */
using Persistence;

namespace GALRIRIX.SyncData
{
    public class ConflictUpdate2 : Conflict
    {
        public FieldChange[] Changes { get; protected set; }

        internal ConflictUpdate2(SyncEngine master, ObjectSync obj, FieldChange[] changes)
            : base(master, obj)
        {
            this.Changes = changes;
        }

        public override void Resolve()
        {
            RowSyncUpdate row = this.Obj.Row as RowSyncUpdate;
            foreach (var change in this.Changes)
                row.ChangeFields.RemoveAll(fc => fc.ChangeColumn.Name == change.ChangeColumn.Name);

            if (row.ChangeFields.Count == 0)
                this.Obj.IsCommit = false;
        }
    }
}
