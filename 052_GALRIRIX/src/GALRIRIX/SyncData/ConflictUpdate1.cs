/*
 * Resolves by withholding only the conflicting object from commit; linked changes stay as they
 * are.
 */
using Persistence;

namespace GALRIRIX.SyncData
{
    public class ConflictUpdate1 : Conflict
    {
        internal ConflictUpdate1(SyncEngine master, ObjectSync obj)
            : base(master, obj)
        {
        }

        public override void Resolve()
        {
            this.Obj.IsCommit = false;
        }
    }
}
