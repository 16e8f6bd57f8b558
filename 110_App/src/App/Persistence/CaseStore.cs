/*
 * Reads and writes case, deadline and installment records through typed DataSets and data
 * adapters, with database calls running in the caller's transaction. Each insert method builds its
 * statement from StringTable fragments and binds parameters to source columns. It then maps source
 * table ui() to the target table and lets adapter.Update insert each Added row. InsertProcedure
 * and InsertDeadline build their one-row dataset themselves and return the Guid generated for it.
 * AddInstallment only stages a row in a caller-owned InstallmentDataSet, which InsertInstallments
 * writes later, and ResolveStatusText maps Guids to display text without touching the database.
 */
namespace App.Persistence
{
    using System;
    using System.Data;
    using System.Text;
    using App.Browsing;
    using App.Dialogs2;
    using App.DocumentScanning;
    using App.Resources;

    internal class CaseStore: DbAccessBase
    {
        /// <summary>
        /// Written into the a column of every case row BuildCaseDataSet creates.
        /// </summary>
        private readonly Guid defaultStatusId;

        /// <summary>
        /// new Guid throws FormatException on a malformed string, so a bad LocalText654 value makes
        /// construction fail.
        /// </summary>
        public CaseStore(IDbConnection connection) : base(connection) => defaultStatusId = new Guid(StringTable.LocalText654());
        /// <summary>
        /// Fills a new CaseDataSet from table tg() using column LocalText698() and Id. The same
        /// column feeds the wK() parameter in InsertProcedure. Failures are rethrown with message
        /// Ece().
        /// </summary>
        public CaseDataSet FindCases(Guid Id, IDbTransaction tr)
        {
            try
            {
                var cmd = DatabaseHelpers.CreateGuidCommand(this.connection, StringTable.tg(), StringTable.LocalText698(), Id);

                using (cmd)
                {
                    cmd.Transaction = tr;
                    var dsT = new CaseDataSet();
                    DatabaseHelpers.FillDataSet(cmd, StringTable.tg(), dsT);
                    return dsT;
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.Ece(), ex);
            }
        }

        /// <summary>
        /// Address is bound as a string to parameter acy(), the same name InsertProcedure fills
        /// from column LocalText702() with size 20. The results land in dataset table tg().
        /// </summary>
        public CaseDataSet FindCasesByNumber(string Address, IDbTransaction tr)
        {
            var strSql = new StringBuilder();
            strSql.Append(StringTable.DGo());
            strSql.Append(StringTable.cOR());
            try
            {
                using (var cmd = this.connection.CreateCommand())
                {
                    cmd.CommandText = strSql.ToString();
                    cmd.Transaction = tr;
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.acy(), DbType.String, Address);
                    var ds = new CaseDataSet();
                    DatabaseHelpers.FillDataSet(cmd, StringTable.tg(), ds);

                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.EcF(), ex);
            }
        }

