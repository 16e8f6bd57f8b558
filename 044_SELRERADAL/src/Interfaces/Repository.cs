/*
 * Implements every IRepository member except GetById, which subclasses supply, by forwarding to
 * the static DbCommands helpers with the connection given to the constructor. Writes pass the
 * caller's transaction straight through, and reads pass none. This class never opens, closes or
 * disposes the connection, so its lifetime stays with the caller.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Linq.Expressions;
using SELRERA.DAL.Interfaces;
using SELRERA.DB.Utilities;

namespace SELRERA.DAL.Interfaces
{
    public abstract class Repository<T> : IRepository<T> where T : new()
    {
        protected readonly IDbConnection _conn;
        public abstract T GetById(Guid id);

        protected Repository(IDbConnection connection)
        {
            _conn = connection;
        }

        public IEnumerable<T> GetByParams
        (
            Expression<Func<T, bool>> expression,
            int? limit = null
        )
        {
            return DbCommands.Select(_conn, expression, limit);
        }

        public T Create(T source, IDbTransaction transaction)
        {
            DbCommands.Insert(_conn, source, transaction);
            // Returns the same instance that was passed in, not a reloaded copy.
            return source;
        }

        public IEnumerable<T> Create(IEnumerable<T> source, IDbTransaction transaction)
        {
            // Materialises the sequence once, reusing it when it is already an array, so a lazy
            // query is not enumerated again when the caller reads the returned items.
            var items = source as T[] ?? source.ToArray();
            DbCommands.Insert<T>(_conn, items, transaction);
            return items;
        }

        public void Delete(T source, IDbTransaction transaction)
        {
            DbCommands.Delete(_conn, source, transaction);
        }
        public void Delete(IEnumerable<T> source, IDbTransaction transaction)
        {
            // The type argument here is the sequence type, not T as in DeleteByParams.
            DbCommands.Delete<IEnumerable<T>>(_conn, source, transaction);
        }

        public void DeleteByParams
        (
            Expression<Func<T, bool>> expression,
            IDbTransaction transaction
        )
        {
            DbCommands.Delete<T>(_conn, expression, transaction);
        }

        public T Update(T source, IDbTransaction transaction)
        {
            DbCommands.Update(_conn, source, transaction);
            return source;
        }

        public void UpdateByParams
        (
            Expression<Func<T, bool>> whereExpression,
            Expression<Func<T, bool>> setExpression,
            IDbTransaction transaction
        )
        {
            DbCommands.Update(_conn, whereExpression, setExpression, transaction);
        }

        public IEnumerable<T> GetAll(int? limit = null)
        {
            // The explicit type argument is needed because a null expression gives the compiler
            // nothing to infer T from.
            return DbCommands.Select<T>(_conn, null, limit);
        }
    }
}
