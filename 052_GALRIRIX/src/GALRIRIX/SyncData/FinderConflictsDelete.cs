/*
 * Flags every committed delete among the replica changes as a conflict. Each delete yields exactly
 * one ConflictDelete, and resolving it un-commits the delete so later passes skip it.
 */
using Persistence;
using System.Collections.Generic;

namespace GALRIRIX.SyncData
{
    /// <summary>
    /// Обнаружитель конфликтов для команды DELETE
    /// </summary>
    public class FinderConflictsDelete : FinderConflicts
    {
        internal FinderConflictsDelete(SyncEngine master)
            : base(master)
        { }

        protected override bool IsCheckObject(ObjectSync obj)
        {
            return obj.IsDelete && obj.IsCommit;
        }

        protected override List<Conflict> Find(ObjectSync obj)
        {
            return new List<Conflict>() { new ConflictDelete(Master, obj) };
        }
    }
}
