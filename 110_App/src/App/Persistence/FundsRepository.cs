/*
 * Inserts funds rows from a Dialogs.y set and, for every row of that set, a matching settlement
 * row with a zero amount, current timestamps and DefaultLockType. SaveFunds drives the flow. The
 * adapter inserts the funds rows first, then CreateSettlement builds a one-row Dialogs.Z keyed on
 * the row's A, and SaveSettlement inserts it. All of this runs on the caller's transaction.
 */
namespace App.Persistence {
    using GARTARO.DBHelpers;
    using System;
    using System.Data;
    using System.Text;
    using App.Dialogs2;
    using App.DocumentScanning;
    using App.Resources;

    class FundsRepository : DbAccessBase {

        public const string MainKind = "Основной";
        public const string DepositKind = "Задатки";
        public const string PledgeKind = "Залоговый";
        public const string OwnFundsKind = "Собственные средства АУ";
        public const string CashKind = "Касса";

        /// <summary>
        /// CreateSettlement writes this value into B of every settlement row it builds.
        /// </summary>
        private const int DefaultLockType = 5;

        public FundsRepository(IDbConnection cnn) :
            base(cnn) {
            // Пустой код
        }

        /// <summary>
        /// Only InsertCommand is set, so Update inserts Added rows and throws on rows marked
        /// modified or deleted. The parameters carry no values, so the adapter fills them from each
        /// row.
        /// </summary>
        public void SaveFunds(Dialogs.y ds, IDbTransaction transaction) {
            var strSQL = new StringBuilder();
            strSQL.Append(StringTable.cqL());
            strSQL.Append(StringTable.ECt());
            strSQL.Append(StringTable.ECU());
            strSQL.Append(StringTable.bFy());
            strSQL.Append(StringTable.ECu());
            strSQL.Append(StringTable.ECV());
            strSQL.Append(StringTable.aB());
            try {
                using (IDbCommand cmd = connection.CreateCommand()) {
                    cmd.CommandText = strSQL.ToString();
                    cmd.Transaction = transaction;
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.LocalText649(), DbType.Guid, 0, StringTable.CachedString747());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.Ul(), DbType.Guid, 0, StringTable.CVl());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.cYz(), DbType.Boolean, 0, StringTable.cyA());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.cya(), DbType.Boolean, 0, StringTable.cyB());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.VA(), DbType.String, 0, StringTable.cYZ());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.UN(), DbType.Int32, 0, StringTable.cyb());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.UV(), DbType.Boolean, 0, StringTable.cyC());

                    IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(connection);
                    adapter.InsertCommand = cmd;
                    adapter.TableMappings.Add(StringTable.ui(), StringTable.tl());
                    adapter.Update(ds);

                    // The loop runs over every row in ds.A, whatever its state, and gives each one
                    // a settlement with a fresh id. It runs inside this try, so a settlement
                    // failure arrives wrapped twice: first with the settlement message, then with
                    // the funds message.
                    foreach (Dialogs.y.gew row in ds.A) {
                        Dialogs.Z receiptDS = CreateSettlement(row.A);
                        SaveSettlement(receiptDS, transaction);
                    }
                }
            } catch (Exception ex) {
                throw new Exception(StringTable.ECv(), ex);
            }
        }

        /// <summary>
        /// Builds a one-row Dialogs.Z in memory: a new Guid in A, designParamId in a, zero in C and
        /// DefaultLockType in B. The three timestamps come from separate DateTime.Now calls, so
        /// they can differ by a few ticks.
        /// </summary>
        private Dialogs.Z CreateSettlement(Guid designParamId) {
            Dialogs.Z retValue = new Dialogs.Z();

            Dialogs.Z.gfa newRow = null;
            newRow = retValue.A.F();

            newRow.a = designParamId;
            newRow.C = Decimal.Zero;
            newRow.b = DateTime.Now;
            newRow.c = DateTime.Now;
            newRow.B = DefaultLockType;
            newRow.D = DateTime.Now;
            newRow.A = Guid.NewGuid();
            retValue.A.A(newRow);

            return retValue;
        }

        /// <summary>
        /// Inserts the rows of settlement through an adapter that has only InsertCommand set,
        /// mapping the source table into the set's table named by StringTable.tM(). The unvalued
        /// parameters are filled from each Added row.
        /// </summary>
        private void SaveSettlement(Dialogs.Z settlement, IDbTransaction transaction) {
            var strSQL = new StringBuilder();
            strSQL.Append(StringTable.CUI());
            strSQL.Append(StringTable.ECW());
            strSQL.Append(StringTable.ECw());
            strSQL.Append(StringTable.bFy());
            strSQL.Append(StringTable.ECX());
            strSQL.Append(StringTable.ECx());
            strSQL.Append(StringTable.aB());
            try {
                using (IDbCommand cmd = connection.CreateCommand()) {
                    cmd.CommandText = strSQL.ToString();
                    cmd.Transaction = transaction;
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.uF(), DbType.Guid, 0, StringTable.Vt());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.Ul(), DbType.Guid, 0, StringTable.CVl());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.Vf(), DbType.Currency, 0, StringTable.bgJ());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.UQ(), DbType.DateTime, 0, StringTable.CVm());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.VF(), DbType.DateTime, 0, StringTable.CVN());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.uu(), DbType.Int32, 0, StringTable.bgH());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.adv(), DbType.DateTime, 0, StringTable.Cmf());

                    IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(connection);
                    adapter.TableMappings.Add(StringTable.ui(), StringTable.tM());
                    adapter.InsertCommand = cmd;
                    adapter.Update(settlement);
                }
            } catch (Exception ex) {
                // This wrapped exception reaches SaveFunds, which wraps it again with its own
                // message.
                throw new Exception(StringTable.ECY(), ex);
            }
        }

    }

}
