/*
 * Reads bank-account data through a caller-supplied IDbConnection and exposes it through an
 * explicit IRecordStore implementation. Each query is built from string-table fragments with Guid
 * parameters. Reader rows are mapped by comparing column names, skipping DB nulls, so a missing or
 * null column leaves the target field unset. Both loaders can add a second, parent row built from
 * other columns of the same reader row, and they call AcceptChanges after the loop. Every failure,
 * including one from opening the reader, is rethrown as ApplicationException with the original as
 * the inner exception.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using System.Text.RegularExpressions;
using App.DocumentScanning;
using App.Resources;
using CreditorRegistry;

namespace App.DebtorData2
{
    class BankAccountRepository : App.Audit.IRecordStore
    {
        /// <summary>
        /// Nothing in this class opens or closes the connection, so it must already be open when a
        /// query method runs.
        /// </summary>
        private IDbConnection _connection = null;

        public BankAccountRepository(IDbConnection connection)
        {
            this._connection = connection;
        }

        /// <summary>
        /// For each reader row, a new row is created with aD() and filled. It is added only if
        /// a_eSbd.A.A(newRow.A) returns null, so a repeat of an existing id is dropped.
        /// </summary>
        public void LoadAccounts(Guid a_id, BankContactCollection a_eSbd)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.EKd());
            sql.Append(StringTable.EKE());
            sql.Append(StringTable.EKe());
            sql.Append(StringTable.EKF());
            sql.Append(StringTable.EKf());
            sql.Append(StringTable.cez());
            sql.Append(StringTable.EKG());
            sql.Append(StringTable.EKg());
            sql.Append(StringTable.EKH());
            sql.Append(StringTable.EKh());
            sql.Append(StringTable.EKI());

            IDbCommand cmd = this._connection.CreateCommand();
            cmd.CommandText = sql.ToString();
            // This parameter name is also used by GetAccountValues; LoadLinkedAccounts binds a
            // different one.
            DatabaseHelpers.AddTypedParameter(cmd, StringTable.vf(), DbType.Guid, a_id);

            try
            {
                using (cmd)
                using (IDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        BankContactCollection.ContactRow newRow = a_eSbd.A.aD();
                        fillBankAccountObject(reader, newRow);

                        if (a_eSbd.A.A(newRow.A) == null)
                        {
                            a_eSbd.A.A(newRow);
                        }

                        // The parent row takes its A from the same column that fills the child's
                        // aA. It is built only when ba() is false and the lookup by aA returns
                        // null, so several accounts sharing one parent add it once.
                        if ((!newRow.ba()) &&
                            (a_eSbd.A.A(newRow.aA) == null))
                        {
                            BankContactCollection.ContactRow parent = a_eSbd.A.aD();
                            fillParentBankAccount(reader, parent);

                            a_eSbd.A.A(parent);
                        }
                    }
                }

                // Runs only after the reader loop succeeds, and marks every added row Unchanged.
                // If an exception occurs first, rows added so far stay in the Added state.
                a_eSbd.AcceptChanges();
            }
            catch (System.Exception ex)
            {
                throw new ApplicationException("Ошибка получения данных об Account.", ex);
            }
        }

        /// <summary>
        /// The SQL shares its first four fragments with LoadAccounts and then uses its own filter,
        /// with a different parameter name. For each reader row, the lookup is by a_id rather than
        /// by a value from the reader. A new row is filled from the reader only when that lookup
        /// returns null. Otherwise the existing row is kept, and only the parent check runs against
        /// its aA.
        /// </summary>
        public void LoadLinkedAccounts(Guid a_id, BankContactCollection a_eSbd)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.EKd());
            sql.Append(StringTable.EKE());
            sql.Append(StringTable.EKe());
            sql.Append(StringTable.EKF());
            sql.Append(StringTable.EKi());
            sql.Append(StringTable.EKI());
            sql.Append(StringTable.EKJ());

            IDbCommand cmd = this._connection.CreateCommand();
            cmd.CommandText = sql.ToString();
            DatabaseHelpers.AddTypedParameter(cmd, StringTable.wK(), DbType.Guid, a_id);

            try
            {
                using (cmd)
                using (IDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        BankContactCollection.ContactRow newRow = a_eSbd.A.A(a_id);

                        if (newRow == null)
                        {
                            newRow = a_eSbd.A.aD();
                            fillBankAccountObject(reader, newRow);

                            a_eSbd.A.A(newRow);
                        }

                        if ((!newRow.ba()) &&
                            (a_eSbd.A.A(newRow.aA) == null))
                        {
                            BankContactCollection.ContactRow parent = a_eSbd.A.aD();
                            fillParentBankAccount(reader, parent);

                            a_eSbd.A.A(parent);
                        }
                    }
                }

                a_eSbd.AcceptChanges();
            }
            catch (System.Exception ex)
            {
                throw new ApplicationException(StringTable.EKj(), ex);
            }
        }

        /// <summary>
        /// Column names are compared with ordinary case-sensitive string equality, and columns not
        /// listed are ignored. The BIC and SWIFT values are stored only after they pass the
        /// validators.
        /// </summary>
        private void fillBankAccountObject(
            IDataReader reader, BankContactCollection.ContactRow a_newRow)
        {
            int fc = reader.FieldCount;
            for (int i = 0; i < fc; i++)
            {
                if (reader.IsDBNull(i))
                {
                    continue;
                }

                String fieldName = reader.GetName(i);

                if (fieldName == StringTable.LocalText698())
                {
                    a_newRow.A = reader.GetGuid(i);
                }
                else if (fieldName == StringTable.Dzq())
                {
                    a_newRow.i = reader.GetString(i);
                }
                else if (fieldName == StringTable.EKK())
                {
                    a_newRow.N = reader.GetString(i);
                }
                else if (fieldName == StringTable.bMv())
                {
                    a_newRow.B = validateBIC(reader.GetString(i));
                }
                else if (fieldName == StringTable.bMw())
                {
                    a_newRow.b = reader.GetString(i);
                }
                else if (fieldName == StringTable.EKk())
                {
                    a_newRow.C = validateSWIFT(reader.GetString(i));
                }
                else if (fieldName == StringTable.DGj())
                {
                    a_newRow.aA = reader.GetGuid(i);
                }
                else if (fieldName == StringTable.LocalText707())
                {
                    a_newRow.a = reader.GetGuid(i);
                }
            } // for (int i = 0; i < fc; i++)
        }

        /// <summary>
        /// Reads the same fields from a second set of column names. The shared DGj column here
        /// fills A, whereas in the child row it fills aA.
        /// </summary>
        private void fillParentBankAccount(
          IDataReader reader, BankContactCollection.ContactRow a_newRow)
        {
            int fc = reader.FieldCount;
            for (int i = 0; i < fc; i++)
            {
                if (reader.IsDBNull(i))
                {
                    continue;
                }

                String fieldName = reader.GetName(i);

                if (fieldName == StringTable.EKL())
                {
                    a_newRow.i = reader.GetString(i);
                }
                else if (fieldName == StringTable.EKl())
                {
                    a_newRow.N = reader.GetString(i);
                }
                else if (fieldName == StringTable.EKM())
                {
                    a_newRow.B = validateBIC(reader.GetString(i));
                }
                else if (fieldName == StringTable.EKm())
                {
                    a_newRow.b = reader.GetString(i);
                }
                else if (fieldName == StringTable.EKN())
                {
                    a_newRow.C = validateSWIFT(reader.GetString(i));
                }
                else if (fieldName == StringTable.DGj())
                {
                    a_newRow.A = reader.GetGuid(i);
                }
                else if (fieldName == StringTable.EKn())
                {
                    a_newRow.a = reader.GetGuid(i);
                }
            } // for (int i = 0; i < fc; i++)
        }

        /// <summary>
        /// A null value is returned as null, a value the pattern does not match becomes an empty
        /// string, and a matching value is returned unchanged. Regex.IsMatch succeeds on a match
        /// anywhere in the value unless the pattern itself is anchored.
        /// </summary>
        private string validateBIC(String a_value)
        {
            if ((a_value != null) &&
                (!Regex.IsMatch(a_value, StringTable.EKO())))
            {
                return string.Empty;
            }

            return a_value;
        }

        /// <summary>
        /// Same rule as validateBIC, applied with the SWIFT pattern.
        /// </summary>
        private string validateSWIFT(String a_value)
        {
            if ((a_value != null) &&
                (!Regex.IsMatch(a_value, StringTable.EKo())))
            {
                return string.Empty;
            }

            return a_value;
        }

        /// <summary>
        /// Only the first reader row is read, and Guid.Empty is returned when there are no rows.
        /// For example: first column X, second column Y, flag true gives Y; the same row with the
        /// flag false gives X; and the flag true with the second column null gives X.
        /// </summary>
        public Guid GetPrimaryAccountId(Guid a_id)
        {

            StringBuilder sql = new StringBuilder();

            sql.Append(StringTable.EKP());
            sql.Append(StringTable.CRX());
            sql.Append(StringTable.bdQ());

            IDbCommand cmd = this._connection.CreateCommand();
            cmd.CommandText = sql.ToString();

            DatabaseHelpers.AddTypedParameter(cmd, StringTable.LocalText649(), DbType.Guid, a_id);

            try
            {
                Guid companyBA = default(Guid);
                using (cmd)
                {
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            Guid? CompanyBA = null;
                            bool defaultPayments = false;

                            int fc = reader.FieldCount;
                            for (int i = 0; i < fc; i++)
                            {
                                if (reader.IsDBNull(i))
                                {
                                    continue;
                                }

                                String fieldName = reader.GetName(i);

                                if (fieldName == StringTable.CachedString742())
                                {
                                    companyBA = reader.GetGuid(i);
                                }
                                else if (fieldName == StringTable.bvD())
                                {
                                    CompanyBA = reader.GetGuid(i);
                                }
                                else if (fieldName == StringTable.PL())
                                {
                                    defaultPayments = reader.GetBoolean(i);
                                }
                            } // for (int i = 0; i < fc; i++)

                            if (defaultPayments && CompanyBA != null)
                            {
                                companyBA = (Guid)CompanyBA;
                            }
                        }
                    }
                }
                return companyBA;
            }
            catch (System.Exception ex)
            {
                throw new ApplicationException("Ошибка получения информации о платежном счете подразделения.", ex);
            }
        }

        public Dictionary<Guid, int> GetAccountValues(Guid a_sbankaccountstatustid)
        {
            StringBuilder sql = new StringBuilder();

            sql.Append(StringTable.EKQ());
            sql.Append(StringTable.EKq());
            sql.Append(StringTable.EKR());
            sql.Append(StringTable.EKr());
            sql.Append(StringTable.EKS());

            IDbCommand cmd = this._connection.CreateCommand();
            cmd.CommandText = sql.ToString();

            DatabaseHelpers.AddTypedParameter(cmd, StringTable.vf(), DbType.Guid, a_sbankaccountstatustid);
            // The second parameter is always bound as the Int32 value 5.
            DatabaseHelpers.AddTypedParameter(cmd, StringTable.uu(), DbType.Int32, 5);

            Dictionary<Guid, int> statuses = new Dictionary<Guid, int>();
            try
            {
                using (IDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        Guid statuscode = default(Guid);
                        int statusvalue = 0;
                        int fc = reader.FieldCount;
                        for (int i = 0; i < fc; i++)
                        {
                            if (reader.IsDBNull(i))
                            {
                                continue;
                            }

                            String fieldName = reader.GetName(i);

                            if (fieldName == StringTable.cyx())
                            {
                                statuscode = reader.GetGuid(i);
                            }
                            else if (fieldName == StringTable.EKs())
                            {
                                // Convert.ToInt32 accepts any numeric provider type. A value out
                                // of Int32 range throws, and that exception is wrapped below.
                                statusvalue = Convert.ToInt32(reader.GetValue(i));
                            }
                        } // for (int i = 0; i < fc; i++)

                        // If a status code repeats, the first value read is kept. A row with a
                        // null code column is keyed under Guid.Empty.
                        if (!statuses.ContainsKey(statuscode))
                        {
                            statuses.Add(statuscode, statusvalue);
                        }
                    }
                }
                return statuses;
            }
            catch (System.Exception ex)
            {
                throw new ApplicationException("Ошибка получения статусов расчетного счета.", ex);
            }
        }

        /// <summary>
        /// The explicit interface members forward directly: Resolve to GetPrimaryAccountId, Save to
        /// LoadAccounts, LoadMap to GetAccountValues, and Update to LoadLinkedAccounts.
        /// </summary>
        Guid App.Audit.IRecordStore.Resolve(Guid id)
        {
            return GetPrimaryAccountId(id);
        }

        void App.Audit.IRecordStore.Save(Guid id, BankContactCollection data)
        {
            LoadAccounts(id, data);
        }

        Dictionary<Guid, int> App.Audit.IRecordStore.LoadMap(Guid id)
        {
            return GetAccountValues(id);
        }

        void App.Audit.IRecordStore.Update(Guid id, BankContactCollection data)
        {
            LoadLinkedAccounts(id, data);
        }
    }
}
