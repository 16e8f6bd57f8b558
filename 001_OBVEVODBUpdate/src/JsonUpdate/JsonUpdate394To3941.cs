/*
 * Resets the biddings stored as JSON in ManagerProcedure records. Every bidding is set inactive
 * and given a new random bidding_id, and the changed records are saved through
 * ManagerProcedureBO.Update394. The records come from ManagerProcedureBO.GetAll, not from the SQL
 * reader. The loop over the reader's rows runs the whole pass over the loaded records once for
 * each row read.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Web.Script.Serialization;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using log4net;

namespace OBVEVO.DBUpdate.JsonUpdate
{
    public class JsonUpdate394To3941
    {
        private readonly ILog logger_ = LogManager.GetLogger(typeof(JsonUpdate394To3941));
        private readonly JavaScriptSerializer jsonSerializer_ = new JavaScriptSerializer();

        public void Update(IDbConnection connection)
        {
            logger_.InfoFormat("Start update json verson {0}", "3.94 -- 3.94.1");
            UpdateCommitmentList(connection);
            logger_.InfoFormat("Start update commitment list");
        }

        private void UpdateCommitmentList(IDbConnection connection)
        {

            var activities = ManagerProcedureBO.GetAll();
            using (var command = connection.CreateCommand())
            {
                command.CommandText = "SELECT * FROM ManagerProcedure";
                using (var reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        foreach (var activity in activities.ManagerProcedure)
                        {
                            // The null check comes first, because a typed DataSet column throws
                            // when a null value is read through its property. Empty strings are
                            // skipped as well.
                            if (!activity.Isjson_biddingsNull() && activity.json_biddings != string.Empty)
                            {
                                var biddings = (IEnumerable<object>)jsonSerializer_.DeserializeObject(activity.json_biddings);
                                foreach (var bidding1 in biddings)
                                {
                                    var bidding = (IDictionary<string, object>)bidding1;
                                    // The dictionaries inside the deserialised list are changed in
                                    // place, so serialising the same list below picks up the new
                                    // values.
                                    bidding["isActive"] = false;
                                    bidding["bidding_id"] = Guid.NewGuid();
                                }
                                activity.json_biddings= jsonSerializer_.Serialize(biddings);
                            }
                        }
                        // This saves the entire loaded set, not just the current record.
                        ManagerProcedureBO.Update394(activities);
                    }
                }
            }
        }
    }
}
