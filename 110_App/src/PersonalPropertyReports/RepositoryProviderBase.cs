/*
 * Fetches an entity by id from the store within the given transaction. Without a store it returns
 * a new default T, which is why T needs a parameterless constructor.
 */
using System;
using System.Data;

namespace PersonalPropertyReports
{
    internal abstract class RepositoryProviderBase<T> : IFactory<T> where T : new()
    {
        protected readonly IEntityStore<T> Repository;

        protected RepositoryProviderBase(IEntityStore<T> repository)
        {
            Repository = repository;
        }

        public T Create(Guid id, IDbTransaction transaction = null)
        {
            if (Repository == null)
            {
                return new T();
            }

            return Repository.Fetch(id, transaction);
        }
    }
}
