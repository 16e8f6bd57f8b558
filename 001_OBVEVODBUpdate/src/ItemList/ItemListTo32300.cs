using System;
using System.Collections.Generic;
using System.Data;
using log4net;
using OBVEVO.DBUpdate.DebtorDebt;

namespace OBVEVO.DBUpdate.ItemList
{
    /// <summary>
    /// Update step to 3.230 of the estate items: the location of an item (region_code) that has
    /// none is filled with the region of the procedure's debtor. Update returns the names of the
    /// debtors whose items were filled, comma separated (empty when none), for the updater's
    /// message.
    /// </summary>
    public class ItemListTo32300
    {
        private readonly ILog log = LogManager.GetLogger(typeof(ItemListTo32300));
        private readonly IDbConnection _connection;
        private readonly IDbTransaction _updateTrans;

        public ItemListTo32300(IDbConnection connection, IDbTransaction updateTrans)
        {
            _connection = connection;
            _updateTrans = updateTrans;
        }

        public string Update()
        {
            log.InfoFormat("Start update item list regions {0}", "3.220 -- 3.230");
            var debtors = new List<string>();
            try
            {
                DataTable items = StepCommands.Select(_connection, _updateTrans,
                    "SELECT IL.item_id, D.name, D.id_region, D.region1 FROM (ItemList AS IL INNER JOIN ManagerProcedure AS MP ON MP.manproc_id = IL.manproc_id) " +
                    "INNER JOIN Deptor AS D ON D.deptor_id = MP.deptor_id WHERE IL.region_code IS NULL ORDER BY D.name");
                foreach (DataRow item in items.Rows)
                {
                    short? code = DebtorRegion.Code(item);
                    if (!code.HasValue)
                        continue;
                    StepCommands.Execute(_connection, _updateTrans, "UPDATE ItemList SET region_code = @region_code WHERE item_id = @item_id",
                        "@region_code", code.Value, "@item_id", item["item_id"]);
                    string name = item["name"].ToString();
                    if (!debtors.Contains(name))
                        debtors.Add(name);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при заполнении местоположения объектов конкурсной массы до версии 3.23", ex);
            }
            return string.Join(", ", debtors);
        }
    }
}
