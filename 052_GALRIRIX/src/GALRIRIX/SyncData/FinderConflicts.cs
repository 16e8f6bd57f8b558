using Persistence;
using System.Collections.Generic;

namespace GALRIRIX.SyncData
{
    /// <summary>
    /// Обнаружитель конфликтов
    /// </summary>
    public abstract class FinderConflicts
    {
        /// <summary>
        /// Проверяет, нужно ли найти конфликты по операции
        /// </summary>
        protected abstract bool IsCheckObject(ObjectSync obj);

        /// <summary>
        /// Находит конфликты по операции
        /// </summary>
        protected abstract List<Conflict> Find(ObjectSync obj);

        internal SyncEngine Master { get; set; }

        public FinderConflicts() { }
        internal FinderConflicts(SyncEngine master)
        {
            this.Master = master;
        }

        /// <summary>
        /// Находит конфликты
        /// </summary>
        public List<Conflict> Find()
        {
            List<Conflict> lstConflict = new List<Conflict>();
            foreach (var obj in Master.ListObjectsChanges)
            {
                // The check runs before Find, so derived classes may assume the filter already
                // holds.
                if (IsCheckObject(obj))
                {
                    List<Conflict> find = Find(obj);
                    if (find != null)
                        lstConflict.AddRange(find);
                }
            }
            return lstConflict;
        }
    }
}
