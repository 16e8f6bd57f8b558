/*
 * Reports a ConflictInsert1 for each link of a committed insert whose target exists neither among
 * pending changes nor in the master database; the master is queried only when the changes miss.
 */
using System.Collections.Generic;
using Persistence;

namespace GALRIRIX.SyncData
{
    public class FinderConflictsInsert1 : FinderConflicts
    {
        internal FinderConflictsInsert1(SyncEngine master)
            : base(master)
        {
        }

        protected override bool IsCheckObject(ObjectSync obj)
        {
            return obj.IsInsert && obj.IsCommit;
        }

        protected override List<Conflict> Find(ObjectSync obj)
        {
            List<Conflict> list = new List<Conflict>();
            foreach (LinkObject link in obj.Links)
            {
                if (!this.Master.ExistsInChanges(this.Master.ListObjectsChanges, link))
                    if (!this.Master.ExistsInMaster(this.Master.MasterDb, link))
                        list.Add(new ConflictInsert1(this.Master, obj, link));
            }
            return list;
        }
    }
}
