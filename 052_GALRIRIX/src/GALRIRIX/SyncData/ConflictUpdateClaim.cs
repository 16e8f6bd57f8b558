/*
 * Resolves like ConflictInsertClaim, withholding the updated object and every pending replica
 * change linked to it from commit.
 */
using Persistence;

namespace GALRIRIX.SyncData
{
    public class ConflictUpdateClaim : Conflict
    {
        internal ConflictUpdateClaim(SyncEngine master, ObjectSync obj)
            : base(master, obj)
        {
        }

        public override void Resolve()
        {
            this.Obj.IsCommit = false;
            foreach (ObjectSync obj in this.Master.ChangesInReplica)
            {
                if (obj.IsLinked(this.Obj))
                    obj.IsCommit = false;
            }
        }
    }
}
