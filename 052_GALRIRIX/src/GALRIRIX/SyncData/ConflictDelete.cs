/*
 * Deletion conflict whose resolution drops the replica's delete from the committed changes.
 */
using Persistence;

namespace GALRIRIX.SyncData
{
    /// <summary>
    /// Конфликт удаления объекта
    /// </summary>
    public class ConflictDelete : Conflict
    {
        internal ConflictDelete(SyncEngine master, ObjectSync obj)
            : base(master, obj)
        { }

        public override void Resolve()
        {
            // Clearing IsCommit removes the object from ListObjectsChanges.
            this.Obj.IsCommit = false;
        }
    }
}
