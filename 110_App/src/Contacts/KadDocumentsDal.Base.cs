/*
 * Reads and writes link rows between a case id and item ids over one connection given at
 * construction. LoadLinks builds a select from three resource fragments and lets the helper map
 * every row to ClaimItemLink objects. SaveLink inserts a single link. Both run on the caller's
 * transaction and rethrow any failure as ApplicationException, keeping the original as the inner
 * exception.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

using App.Resources;

using GARTARO.DBHelpers;

namespace Contacts
{
    internal class ReferenceStore
    {

        /// <summary>
        /// Both methods share this connection. The store never opens, closes or disposes it, so the
        /// caller must keep it open while the store is in use.
        /// </summary>
        private IDbConnection connection;


        public ReferenceStore(IDbConnection conn)
        { connection = conn; }




        public List<DataAccess2.ClaimItemLink> LoadLinks(Guid idManproc, IDbTransaction tran)
        {
            StringBuilder sqlString = new StringBuilder();
            sqlString.Append(StringTable.KadDocumentSelectSql());
            sqlString.Append(StringTable.KadDocumentFromSql());
            sqlString.Append(StringTable.KadDocumentWhereSql());

            try
            {
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = sqlString.ToString();
                    cmd.Transaction = tran;
                    cmd.AddParameterWithValue(StringTable.LocalText649(), DbType.Guid, idManproc);
                    return cmd.GetAllRowsToObjectList<DataAccess2.ClaimItemLink>();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.KadDocumentSelectError(), ex);
            }
        }








        public void SaveLink(DataAccess2.ClaimItemLink bankrupt, IDbTransaction tran)
        {
            StringBuilder sqlString = new StringBuilder();
            sqlString.Append(StringTable.KadDocumentInsertSql());

            try
            {
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = sqlString.ToString();
                    cmd.Transaction = tran;
                    // ItemId goes to the document-id parameter and ClaimId to the bankrupt-id
                    // parameter, so the insert fragment must declare both names.
                    cmd.AddParameterWithValue(StringTable.ParamKadDocumentId(), DbType.Guid, bankrupt.ItemId);
                    cmd.AddParameterWithValue(StringTable.ParamBankruptId(), DbType.Guid, bankrupt.ClaimId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.KadDocumentInsertError(), ex);
            }
        }
    }
}
