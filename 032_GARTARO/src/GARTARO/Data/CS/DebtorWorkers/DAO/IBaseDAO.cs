using System;
using System.Collections.Generic;
using System.Data;

namespace GARTARO.Data.CS.DebtorWorkers.DAO
{
    // Базовый интерфейс для работы с данными из БД для должника
    internal interface IBaseDAO<T>
    {
        /// <summary>
        /// Basic create, read, update and delete operations for type T.
        /// </summary>
        T GetById(Guid Id);
        IEnumerable<T> GetAll();
        // При помощи этог метода можно реализовывать сложную бизнес-логику для поиска.
        IEnumerable<T> GetWhere(string sqlCondition, Dictionary<string, object> parameters, int? limit = null);

        /// <summary>
        /// The optional transaction lets several calls share one unit of work.
        /// </summary>
        T Create(T obj, IDbTransaction tr = null);
        T Update(T obj, IDbTransaction tr = null);
        void Delete(Guid id, IDbTransaction tr = null);
    }
}
