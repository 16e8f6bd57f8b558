/*
 * Handles an inserted replica row whose keys match an existing master row. Resolve withholds the
 * insert and points every pending change linked to it at that master row instead.
 */
using System.Data;
using Persistence;

namespace GALRIRIX.SyncData
{
    public class ConflictInsert2 : Conflict
    {
        public LinkObject Link { get; protected set; }
        
        public DataRow RowInMasterDB { get; protected set; }

        internal ConflictInsert2(SyncEngine master, ObjectSync obj, DataRow row)
            : base(master, obj)
        {
            this.RowInMasterDB = row;
        }

        public override void Resolve()
        {
            this.Obj.IsCommit = false;
            foreach (ObjectSync obj in this.Master.ChangesInReplica)
            {
                if (obj.IsLinked(this.Obj))
                    obj.ChangeLinked(this.RowInMasterDB);
            }
        }
    }
}
