/*
 * Contract for maintaining and reading a contact's links. Updates take a transaction, while
 * GetLinked returns an untyped sequence.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;

namespace SELRERA.DAL.Interfaces
{
    public interface IContactLink
    {
        void UpdateContactLinks(Guid contactId, IEnumerable<Guid> removableGuids, IDbTransaction transaction);
        IEnumerable GetLinked(Guid contactId);
    }
}
