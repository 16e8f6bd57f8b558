/*
 * Detects conflicts for committed updates by comparing the replica's old row image with the
 * current master row. A missing master row yields ConflictUpdate1. Otherwise the fields that
 * differ between the old image and master are intersected with the fields the replica changed, and
 * any overlap yields a ConflictUpdate2 carrying those replica field changes.
 */
using DataAccess;
using Persistence;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Linq;

namespace GALRIRIX.SyncData
{
    /// <summary>
    /// Поиск конфликтов редактирования данных
    /// </summary>
    public class FinderConflictsUpdate : FinderConflicts
    {
        internal FinderConflictsUpdate(SyncEngine master)
            : base(master)
        { }

        protected override bool IsCheckObject(ObjectSync obj)
        {
            return obj.IsUpdate && obj.IsCommit;
        }

        protected override List<Conflict> Find(ObjectSync obj)
        {
            List<Conflict> lstConflict = new List<Conflict>();
            TableSync tblMaster = Master.MasterDb.FindTable(obj.Table.TableName);
            DataRow rowMaster = tblMaster.FindRowByFields(obj.Keys);
            // The master row is looked up by the operation's key values, so null means master has
            // no row with those keys.
            if (rowMaster == null)
            {
                lstConflict.Add(new ConflictUpdate1(Master, obj));
            }
            else
            {
                RowSyncUpdate rowUpdate = obj.Row as RowSyncUpdate;
                RowSyncUpdate diff = RowSyncUpdate.GetDiff(rowUpdate.RowOld, rowMaster, tblMaster.ColumnsSync);
                if (diff != null)
                {
                    List<FieldChange> lstFieldChange = new List<FieldChange>();
                    foreach (var fieldDiff in diff.ChangeFields)
                        lstFieldChange.AddRange(rowUpdate.ChangeFields.Where(c => c.ChangeColumn.Name == fieldDiff.ChangeColumn.Name));
                    // Fields that master changed but the replica left untouched produce no
                    // conflict.
                    if (lstFieldChange.Count > 0)
                        lstConflict.Add(new ConflictUpdate2(Master, obj, lstFieldChange.ToArray()));
                }
            }
            return lstConflict;
        }
    }
}
