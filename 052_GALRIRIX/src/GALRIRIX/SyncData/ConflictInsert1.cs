/*
 * Handles an inserted replica object that links to a row found neither among pending changes nor
 * in the master. Resolve fetches that linked row from the replica database and queues it as a
 * further insert, so the dependency is synchronized along with the object. ObjectSyncComparer
 * keeps the same row from being queued twice.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Persistence;

namespace GALRIRIX.SyncData
{
    public class ConflictInsert1 : Conflict
    {
        public LinkObject Link { get; protected set; }

        public ObjectSync NewObject { get; protected set; }

        internal ConflictInsert1(SyncEngine master, ObjectSync obj, LinkObject link)
            : base(master, obj)
        {
            this.Link = link;
        }

        public override void Resolve()
        {
            DataRow row = this.Master.GetDataRowInReplicaDatabase(this.Master.ReplicaDb, this.Link);
            if (row != null)
            {
                // First throws if no table has exactly this name, since the comparison is
                // case-sensitive.
                TableSimple table = this.Master.Tables.First(c => c.TableName == this.Link.Table.TableName);
                this.NewObject = new ObjectSync(table, new RowSyncInsert { Row = row });
                // NewObject keeps the built object even when an equal change already exists and
                // nothing is added.
                if (!this.Master.ChangesInReplica.Contains(this.NewObject, new ObjectSyncComparer()))
                    this.Master.ChangesInReplica.Add(this.NewObject);
            }
        }

        public class ObjectSyncComparer : IEqualityComparer<ObjectSync>
        {
            /// <summary>
            /// The tables must be equal, and no field name present in both key sets may hold
            /// different values. Key sets that share no field therefore count as equal.
            /// </summary>
            public bool Equals(ObjectSync x, ObjectSync y)
            {
                if (!x.Table.Equals(y.Table))
                    return false;
                else
                {
                    foreach (FieldValue fv_x in x.Keys)
                    {
                        foreach (FieldValue fv_y in y.Keys)
                        {
                            if (fv_x.Field == fv_y.Field && !fv_x.Value.Equals(fv_y.Value))
                                return false;
                        }
                    }
                    return true;
                }
            }

            public int GetHashCode(ObjectSync obj)
            {
                return obj.Keys.GetHashCode();
            }
        }
    }
}
