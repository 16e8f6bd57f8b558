using System;
using System.Data;

namespace GARTARO.NameDeclension.Data.Interfaces {
    /// <summary>
    /// Stored declensions of names, one record per declension identifier.
    /// </summary>
    public interface INameDeclensionDAO<T> {
        /// <summary>
        /// Stores the record under the identifier; an empty identifier is replaced by a new one.
        /// </summary>
        void AddOrUpdate(T entity, ref Guid declensionId, IDbTransaction dbTransaction = null);

        /// <summary>
        /// The stored record, or null when there is none.
        /// </summary>
        T GetById(Guid declensionId, IDbTransaction tr = null);
    }
}
