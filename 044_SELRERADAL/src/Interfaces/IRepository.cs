/*
 * Generic data-access contract for one DTO type. It covers lookup by id, filtering by a predicate
 * expression, and create, update and delete for single items, sequences or predicates. Every write
 * takes an IDbTransaction, while reads take none.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq.Expressions;
using SELRERA.DB.Utilities;

namespace SELRERA.DAL.Interfaces
{
    public interface IRepository<T>
    {
        T GetById(Guid id);

        IEnumerable<T> GetByParams
        (
            Expression<Func<T, bool>> expression,
            int? limit = null
        );

        T Create(T source, IDbTransaction transaction);

        IEnumerable<T> Create(IEnumerable<T> source, IDbTransaction transaction);

        void Delete(T source, IDbTransaction transaction);

        void Delete(IEnumerable<T> source, IDbTransaction transaction);

        void DeleteByParams
        (
            Expression<Func<T, bool>> expression,
            IDbTransaction transaction
        );

        T Update(T source, IDbTransaction transaction);

        /// <summary>
        /// The set expression has the same bool-predicate type as the where expression. How it
        /// becomes column assignments is left to the implementation.
        /// </summary>
        void UpdateByParams
        (
            Expression<Func<T, bool>> whereExpression,
            Expression<Func<T, bool>> setExpression,
            IDbTransaction transaction
        );

        IEnumerable<T> GetAll(int? limit = null);
    }
}