        /// <summary>
        /// Builds the row first, then inserts it. The return value is the Guid BuildCaseDataSet put
        /// in the row's A column, so callers get the new key without a second query.
        /// </summary>
        public Guid InsertProcedure(ProcedureDataSet.ProcedureRecord procedure, IDbTransaction tr)
        {
            var strSql = new StringBuilder();
            strSql.Append(StringTable.cEX());
            strSql.Append(StringTable.Ecf());
            strSql.Append(StringTable.EcG());
            strSql.Append(StringTable.Ecg());
            strSql.Append(StringTable.EcH());
            strSql.Append(StringTable.Ech());
            strSql.Append(StringTable.bFy());
            strSql.Append(StringTable.EcI());
            strSql.Append(StringTable.Eci());
            strSql.Append(StringTable.EcJ());
            strSql.Append(StringTable.Ecj());
            strSql.Append(StringTable.EcK());
            strSql.Append(StringTable.aB());
            try
            {
                using (var cmd = this.connection.CreateCommand())
                {
                    var localDataSet = this.BuildCaseDataSet(procedure);
                    cmd.CommandText = strSql.ToString();
                    cmd.Transaction = tr;
                    // String parameters carry sizes from 6 to 255, while Guid and Boolean
                    // parameters use size 0.
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.wK(), DbType.Guid, 0, StringTable.LocalText698());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.acx(), DbType.String, 255, StringTable.LocalText704());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.aDl(), DbType.String, 50, StringTable.LocalText706());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.aDL(), DbType.String, 50, StringTable.LocalText705());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.cbf(), DbType.String, 25, StringTable.aiq());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.acy(), DbType.String, 20, StringTable.LocalText702());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.cbF(), DbType.String, 255, StringTable.aiR());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.wo(), DbType.Guid, 0, StringTable.LocalText707());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.CFo(), DbType.Boolean, 0, StringTable.air());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.cbg(), DbType.String, 25, StringTable.aiQ());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.CFp(), DbType.String, 6, StringTable.ach());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.cbE(), DbType.String, 255, StringTable.acI());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.CFR(), DbType.String, 100, StringTable.aci());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.CFr(), DbType.String, 255, StringTable.acJ());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.cbG(), DbType.String, 255, StringTable.aiS());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.cbn(), DbType.String, 255, StringTable.acH());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.ado(), DbType.String, 25, StringTable.acg());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.adO(), DbType.String, 25, StringTable.acG());
                    var adapter = DatabaseHelpers.CreateAdapter(connection);
                    adapter.InsertCommand = cmd;
                    // Update inserts the single row through InsertCommand. With the adapter's
                    // default AcceptChangesDuringUpdate, the row is then marked Unchanged, but its
                    // A value is still readable for the return.
                    adapter.TableMappings.Add(StringTable.ui(), StringTable.tg());
                    adapter.Update(localDataSet);
                    return localDataSet.A[0].A;
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.Eck(), ex);
            }
        }

        /// <summary>
        /// Copies procedure fields into one new case row and adds a fresh Guid and the store's
        /// default status; nothing reaches the database here.
        /// </summary>
        private CaseDataSet BuildCaseDataSet(ProcedureDataSet.ProcedureRecord procedure)
        {
            var ds = new CaseDataSet();
            CaseDataSet.CaseRow localTaxPayerRow = null;

            localTaxPayerRow = ds.A.z();
            localTaxPayerRow.A = Guid.NewGuid();
            localTaxPayerRow.b = procedure.B;
            localTaxPayerRow.C = procedure.b;
            localTaxPayerRow.B = procedure.a;
            localTaxPayerRow.d = procedure.F;
            localTaxPayerRow.i = procedure.o;
            localTaxPayerRow.D = procedure.e;
            localTaxPayerRow.a = defaultStatusId;
            localTaxPayerRow.c = procedure.C;
            localTaxPayerRow.E = procedure.f;
            localTaxPayerRow.F = procedure.D;
            localTaxPayerRow.f = procedure.c;
            localTaxPayerRow.G = procedure.d;
            localTaxPayerRow.g = procedure.E;
            // t starts as string.Empty and takes procedure.U only when procedure.BU() is false, so
            // the column is assigned in both cases.
            localTaxPayerRow.t = string.Empty;
            if (!procedure.BU())
            {
                localTaxPayerRow.t = procedure.U;
            }
            localTaxPayerRow.v = procedure.H;
            localTaxPayerRow.V = procedure.g;
            localTaxPayerRow.u = procedure.G;
            ds.A.A(localTaxPayerRow);
            return ds;
        }

        /// <summary>
        /// NetId, EfrsbObjectId and From go into the row built by BuildDeadlineDataSet. The
        /// returned Guid is that row's generated A value. Failures are rethrown with message EcN().
        /// </summary>
        public Guid InsertDeadline(Guid NetId, Guid EfrsbObjectId, DateTime From, IDbTransaction tr)
        {
            var strSql = new StringBuilder();
            strSql.Append(StringTable.CUV());
            strSql.Append(StringTable.EcL());
            strSql.Append(StringTable.Ecl());
            strSql.Append(StringTable.aHX());
            strSql.Append(StringTable.bFy());
            strSql.Append(StringTable.EcM());
            strSql.Append(StringTable.Ecm());
            strSql.Append(StringTable.aFo());
            strSql.Append(StringTable.aB());
            try
            {
                using (var cmd = this.connection.CreateCommand())
                {
                    cmd.CommandText = strSql.ToString();
                    cmd.Transaction = tr;
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.WX(), DbType.Guid, 0, StringTable.LocalText697());
                    // LocalText649() is the same parameter name StatusStore binds its Guid to.
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.LocalText649(), DbType.Guid, 0, StringTable.CachedString747());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.yQ(), DbType.Int16, 0, StringTable.CachedString708());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.yq(), DbType.Int16, 0, StringTable.azL());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.aIB(), DbType.Int16, 0, StringTable.azm());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.aGv(), DbType.Int16, 0, StringTable.azP());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.wK(), DbType.Guid, 0, StringTable.LocalText698());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.aFv(), DbType.DateTime, 0, StringTable.LocalText700());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.aFo(), DbType.Guid, 0, StringTable.aHX());
                    var adapter = DatabaseHelpers.CreateAdapter(connection);
                    adapter.InsertCommand = cmd;
                    adapter.TableMappings.Add(StringTable.ui(), StringTable.aFB());
                    // The row is built once the command is ready; Update then inserts its single
                    // Added row.
                    var local = this.BuildDeadlineDataSet(NetId, EfrsbObjectId, From);
                    adapter.Update(local);
                    return local.A[0].A;
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.EcN(), ex);
            }
        }

        /// <summary>
        /// Fills one deadline row. The c, D, B and b columns get fixed values that callers cannot
        /// vary. E repeats the new Guid from A, so both columns hold the same key.
        /// </summary>
        private DeadlineDataSet BuildDeadlineDataSet(Guid netId, Guid objectId, DateTime from)
        {
            var ds = new DeadlineDataSet();
            DeadlineDataSet.DeadlineRow localCNRow = ds.A.G();
            localCNRow.A = Guid.NewGuid();
            localCNRow.d = objectId;
            localCNRow.c = 11;
            localCNRow.D = 0;
            localCNRow.B = 1;
            localCNRow.b = 1;
            localCNRow.a = netId;
            localCNRow.C = from;
            localCNRow.E = localCNRow.A;
            ds.A.A(localCNRow);
            return ds;
        }

        /// <summary>
        /// Inserts every Added row of the caller's dataset; Unchanged rows are not sent by Update.
        /// After a successful Update, the inserted rows are accepted, so calling again with the
        /// same dataset inserts nothing new.
        /// </summary>
        public void InsertInstallments(InstallmentDataSet installments, IDbTransaction tr)
        {
            var strSql = new StringBuilder();
            strSql.Append(StringTable.cSc());
            strSql.Append(StringTable.Ecn());
            strSql.Append(StringTable.EcO());
            strSql.Append(StringTable.Eco());
            strSql.Append(StringTable.bFy());
            strSql.Append(StringTable.EcP());
            strSql.Append(StringTable.Ecp());
            strSql.Append(StringTable.EcQ());
            strSql.Append(StringTable.aB());
            try
            {
                using (var cmd = this.connection.CreateCommand())
                {
                    cmd.CommandText = strSql.ToString();
                    cmd.Transaction = tr;

                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.aFO(), DbType.Guid, 0, StringTable.LocalText696());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.WX(), DbType.Guid, 0, StringTable.LocalText697());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.afW(), DbType.DateTime, 0, StringTable.aFY());
                    DatabaseHelpers.AddSizedParameter(cmd,StringTable.CuF(), DbType.Boolean, 0, StringTable.ByU());
                    // The amount is sent as DbType.Currency; AddInstallment has already rounded it
                    // to two places.
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.afw(), DbType.Currency, 0, StringTable.LocalText699());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.aGv(), DbType.Int32, 0, StringTable.azP());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.DhM(), DbType.Int32, 0, StringTable.azO());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.afX(), DbType.String, 0, StringTable.Byv());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.aFv(), DbType.DateTime, 0, StringTable.LocalText700());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.CuG(),DbType.DateTime, 0, StringTable.DhT());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.aFo(), DbType.Guid, 0, StringTable.aHX());
                    var adapter = DatabaseHelpers.CreateAdapter(connection);
                    adapter.InsertCommand = cmd;
                    adapter.TableMappings.Add(StringTable.ui(), StringTable.tL());
                    adapter.Update(installments);
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.Cug(), ex);
            }
        }

        /// <summary>
        /// Matches by exact string comparison of Id.ToString(), which yields the lowercase
        /// hyphenated form. Any Guid not listed gets the same text as the LocalText590/LocalText592
        /// branch.
        /// </summary>
        public string ResolveStatusText(Guid Id)
        {
            string str;
            var key = Id.ToString();
            if (key == StringTable.LocalText589())
            {
                str = StringTable.aCD();
            }
            else if (key == StringTable.LocalText590() || key == StringTable.LocalText592())
            {
                str = StringTable.aCd();
            }
            else if (key == StringTable.LocalText591())
            {
                str = StringTable.cIY();
            }
            else if (key == StringTable.LocalText593() || key == StringTable.LocalText595())
            {
                // LocalText595 is also the procedure-type Guid CourtProcedureWriter tests when
                // building its task text.
                str = StringTable.aCE();
            }
            else
            {
                str = StringTable.aCd();
            }

            return str;
        }

        /// <summary>
        /// Stages one installment row in ds without saving it; InsertInstallments writes it later.
        /// </summary>
        public void AddInstallment(InstallmentDataSet ds, DateTime periodStarted, DateTime today, Decimal sum, Guid other, int age, string metodVval)
        {
            InstallmentDataSet.InstallmentRow localDRRow = null;
            localDRRow = ds.A.h();
            // If periodStarted is in today's month and year, the row date is periodStarted itself.
            // Otherwise it is the last day of today's month, so a today in February of a leap year
            // gives the 29th.
            if (periodStarted.Year == today.Year && periodStarted.Month == today.Month)
            {
                localDRRow.b = periodStarted;
            }
            else
            {
                localDRRow.b = new DateTime(today.Year, today.Month, DateTime.DaysInMonth(today.Year, today.Month));
            }

            // a mirrors b, F repeats the new Guid in A, and both D and C take age.
            localDRRow.a = localDRRow.b;
            localDRRow.f = DateTime.Now;
            localDRRow.A = Guid.NewGuid();
            localDRRow.E = other;
            localDRRow.B = true;
            // Math.Round without a mode uses banker's rounding: 10.125 becomes 10.12 and 10.135
            // becomes 10.14.
            localDRRow.c = Math.Round(sum, 2);
            localDRRow.D = age;
            localDRRow.C = age;
            localDRRow.F = localDRRow.A;
            localDRRow.d = metodVval;
            ds.A.A(localDRRow);
        }
    }
}
