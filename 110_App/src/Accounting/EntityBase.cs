/*
 * Holds two Guid identifiers, an entity id and a parent id, behind plain get/set method pairs with
 * no checks.
 */
namespace Accounting
{
    using System;

    public class EntityBase
    {
        private Guid _id;
        private Guid _partid;

        public Guid GetEntityId() { return _id; }
        public void SetEntityId(Guid value) { _id = value; }

        public Guid GetParentId() { return _partid; }
        public void SetParentId(Guid value) { _partid = value; }
    }
}
