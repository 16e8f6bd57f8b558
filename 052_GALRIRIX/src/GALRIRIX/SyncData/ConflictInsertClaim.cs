/*
 * Resolves a claim-chain conflict by withholding the object and every pending replica change
 * linked to it from commit.
 */
using Persistence;

namespace GALRIRIX.SyncData
{
    public class ConflictInsertClaim : Conflict
    {
        internal ConflictInsertClaim(SyncEngine master, ObjectSync obj)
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
