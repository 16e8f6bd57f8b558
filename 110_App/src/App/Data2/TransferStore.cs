/*
 * Builds a set of SQL commands on AdapterBase once, in the constructor, and exposes them as public
 * fields. No parameters are attached to them here, and two static methods return raw SQL strings.
 */
using System.Data;
using System.Runtime.InteropServices;
using App.Resources;
using DataSync;

namespace App.Data2
{
    [ComVisible(true)]
    public class TransferStore : AdapterBase
    {


        public IDbCommand SelectTransferRoot;

        public IDbCommand SelectTransferByHist;

        public IDbCommand SelectTransferByRoot;

        public IDbCommand InsertTransfer;

        public IDbCommand UpdateTransferAmount;

        public IDbCommand UpdateTransferDate;

        public IDbCommand DeleteTransfer;

        public IDbCommand SelectTransferTotals;

        public IDbCommand SelectTransferDetails;

        public IDbCommand SelectTransferStatus;

        public IDbCommand SelectTransferAccounts;

        public IDbCommand UpdateTransferAccounts;

        public TransferStore(ref IDbConnection connection)
            : base(ref connection)
        {
            this.InitializeCommands();
        }

        /// <summary>
        /// Static, so it returns the DJJ text without a connection or instance and never touches
        /// the inherited SelectCommand.
        /// </summary>
        public static string get_SelectCommand()
        {
            return StringTable.DJJ();
        }

        public static string get_InsertCommand()
        {
            return StringTable.DJj();
        }

        private void InitializeCommands()
        {
            // Maps the same source name ui as HistoryStore, but to table tg.
            this.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.tg());
            base.SelectCommand = this.CreateCommand2(StringTable.DJK());
            this.SecondaryCommand = this.CreateCommand2(StringTable.DJk());
            base.ReadCommand = this.CreateCommand2(StringTable.DJL());
            // ByHist and ByRoot share DJl + lmu and differ only in the tail; DeleteTransfer reuses
            // DJl with lmr instead.
            this.SelectTransferByHist = this.CreateCommand2(StringTable.DJl() + SqlConstants.lmu + StringTable.DJM());
            this.SelectTransferByRoot = this.CreateCommand2(StringTable.DJl() + SqlConstants.lmu + StringTable.DJm());
            this.InsertTransfer = this.CreateCommand2(StringTable.DJN());
            this.UpdateTransferAmount = this.CreateCommand2(StringTable.DJn() + SqlConstants.lmu + StringTable.aB());
            this.UpdateTransferDate = this.CreateCommand2(StringTable.DJO() + SqlConstants.lmu);
            this.DeleteTransfer = this.CreateCommand2(StringTable.DJl() + SqlConstants.lmr + StringTable.DJo());
            this.SelectTransferRoot = this.CreateCommand2(StringTable.DJP());
            this.SelectTransferStatus = this.CreateCommand2(StringTable.DJp());
            this.SelectTransferAccounts = this.CreateCommand2(StringTable.DJQ());
            this.UpdateTransferAccounts = this.CreateCommand2(StringTable.DJq());
            this.SelectTransferDetails = this.CreateCommand2(StringTable.DJR());
        }

        /// <summary>
        /// Public member that hides the base CreateCommand2 and delegates to it unchanged, so
        /// InitializeCommands and outside callers get commands from the same base factory.
        /// </summary>
        public new IDbCommand CreateCommand2(string sql)
        {
            return base.CreateCommand2(sql);
        }
    }
}
