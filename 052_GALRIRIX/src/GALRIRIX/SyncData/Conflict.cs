using Persistence;

namespace GALRIRIX.SyncData
{
    /// <summary>
    /// Конфликт
    /// </summary>
    public abstract class Conflict
    {
        /// <summary>
        /// Конфликтная операция
        /// </summary>
        public ObjectSync Obj { get; protected set; }

        /// <summary>
        /// Устраняет конфликт (отменяет изменения в таблице репликатора)
        /// </summary>
        public abstract void Resolve();

        internal SyncEngine Master { get; set; }

        /// <summary>
        /// Registration happens here, so creating a conflict is enough to attach it to its
        /// operation.
        /// </summary>
        internal Conflict(SyncEngine master, ObjectSync obj)
        {
            Master = master;
            Obj = obj;
            Obj.Conflicts.Add(this);
        }
    }
}
