using System;
using System.Data;
using GARTARO.DBHelpers;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    /// <summary>
    /// The procedure's biddings, kept as JSON in ManagerProcedure.json_biddings.
    /// </summary>
    class BiddingDAO
    {
        private readonly IDbConnection _conn;

        public BiddingDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        public string GetBiddingData(Guid manprocId, IDbTransaction tr)
        {
            using (var cmd = _conn.CreateCommand())
            {
                cmd.CommandText = "SELECT json_biddings FROM ManagerProcedure WHERE manproc_id = @manproc_id";
                cmd.Transaction = tr;
                cmd.AddParameterWithValue("@manproc_id", DbType.Guid, manprocId);
                var value = cmd.ExecuteScalar();
                return DBCommandsHelper.IsDbNull(value) ? null : value.ToString();
            }
        }

        public void UpdateBiddingData(string biddingData, Guid manprocId, IDbTransaction tr)
        {
            using (var cmd = _conn.CreateCommand())
            {
                cmd.CommandText = "UPDATE ManagerProcedure SET json_biddings = @json_biddings WHERE manproc_id = @manproc_id";
                cmd.Transaction = tr;
                cmd.AddParameterWithValue("@json_biddings", DbType.String, DBCommandsHelper.DbValue(biddingData));
                cmd.AddParameterWithValue("@manproc_id", DbType.Guid, manprocId);
                cmd.ExecuteNonQuery();
            }
        }
    }
}
