/*
 * Reads and writes accounting records through one shared IDbConnection, taking every SQL text from
 * StringTable and binding values through DatabaseHelpers. Queries either fill a result object
 * through a data adapter whose table mapping renames the source table, or walk an IDataReader and
 * copy columns into objects by column name. Database errors are rethrown wrapped, as a plain
 * Exception in the early finders and as DataMappingException elsewhere, so the cause survives as
 * the inner exception. GetLedgerEntries reads entries and paid amounts inside one read-committed
 * transaction, then subtracts and filters in memory. GetStatement chains a header read, CountRank
 * and LoadOperations to give each operation a running total.
 */
using System.Linq;

namespace Accounting
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Text;
    using App.DocumentScanning;
    using App.Resources;

    /// <summary>
    /// Keeps no state beyond the connection and a fixed bank id, so one instance can serve repeated
    /// calls. Nothing here opens, closes or disposes the connection, so the caller owns its
    /// lifetime and must hand over one that is ready for commands.
    /// </summary>
    internal sealed class RecordRepository
    {
        /// <summary>
        /// Every command and adapter comes from this connection, and any transaction passed in must
        /// belong to it for commands to run under that transaction.
        /// </summary>
        private readonly IDbConnection connection;

        /// <summary>
        /// Parsed once per instance from StringTable text, so a text that is not a valid GUID makes
        /// the constructor throw FormatException. ComposeBankName and BuildHistoryText compare
        /// against it to choose the joined name, city and address form.
        /// </summary>
        private readonly Guid specialBankId = new Guid(StringTable.LocalText654());

        /// <summary>
        /// The connection is stored without a null check, so a null argument only fails when the
        /// first method creates a command.
        /// </summary>
        public RecordRepository(IDbConnection connection)
        {
            this.connection = connection;
        }

        /// <summary>
        /// Fills a new p with whatever the Ctb query returns for str, with the source table mapped
        /// onto the tg() table. No match gives an empty p rather than null.
        /// </summary>
        public p FindByName(string str)
        {
            p dataSet = new p();
            IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(this.connection);
            adapter.TableMappings.Add(StringTable.ui(), StringTable.tg());
            try
            {
                // The command is disposed when the using block ends, but Fill has already copied
                // every row into dataSet, so the returned data does not depend on it.
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    adapter.SelectCommand = command;
                    adapter.SelectCommand.CommandText = StringTable.Ctb();
                    DatabaseHelpers.AddParameter(adapter.SelectCommand, StringTable.acy(), str);
                    adapter.Fill(dataSet);
                }
            }
            catch (Exception exception)
            {
                // Connection, SQL and mapping failures all arrive here and are wrapped with the
                // adN() message, keeping the original as the inner exception.
                throw new Exception(StringTable.adN(), exception);
            }
            return dataSet;
        }

        /// <summary>
        /// Same adapter pattern as FindByName, keyed by a Guid bound untyped under the wK() name,
        /// with its own query and error message.
        /// </summary>
        public p FindById(Guid guid)
        {
            p dataSet = new p();
            IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(this.connection);
            adapter.TableMappings.Add(StringTable.ui(), StringTable.tg());
            try
            {
                IDbCommand command;
                adapter.SelectCommand = command = this.connection.CreateCommand();
                using (command)
                {
                    adapter.SelectCommand.CommandText = StringTable.CtC();
                    DatabaseHelpers.AddParameter(adapter.SelectCommand, StringTable.wK(), guid);
                    adapter.Fill(dataSet);
                }
            }
            catch (Exception exception)
            {
                throw new Exception(StringTable.Ctc(), exception);
            }
            return dataSet;
        }


        /// <summary>
        /// Loads rows for one guid, day and code whose amount falls in a band built symmetrically
        /// around num. The rows go into the tM() table of a new P, and NormalizeAmounts runs before
        /// the result is returned.
        /// </summary>
        public P LoadTransactions(decimal num, DateTime dateTime, string code, Guid guid)
        {
            P result = new P();
            IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(this.connection);
            adapter.TableMappings.Add(StringTable.ui(), StringTable.tM());
            try
            {
                IDbCommand command;
                adapter.SelectCommand = command = this.connection.CreateCommand();
                using (command)
                {
                    adapter.SelectCommand.CommandText = StringTable.CtD();
                    // The sign of num is dropped first: num = -250 and num = 250 both give
                    // absolute 250, so the two amount bounds below become -250 and 250 either way.
                    decimal absolute = Math.Abs(num);
                    DatabaseHelpers.AddParameter(adapter.SelectCommand, StringTable.Ul(), guid);
                    // Binding dateTime.Date drops the time of day, so 14:30 on a day and midnight
                    // of that day bind the same value.
                    DatabaseHelpers.AddTypedParameter(adapter.SelectCommand, StringTable.yN(), DbType.DateTime, dateTime.Date);
                    DatabaseHelpers.AddParameter(adapter.SelectCommand, StringTable.uW(), code);
                    DatabaseHelpers.AddTypedParameter(adapter.SelectCommand, StringTable.Ctd(), DbType.Currency, decimal.MinusOne * absolute);
                    DatabaseHelpers.AddTypedParameter(adapter.SelectCommand, StringTable.CtE(), DbType.Currency, absolute);
                    adapter.Fill(result);
                    // Runs inside the same try as Fill, so a failure while normalizing is wrapped
                    // with the Cte() message like a query failure.
                    this.NormalizeAmounts(result);
                }
            }
            catch (Exception exception)
            {
                throw new Exception(StringTable.Cte(), exception);
            }
            return result;
        }

        /// <summary>
        /// Same band search as LoadTransactions, run with the CtF query, with an extra reference
        /// bound under the Ctf() name. Every parameter here is typed, and the two strings pass
        /// through ToDbValue first.
        /// </summary>
        public P LoadTransactionsByReference(decimal num, DateTime dateTime, string code, Guid guid, string reference)
        {
            P result = new P();
            IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(this.connection);
            adapter.TableMappings.Add(StringTable.ui(), StringTable.tM());
            try
            {
                IDbCommand command;
                adapter.SelectCommand = command = this.connection.CreateCommand();
                using (command)
                {
                    adapter.SelectCommand.CommandText = StringTable.CtF();
                    decimal absolute = Math.Abs(num);
                    DatabaseHelpers.AddTypedParameter(adapter.SelectCommand, StringTable.Ul(), DbType.Guid, guid);
                    DatabaseHelpers.AddTypedParameter(adapter.SelectCommand, StringTable.yN(), DbType.DateTime, dateTime.Date);
                    DatabaseHelpers.AddTypedParameter(adapter.SelectCommand, StringTable.uW(), DbType.String, DatabaseHelpers.ToDbValue(code));
                    DatabaseHelpers.AddTypedParameter(adapter.SelectCommand, StringTable.Ctf(), DbType.String, DatabaseHelpers.ToDbValue(reference));
                    DatabaseHelpers.AddTypedParameter(adapter.SelectCommand, StringTable.Ctd(), DbType.Currency, decimal.MinusOne * absolute);
                    DatabaseHelpers.AddTypedParameter(adapter.SelectCommand, StringTable.CtE(), DbType.Currency, absolute);
                    adapter.Fill(result);
                    this.NormalizeAmounts(result);
                }
            }
            catch (Exception exception)
            {
                throw new Exception(StringTable.CtG(), exception);
            }
            return result;
        }


        /// <summary>
        /// Loads matching rows for one guid and day through a query assembled from twelve
        /// StringTable fragments in a fixed order. Only a negative amount bound is sent, not a
        /// band.
        /// </summary>
        public P LoadReversals(decimal num, DateTime dateTime, Guid guid)
        {
            // The fragments form one SQL text, so their order must stay as written; moving or
            // dropping one changes the statement.
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.Ctg());
            builder.Append(StringTable.CtH());
            builder.Append(StringTable.CRG());
            builder.Append(StringTable.CRb());
            builder.Append(StringTable.Cth());
            builder.Append(StringTable.CtI());
            builder.Append(StringTable.Cti());
            builder.Append(StringTable.CtJ());
            builder.Append(StringTable.Ctj());
            builder.Append(StringTable.CtK());
            builder.Append(StringTable.Ctk());
            builder.Append(StringTable.CtL());
            P result = new P();
            try
            {
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    // Only the negated absolute value is bound: num = 75 and num = -75 both send
                    // -75.
                    DatabaseHelpers.AddTypedParameter(command, StringTable.Vf(), DbType.Currency, decimal.MinusOne * Math.Abs(num));
                    DatabaseHelpers.AddTypedParameter(command, StringTable.Ul(), DbType.Guid, guid);
                    DatabaseHelpers.AddTypedParameter(command, StringTable.VF(), DbType.DateTime, dateTime.Date);
                    // The adapter is created after the parameters are bound and reuses the same
                    // command, so it sends exactly the text and values set above.
                    IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(this.connection);
                    adapter.TableMappings.Add(StringTable.ui(), StringTable.tM());
                    adapter.SelectCommand = command;
                    adapter.Fill(result);
                    this.NormalizeAmounts(result);
                }
            }
            catch (Exception exception)
            {
                throw new Exception(StringTable.Ctl(), exception);
            }
            return result;
        }

        /// <summary>
        /// Builds the same twelve-fragment query as LoadReversals with CtM inserted just before the
        /// final CtL fragment. It also binds str under the Ctf() name through ToDbValue and reports
        /// failures with the Ctm() message.
        /// </summary>
        public P LoadReversalsByReference(decimal num, DateTime dateTime, Guid guid, string str)
        {
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.Ctg());
            builder.Append(StringTable.CtH());
            builder.Append(StringTable.CRG());
            builder.Append(StringTable.CRb());
            builder.Append(StringTable.Cth());
            builder.Append(StringTable.CtI());
            builder.Append(StringTable.Cti());
            builder.Append(StringTable.CtJ());
            builder.Append(StringTable.Ctj());
            builder.Append(StringTable.CtK());
            builder.Append(StringTable.Ctk());
            builder.Append(StringTable.CtM());
            builder.Append(StringTable.CtL());
            P result = new P();
            try
            {
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    DatabaseHelpers.AddTypedParameter(command, StringTable.Vf(), DbType.Currency, decimal.MinusOne * Math.Abs(num));
                    DatabaseHelpers.AddTypedParameter(command, StringTable.Ul(), DbType.Guid, guid);
                    DatabaseHelpers.AddTypedParameter(command, StringTable.VF(), DbType.DateTime, dateTime.Date);
                    DatabaseHelpers.AddTypedParameter(command, StringTable.Ctf(), DbType.String, DatabaseHelpers.ToDbValue(str));
                    IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(this.connection);
                    adapter.TableMappings.Add(StringTable.ui(), StringTable.tM());
                    adapter.SelectCommand = command;
                    adapter.Fill(result);
                    this.NormalizeAmounts(result);
                }
            }
            catch (Exception exception)
            {
                throw new Exception(StringTable.Ctm(), exception);
            }
            return result;

        }


        /// <summary>
        /// Walks every row of dataSet.A and replaces C by its absolute value wherever o() returns
        /// false, so -120.50 becomes 120.50. Rows for which o() returns true keep their sign.
        /// </summary>
        private void NormalizeAmounts(P dataSet)
        {
            foreach (P.LedgerRow row in dataSet.A)
            {
                if (!row.o())
                {
                    row.C = Math.Abs(row.C);
                }
            }
            // Accepting changes after the loop keeps the rewritten amounts from being left as
            // pending edits on the table.
            dataSet.A.AcceptChanges();
        }




        /// <summary>
        /// Returns column 0 of each row as text, skipping null and DBNull values, so no rows gives
        /// an empty list, never null. The num argument is a string and is bound unchanged under the
        /// Uz() name.
        /// </summary>
        public IEnumerable<string> ListValues(string num)
        {
            List<string> list = new List<string>();
            string cmdText = StringTable.CtN();
            IDataReader reader = null;
            try
            {
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = cmdText;
                    DatabaseHelpers.AddParameter(command, StringTable.Uz(), num);
                    // The reader is kept in the outer variable so the catch block below can still
                    // reach it after a failure.
                    using (reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            object value = reader.GetValue(0);
                            if ((value != null) && (value != DBNull.Value))
                            {
                                list.Add(value.ToString());
                            }
                        }
                    }
                }
                // Returned from inside the try, after both using blocks have disposed the reader
                // and the command.
                return list;
            }
            catch (Exception exception)
            {
                if ((reader != null) && reader.IsClosed)
                {
                    reader.Close();
                }
                // This method wraps failures in DataMappingException, unlike the finders above,
                // which throw plain Exception.
                throw new DataMappingException(StringTable.Ctn(), exception);
            }
        }



        /// <summary>
        /// Fills a new r with the CtO query result for guid, bound under the LocalText649() name
        /// and mapped onto the aSz() table, then returns it from inside the using block.
        /// </summary>
        public r GetSummary(Guid guid)
        {
            string cmdText = StringTable.CtO();
            try
            {
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = cmdText;
                    DatabaseHelpers.AddParameter(command, StringTable.LocalText649(), guid);
                    r val = new r();
                    IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(this.connection);
                    adapter.TableMappings.Add(StringTable.ui(), StringTable.aSz());
                    adapter.SelectCommand = command;
                    adapter.Fill(val);
                    return val;
                }
            }
            catch (Exception exception)
            {
                throw new DataMappingException(StringTable.Cto(), exception);
            }
        }



        /// <summary>
        /// Same pattern as GetSummary, with the CtP query filling a new o through a mapping onto
        /// the tl() table.
        /// </summary>
        public o GetDetail(Guid guid)
        {
            string cmdText = StringTable.CtP();
            try
            {
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = cmdText;
                    DatabaseHelpers.AddParameter(command, StringTable.LocalText649(), guid);
                    o detail = new o();
                    IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(this.connection);
                    adapter.TableMappings.Add(StringTable.ui(), StringTable.tl());
                    adapter.SelectCommand = command;
                    adapter.Fill(detail);
                    return detail;
                }
            }
            catch (Exception exception)
            {
                throw new DataMappingException(StringTable.Ctp(), exception);
            }
        }



        /// <summary>
        /// Runs a query from three fragments and reads only the first row. Column 2 is a boolean
        /// that decides which id is returned: column 1 when it is true, column 0 when it is false.
        /// </summary>
        public Guid GetCurrentOwnerId(Guid guid)
        {
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.CtQ());
            builder.Append(StringTable.CRX());
            builder.Append(StringTable.bdQ());
            try
            {
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    DatabaseHelpers.AddParameter(command, StringTable.LocalText649(), guid);
                    command.ExecuteScalar();
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            // With the flag true and column 1 null, nothing is returned here and
                            // control falls through to the throw below, as it also does when no
                            // row comes back.
                            if (reader.GetBoolean(2))
                            {
                                if (!reader.IsDBNull(1))
                                {
                                    return reader.GetGuid(1);
                                }
                            }
                            else
                            {
                                // Column 0 is read without a DBNull check, so a null there makes
                                // GetGuid throw, and that error is wrapped like any other.
                                return reader.GetGuid(0);
                            }
                        }
                    }
                    // This ArgumentException is raised inside the try, so the catch below rewraps
                    // it and callers only ever see DataMappingException.
                    throw new ArgumentException(StringTable.Ctq());
                }
            }
            catch (Exception exception)
            {
                throw new DataMappingException(StringTable.CtR(), exception);
            }
        }

        /// <summary>
        /// Reads ledger entries and paid amounts under one transaction, so both reads share one
        /// connection session. It then subtracts each paid amount from the entry with the same Id
        /// and drops entries that fall below num.
        /// </summary>
        public IList<LedgerEntry> GetLedgerEntries(string str, decimal num, DateTime dateTime, Guid guid)
        {
            Dictionary<Guid, decimal> dictionary;
            IDbTransaction transaction = null;
            List<LedgerEntry> list = null;
            try
            {
                // BeginTransaction requires an open connection; if it fails, transaction stays
                // null and the catch below skips the rollback.
                transaction = this.connection.BeginTransaction(IsolationLevel.ReadCommitted);
                list = LoadLedgerEntries(str, num, dateTime, guid, transaction);
                dictionary = LoadPaidAmounts(guid, transaction);
                // Both reads are done before the commit, so the in-memory work below starts only
                // when both succeeded.
                transaction.Commit();
            }
            catch (Exception exception)
            {
                // Rollback runs only when BeginTransaction succeeded, then the original failure is
                // wrapped.
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                throw new DataMappingException(StringTable.Ctr(), exception);
            }
            // Walking from the last index down lets RemoveAt drop items without shifting indexes
            // that are still to be visited.
            for (int i = list.Count - 1; i >= 0; i--)
            {
                if (dictionary.ContainsKey(list[i].Id))
                {
                    LedgerEntry entry = list[i];
                    entry.Amount = entry.Amount - dictionary[list[i].Id];
                }


                // num is both a query parameter and the cut-off here: with num = 500, an Amount of
                // 499 is removed and an Amount of exactly 500 stays.
                if (list[i].Amount < num)
                {
                    list.RemoveAt(i);
                }
            }
            return list;
        }

        /// <summary>
        /// Runs a four-fragment query with guid, str, dec and dateTime bound as typed parameters,
        /// and maps each row into a LedgerEntry by column name. Unlike LoadTransactions, dateTime
        /// is bound with its time of day. The LocalText691 and LocalText692 fragments are shared
        /// with GetStatement's query.
        /// </summary>
        private List<LedgerEntry> LoadLedgerEntries(string str, decimal dec, DateTime dateTime, Guid guid, IDbTransaction transaction)
        {

            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.CtS());
            builder.Append(StringTable.LocalText691());
            builder.Append(StringTable.LocalText692());
            builder.Append(StringTable.Cts());
            List<LedgerEntry> list = new List<LedgerEntry>();
            try
            {
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    command.Transaction = transaction;
                    DatabaseHelpers.AddTypedParameter(command, StringTable.LocalText649(), DbType.Guid, guid);
                    DatabaseHelpers.AddTypedParameter(command, StringTable.acy(), DbType.String, str);
                    DatabaseHelpers.AddTypedParameter(command, StringTable.afw(), DbType.Currency, dec);
                    DatabaseHelpers.AddTypedParameter(command, StringTable.afW(), DbType.DateTime, dateTime);
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            LedgerEntry item = new LedgerEntry();
                            // Stays Guid.Empty when the bank id column is missing or null, and is
                            // passed to ComposeBankName that way.
                            Guid bankId = Guid.Empty;
                            // The three name parts start as ao() text and change only when their
                            // column holds a non-null value.
                            string daDataName = StringTable.ao();
                            string daDataCity = StringTable.ao();
                            string daDataFullAdress = StringTable.ao();
                            for (int i = 0; i < reader.FieldCount; i++)
                            {
                                // DBNull columns are skipped, so the matching LedgerEntry property
                                // keeps its default. Columns whose names match none of the
                                // branches are ignored.
                                if (!reader.IsDBNull(i))
                                {
                                    string name = reader.GetName(i);
                                    if (name == StringTable.LocalText696())
                                    {
                                        item.Id = reader.GetGuid(i);
                                    }
                                    else if (name == StringTable.Byv())
                                    {
                                        item.Title = reader.GetString(i);
                                    }
                                    else if (name == StringTable.Byu())
                                    {
                                        item.Description = reader.GetString(i);
                                    }
                                    else if (name == StringTable.LocalText699())
                                    {
                                        item.Amount = reader.GetDecimal(i);
                                    }
                                    else if (name == StringTable.aFY())
                                    {
                                        item.Date = reader.GetDateTime(i);
                                    }
                                    else if (name == StringTable.LocalText698())
                                    {
                                        item.OwnerId = reader.GetGuid(i);
                                    }
                                    else if (name == StringTable.LocalText704())
                                    {
                                        daDataName = reader.GetString(i);
                                    }
                                    else if (name == StringTable.LocalText705())
                                    {
                                        daDataCity = reader.GetString(i);
                                    }
                                    else if (name == StringTable.LocalText706())
                                    {
                                        daDataFullAdress = reader.GetString(i);
                                    }
                                    else if (name == StringTable.LocalText707())
                                    {
                                        bankId = reader.GetGuid(i);
                                    }
                                }
                            }
                            // Note is built from the bank parts, so it becomes the joined form
                            // only for rows whose bank id equals specialBankId.
                            item.Note = this.ComposeBankName(bankId, daDataName, daDataCity, daDataFullAdress);
                            list.Add(item);
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                throw new DataMappingException(StringTable.Ctr(), exception);
            }
            return list;
        }


        /// <summary>
        /// For specialBankId, returns the trimmed name, city and address, each present part added
        /// after a d() separator and empty or null parts skipped. For example, name " X " and city
        /// "Y" with no address give "X" + d() + "Y". Any other id returns name untouched, which can
        /// be null when the caller started with null.
        /// </summary>
        private string ComposeBankName(Guid guid, string name, string city, string address)
        {
            if (guid == this.specialBankId)
            {
                string result = StringTable.ao();
                if (!string.IsNullOrEmpty(name))
                {
                    result = name.Trim();
                }
                if (!string.IsNullOrEmpty(city))
                {
                    result = result + StringTable.d() + city.Trim();
                }
                if (!string.IsNullOrEmpty(address))
                {
                    result = result + StringTable.d() + address.Trim();
                }
                // The final Trim only removes whitespace at either end of the joined text, not
                // separators.
                result = result.Trim();
                return result;

            }
            return name;
        }

        /// <summary>
        /// Runs a five-fragment query in the caller's transaction and maps the LocalText696()
        /// column to the bIU() amount for each row. Both casts throw on DBNull, and Dictionary.Add
        /// throws on a repeated id, so the query must return one non-null row per id; either error
        /// is wrapped with the Ctv() message.
        /// </summary>
        private Dictionary<Guid, decimal> LoadPaidAmounts(Guid guid, IDbTransaction transaction)
        {
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.CtT());
            builder.Append(StringTable.Ctt());
            builder.Append(StringTable.CtU());
            builder.Append(StringTable.Ctu());
            builder.Append(StringTable.CtV());
            Dictionary<Guid, decimal> dictionary = new Dictionary<Guid, decimal>();
            try
            {
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    command.Transaction = transaction;
                    DatabaseHelpers.AddTypedParameter(command, StringTable.LocalText649(), DbType.Guid, guid);
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Guid key = (Guid)reader[StringTable.LocalText696()];
                            decimal amount = (decimal)reader[StringTable.bIU()];
                            dictionary.Add(key, amount);
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                throw new DataMappingException(StringTable.Ctv(), exception);
            }
            return dictionary;
        }




        /// <summary>
        /// Returns null when the query finds no row. Otherwise it reads the first row into a new O,
        /// adds the rank from CountRank, and attaches operations sorted by date, each carrying a
        /// running total.
        /// </summary>
        public O GetStatement(Guid guid)
        {

            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.CtW());
            builder.Append(StringTable.Ctw());
            builder.Append(StringTable.LocalText691());
            builder.Append(StringTable.LocalText692());
            builder.Append(StringTable.CtX());
            O bankAccount = null;
            // Stays 0 when the column is missing or null, and that 0 is passed to CountRank.
            int daysWithoutOperations = 0;
            try
            {
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    DatabaseHelpers.AddTypedParameter(command, StringTable.aFO(), DbType.Guid, guid);
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            string daDataName = null;
                            string daDataCity = null;
                            string daDataAddress = null;
                            Guid bankId = new Guid();
                            bankAccount = new O();
                            for (int i = 0; i < reader.FieldCount; i++)
                            {
                                if (!reader.IsDBNull(i))
                                {
                                    string name = reader.GetName(i);
                                    if (name == StringTable.aFY())
                                    {
                                        bankAccount.A(reader.GetDateTime(i));
                                    }
                                    else if (name == StringTable.LocalText699())
                                    {
                                        bankAccount.A(reader.GetDecimal(i));
                                    }
                                    else if (name == StringTable.Byv())
                                    {
                                        bankAccount.a(reader.GetString(i));
                                    }
                                    else if (name == StringTable.Byu())
                                    {
                                        bankAccount.B(reader.GetString(i));
                                    }
                                    else if (name == StringTable.CachedString708())
                                    {
                                        // Convert.ToInt32 accepts whatever numeric type the column
                                        // returns, so the result is not tied to one SQL integer
                                        // type.
                                        daysWithoutOperations = System.Convert.ToInt32(reader.GetValue(i));
                                    }
                                    else if (name == StringTable.LocalText704())
                                    {
                                        daDataName = reader.GetString(i);
                                    }
                                    else if (name == StringTable.LocalText705())
                                    {
                                        daDataCity = reader.GetString(i);
                                    }
                                    else if (name == StringTable.LocalText706())
                                    {
                                        daDataAddress = reader.GetString(i);
                                    }
                                    else if (name == StringTable.LocalText707())
                                    {
                                        bankId = reader.GetGuid(i);
                                    }
                                }
                            }
                            // The bank parts start as null here, so a non-matching bank id with no
                            // name column passes null on.
                            bankAccount.A(this.ComposeBankName(bankId, daDataName, daDataCity, daDataAddress));
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                throw new DataMappingException(StringTable.Ctx(), exception);
            }
            // CountRank and LoadOperations run outside the try, so their own DataMappingExceptions
            // reach the caller unwrapped.
            if (bankAccount != null)
            {
                bankAccount.A(this.CountRank(guid, daysWithoutOperations));
            }

            if (bankAccount != null)
            {
                List<Transaction3> oparations = this.LoadOperations(guid);
                if (oparations != null)
                {
                    // OrderBy is a stable sort, so operations on the same date keep the order the
                    // query returned them in.
                    oparations = oparations.OrderBy(o => o.GetDate()).ToList();
                    // The running total starts from the value returned by bankAccount.b().
                    decimal totalRest = bankAccount.b();
                    foreach (Transaction3 oparation in oparations)
                    {
                        // Each amount is subtracted before being stored: starting at 1000 with
                        // amounts 200 then 300 gives totals 800 and 500.
                        totalRest -= oparation.GetAmount();
                        oparation.SetTotal(totalRest);
                    }
                    bankAccount.A(oparations);
                }
            }

            return bankAccount;
        }

        /// <summary>
        /// Counts rows of a four-fragment query, with days bound as Int32, up to and including the
        /// first row whose column 0 equals guid. If that row comes third, the result is 3; if guid
        /// never appears, the result is the total row count.
        /// </summary>
        private int CountRank(Guid guid, int days)
        {
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.CtY());
            builder.Append(StringTable.CRb());
            builder.Append(StringTable.Cty());
            builder.Append(StringTable.CtZ());
            try
            {
                int num = 0;
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    DatabaseHelpers.AddTypedParameter(command, StringTable.yQ(), DbType.Int32, days);
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        Guid empty = Guid.Empty;
                        // Reading a row happens before the guid test, so the row that matches is
                        // counted and then the loop stops.
                        while (reader.Read() && (empty != guid))
                        {
                            empty = reader.GetGuid(0);
                            num++;
                        }
                    }
                }
                return num;
            }
            catch (Exception exception)
            {
                throw new DataMappingException(StringTable.Ctz(), exception);
            }
        }


        /// <summary>
        /// Runs a two-fragment query for guid and builds one Transaction3 per row from only two
        /// columns. bIU() sets the amount and bIu() sets the date, and every other column is
        /// skipped.
        /// </summary>
        private List<Transaction3> LoadOperations(Guid guid)
        {
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.CUA());
            builder.Append(StringTable.CUa());
            List<Transaction3> list = new List<Transaction3>();
            try
            {
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    DatabaseHelpers.AddTypedParameter(command, StringTable.aFO(), DbType.Guid, guid);
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Transaction3 item = new Transaction3();
                            for (int i = 0; i < reader.FieldCount; i++)
                            {
                                if (!reader.IsDBNull(i))
                                {
                                    string name = reader.GetName(i);
                                    // Non-amount columns take the inner branch, where only the
                                    // bIu() column sets the date and the rest hit continue. The
                                    // amount column falls through to SetAmount.
                                    if (name != StringTable.bIU())
                                    {
                                        if (name != StringTable.bIu())
                                        {
                                            continue;
                                        }
                                        item.SetDate(reader.GetDateTime(i));
                                        continue;
                                    }
                                    item.SetAmount(reader.GetDecimal(i));
                                }
                            }
                            // Each row is added even when both columns were null, so an item can
                            // keep its default date and amount.
                            list.Add(item);
                        }
                    }
                }
                return list;
            }
            catch (Exception exception)
            {
                throw new DataMappingException(StringTable.CUB(), exception);
            }
        }



        /// <summary>
        /// Runs the CUb statement with eight values taken from info, with B and C passed through
        /// ToDbValue. Leaving transaction null runs the command outside any transaction.
        /// </summary>
        public void InsertContact(p.LinkedRecordInfo info, IDbTransaction transaction = null)
        {
            string cmdText = StringTable.CUb();
            // The command is created before the try, so a CreateCommand failure is not wrapped in
            // DataMappingException.
            IDbCommand command = this.connection.CreateCommand();
            try
            {
                using (command)
                {
                    command.CommandText = cmdText;
                    command.Transaction = transaction;
                    DatabaseHelpers.AddTypedParameter(command, StringTable.wK(), DbType.Guid, info.A);
                    DatabaseHelpers.AddTypedParameter(command, StringTable.acy(), DbType.String, info.a);
                    DatabaseHelpers.AddTypedParameter(command, StringTable.acx(), DbType.String, info.b);
                    DatabaseHelpers.AddTypedParameter(command, StringTable.aDL(), DbType.String, DatabaseHelpers.ToDbValue(info.B));
                    DatabaseHelpers.AddTypedParameter(command, StringTable.aDl(), DbType.String, DatabaseHelpers.ToDbValue(info.C));
                    DatabaseHelpers.AddTypedParameter(command, StringTable.wo(), DbType.Guid, info.c);
                    DatabaseHelpers.AddTypedParameter(command, StringTable.CUC(), DbType.String, info.D);
                    DatabaseHelpers.AddTypedParameter(command, StringTable.CFo(), DbType.Boolean, info.d);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception exception)
            {
                throw new DataMappingException(StringTable.CUc(), exception);
            }
        }

        /// <summary>
        /// Runs the CUD statement with a fresh Guid.NewGuid() and the local DateTime.Now, so two
        /// calls with identical input still bind different ids and times. Fixed StringTable values
        /// fill three of the parameters.
        /// </summary>
        public void InsertHistory(Guid recordId, Guid linkedId, p.LinkedRecordInfo info, IDbTransaction transaction = null)
        {
            string cmdText = StringTable.CUD();
            try
            {
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = cmdText;
                    command.Transaction = transaction;
                    DatabaseHelpers.AddTypedParameter(command, StringTable.aQX(), DbType.Guid, Guid.NewGuid());
                    DatabaseHelpers.AddTypedParameter(command, StringTable.CUd(), DbType.DateTime, DateTime.Now);
                    DatabaseHelpers.AddTypedParameter(command, StringTable.aqD(), DbType.String, StringTable.CUE());
                    DatabaseHelpers.AddTypedParameter(command, StringTable.apE(), DbType.Guid, DatabaseHelpers.ToDbValue(linkedId));
                    DatabaseHelpers.AddTypedParameter(command, StringTable.LocalText649(), DbType.Guid, recordId);
                    // BuildHistoryText is called inside the try, so a formatting failure there is
                    // wrapped with the CUf() message too.
                    DatabaseHelpers.AddTypedParameter(command, StringTable.aCA(), DbType.String, this.BuildHistoryText(info));
                    DatabaseHelpers.AddTypedParameter(command, StringTable.aqg(), DbType.String, StringTable.avC());
                    DatabaseHelpers.AddTypedParameter(command, StringTable.CUe(), DbType.Guid, info.A);
                    DatabaseHelpers.AddTypedParameter(command, StringTable.CUF(), DbType.String, StringTable.tg());
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception exception)
            {
                throw new DataMappingException(StringTable.CUf(), exception);
            }
        }

        /// <summary>
        /// Formats the CUG() and CUg() templates with the same text, then appends the CUH() line
        /// for a and the CUh() line for D only when each is not null or empty.
        /// </summary>
        private string BuildHistoryText(p.LinkedRecordInfo info)
        {
            StringBuilder builder = new StringBuilder();
            if (info.c == this.specialBankId)
            {
                // Unlike ComposeBankName, the parts are joined with both separators even when B or
                // C is empty, and only whitespace is trimmed from the ends. Null parts become
                // empty text in the concatenation.
                string str = (info.b + StringTable.d() + info.B + StringTable.d() + info.C).Trim();
                builder.AppendFormat(StringTable.CUG(), str);
                builder.AppendFormat(StringTable.CUg(), str);
            }
            else
            {
                // For any other bank id, only info.b is used, without trimming.
                builder.AppendFormat(StringTable.CUG(), info.b);
                builder.AppendFormat(StringTable.CUg(), info.b);
            }
            if (!string.IsNullOrEmpty(info.a))
            {
                builder.AppendFormat(StringTable.CUH(), info.a);
            }
            if (!string.IsNullOrEmpty(info.D))
            {
                builder.AppendFormat(StringTable.CUh(), info.D);
            }
            return builder.ToString();
        }
    }
}
