/*
 * Loads bank contacts for debtor accounts into a ContactDS, reads the procedure type of a manager
 * procedure, and counts cash transactions per debtor account. Every method builds SQL text, binds
 * Guid or Int32 parameters through Common.AddTypedParameter and runs it on the one connection
 * passed to the constructor. Every failure is wrapped in an ApplicationException. The two bank
 * loaders share the column mappers FillDBContactRow and FillMainBankContactRow, so one result row
 * can give both a bank contact and its main bank contact. The loaders end with AcceptChanges, so
 * the rows they add are not pending inserts.
 */
using System;
using System.Data;
using System.Text;
using OBVEVO.Data;
using GARTARO.Data.CS;
using GARTARO.Data.CS.Debtor.DAO;

namespace DebtorAccountsData
{
    class DebtorAccountsTabDao : IDebtorAccountsTabDAO
    {
        /// <summary>
        /// Supplied by the caller. Commands are created on it here, but it is never opened or
        /// closed here, so it must already be open when a method runs.
        /// </summary>
        private IDbConnection _connection;

        public DebtorAccountsTabDao(IDbConnection conn)
        {
            this._connection = conn;
        }

        #region IDebtorAccountsTabDAO Members

        /// <summary>
        /// Adds every bank linked to any of the debtor's accounts to bankContactDS, plus each
        /// bank's main bank, without duplicating contacts that are already there.
        /// </summary>
        public void FillDebtorAccountBanks(Guid debtorId, ContactDS bankContactDS)
        {
            StringBuilder textCommand = new StringBuilder();
            textCommand.Append("SELECT C.contact_id, C.inn as bank_inn, C.ogrn as bank_ogrn, C.firstname as bank_bik, ");
            textCommand.Append("C.lastname as bank_name, C.middlename as bank_corr_account, C.main_bank_id, C.type_id, ");
            textCommand.Append("CM.inn as main_bank_inn, CM.ogrn as main_bank_ogrn, CM.firstname as main_bank_bik, ");
            textCommand.Append("CM.lastname as main_bank_name, CM.middlename as main_bank_corr_account, CM.type_id as main_bank_type_id ");
            
            textCommand.Append("FROM (Contact C ");
            textCommand.Append("INNER JOIN ");
            // The inner GROUP BY makes each account contact appear once, even when the debtor
            // holds several accounts at the same bank.
            textCommand.Append("(SELECT account_contact_id FROM DeptorAccount ");
            textCommand.Append("WHERE deptor_id = @deptor_id ");
            textCommand.Append("GROUP BY account_contact_id) DA ");
            textCommand.Append("ON DA.account_contact_id = C.contact_id) ");
            textCommand.Append("LEFT JOIN Contact CM ON CM.contact_id = C.main_bank_id ");
            
            IDbCommand command = _connection.CreateCommand();
            command.CommandText = textCommand.ToString();

            // The debtor id is passed as a typed parameter, not spliced into the SQL text.
            Common.AddTypedParameter(command, "@deptor_id", DbType.Guid, debtorId);

            try
            {
                using (command)
                using (IDataReader reader = command.ExecuteReader())
                    while (reader.Read())
                    {
                        ContactDS.ContactRow contactRow = bankContactDS.Contact.NewContactRow();
                        
                        FillDBContactRow(reader, contactRow);
                        // A new row is added only if its contact_id is not already in the table.
                        // Otherwise the filled row is dropped, so rows loaded earlier are kept as
                        // they were.
                        if (bankContactDS.Contact.FindBycontact_id(contactRow.contact_id) == null)
                            bankContactDS.Contact.AddContactRow(contactRow);

                        // The main bank row is built from the main_bank_* columns of the same
                        // result row. Two banks that share one main bank add that main bank once,
                        // because the second lookup finds it.
                        if (!contactRow.Ismain_bank_idNull() && bankContactDS.Contact.FindBycontact_id(contactRow.main_bank_id) == null)
                        {
                            ContactDS.ContactRow mainBankContactRow = bankContactDS.Contact.NewContactRow();
                            FillMainBankContactRow(reader, mainBankContactRow);
                            bankContactDS.Contact.AddContactRow(mainBankContactRow);
                        }
                    }

                // Marks all rows in the data set as Unchanged, so a later update of bankContactDS
                // does not try to insert these loaded rows.
                bankContactDS.AcceptChanges();
            }
            catch (Exception e)
            {
                // Any error, whether from SQL, a column cast or a duplicate key, comes out as an
                // ApplicationException with the original as its inner exception.
                throw new ApplicationException(
                    "Произошла ошибка при загрузке контрагентов банков, связанных со счетами должника.", e);
            }
        }

        /// <summary>
        /// Loads one contact by id, together with its main bank, into bankContactDS.
        /// </summary>
        public void FillDebtorAccountBanksByContactId(Guid contactId, ContactDS bankContactDS)
        {
            StringBuilder textCommand = new StringBuilder();
            textCommand.Append("SELECT C.contact_id, C.inn as bank_inn, C.ogrn as bank_ogrn, C.firstname as bank_bik, ");
            textCommand.Append("C.lastname as bank_name, C.middlename as bank_corr_account, C.main_bank_id, C.type_id, ");
            textCommand.Append("CM.inn as main_bank_inn, CM.ogrn as main_bank_ogrn, CM.firstname as main_bank_bik, ");
            textCommand.Append("CM.lastname as main_bank_name, CM.middlename as main_bank_corr_account, CM.type_id as main_bank_type_id ");
            
            textCommand.Append("FROM Contact C ");
            textCommand.Append("LEFT JOIN Contact CM ON CM.contact_id = C.main_bank_id ");
            textCommand.Append("WHERE C.contact_id = @contact_id");
            
            IDbCommand command = _connection.CreateCommand();
            command.CommandText = textCommand.ToString();

            Common.AddTypedParameter(command, "@contact_id", DbType.Guid, contactId);

            try
            {
                using (command)
                using (IDataReader reader = command.ExecuteReader())
                    while (reader.Read())
                    {
                        // If the contact is already in the table, the existing row is kept and the
                        // reader's values for it are not copied.
                        ContactDS.ContactRow contactRow = bankContactDS.Contact.FindBycontact_id(contactId);
                        if (contactRow == null)
                        {
                            contactRow = bankContactDS.Contact.NewContactRow();
                            FillDBContactRow(reader, contactRow);
                            bankContactDS.Contact.AddContactRow(contactRow);
                        }

                        // The check uses main_bank_id from whichever row was found or created, but
                        // the main bank's values always come from this result row.
                        if (!contactRow.Ismain_bank_idNull() && bankContactDS.Contact.FindBycontact_id(contactRow.main_bank_id) == null)
                        {
                            ContactDS.ContactRow mainBankContactRow = bankContactDS.Contact.NewContactRow();
                            FillMainBankContactRow(reader, mainBankContactRow);
                            bankContactDS.Contact.AddContactRow(mainBankContactRow);
                        }
                    }

                bankContactDS.AcceptChanges();
            }
            catch (Exception e)
            {
                throw new ApplicationException(
                    "Произошла ошибка при загрузке контрагентов банков, по идентификатору контрагента.", e);
            }
        }

        #endregion

        /// <summary>
        /// Copies columns by their SQL alias: bik goes to firstname, the name to lastname and the
        /// correspondent account to middlename. Columns that are DB null are skipped and keep the
        /// row's default, and columns with main_bank_* names are ignored.
        /// </summary>
        private void FillDBContactRow(IDataReader reader, ContactDS.ContactRow row)
        {
            for (int i = 0; i < reader.FieldCount; i++)
            {
                // Skipping nulls keeps GetString and GetGuid from throwing on DBNull values.
                if (!reader.IsDBNull(i))
                {
                    switch (reader.GetName(i))
                    {
                        case "contact_id":
                            row.contact_id = reader.GetGuid(i);
                            break;
                        case "bank_inn":
                            row.inn = reader.GetString(i);
                            break;
                        case "bank_ogrn":
                            row.ogrn = reader.GetString(i);
                            break;
                        case "bank_bik":
                            // A BIK with no run of nine digits is stored as an empty string.
                            row.firstname = ReturnValueNullStringConverter(reader.GetString(i));
                            break;
                        case "bank_name":
                            row.lastname = reader.GetString(i);
                            break;
                        case "bank_corr_account":
                            row.middlename = ReturnValueNullCorrAccountConverter(reader.GetString(i));
                            break;
                        case "main_bank_id":
                            row.main_bank_id = reader.GetGuid(i);
                            break;
                        case "type_id":
                            row.type_id = reader.GetGuid(i);
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Builds the main bank's own row: main_bank_id becomes its contact_id, and its inn, ogrn,
        /// bik, name, correspondent account and type come from the main_bank_* aliases.
        /// </summary>
        private void FillMainBankContactRow(IDataReader reader, ContactDS.ContactRow row)
        {
            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (!reader.IsDBNull(i))
                {
                    switch (reader.GetName(i))
                    {
                        case "main_bank_inn":
                            row.inn = reader.GetString(i);
                            break;
                        case "main_bank_ogrn":
                            row.ogrn = reader.GetString(i);
                            break;
                        case "main_bank_bik":
                            row.firstname = ReturnValueNullStringConverter(reader.GetString(i));
                            break;
                        case "main_bank_name":
                            row.lastname = reader.GetString(i);
                            break;
                        case "main_bank_corr_account":
                            row.middlename = ReturnValueNullCorrAccountConverter(reader.GetString(i));
                            break;
                        // Here main_bank_id is the key of the new row, whereas FillDBContactRow
                        // stores the same column as a link.
                        case "main_bank_id":
                            row.contact_id = reader.GetGuid(i);
                            break;
                        case "main_bank_type_id":
                            row.type_id = reader.GetGuid(i);
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Returns the value unchanged when it is null or contains nine consecutive digits, and an
        /// empty string otherwise.
        /// </summary>
        private string ReturnValueNullStringConverter(string value)
        {
            if (value != null)
            {
                // IsMatch looks for the digits anywhere in the string, so "BIK 044525225" passes
                // whole, while "12345" becomes "".
                if (!System.Text.RegularExpressions.Regex.IsMatch(value, @"\d{9}"))
                    return string.Empty;
            }            
            return value;
        }

        /// <summary>
        /// Same rule as for the BIK, but it needs twenty consecutive digits.
        /// </summary>
        private string ReturnValueNullCorrAccountConverter(string value)
        {
            if (value != null)
            {
                if (!System.Text.RegularExpressions.Regex.IsMatch(value, @"\d{20}"))
                    return string.Empty;
            }
            return value;
        }

        /// <summary>
        /// Returns the procedure_id of the manager procedure. For a procedure flagged custom that
        /// has a parent, it returns the parent's id instead. When no row matches, it returns
        /// Guid.Empty.
        /// </summary>
        public Guid GetProcedureType(Guid manprocId)
        {
            StringBuilder textCommand = new StringBuilder();
            textCommand.Append("SELECT MP.procedure_id, P.parent_id, P.custom FROM ManagerProcedure MP ");
            textCommand.Append("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id ");
            textCommand.Append("WHERE MP.manproc_id = @manproc_id");

            IDbCommand command = _connection.CreateCommand();
            command.CommandText = textCommand.ToString();

            Common.AddTypedParameter(command, "@manproc_id", DbType.Guid, manprocId);

            try
            {
                // Declared outside the reader loop so it can be returned after the reader is
                // disposed, including when no row was read.
                Guid procedureTypeId = Guid.Empty;
                using (command)
                using (IDataReader reader = command.ExecuteReader())
                    if (reader.Read())
                    {
                        Guid? parent = null;
                        bool flag = false;
                        for (int i = 0; i < reader.FieldCount; i++)
                        {
                            if (!reader.IsDBNull(i))
                            {
                                switch (reader.GetName(i))
                                {
                                    case "procedure_id":
                                        procedureTypeId = reader.GetGuid(i);
                                        break;
                                    case "parent_id":
                                        parent = reader.GetGuid(i);
                                        break;
                                    case "custom":
                                        flag = reader.GetBoolean(i);
                                        break;
                                }
                            }
                        }
                        // Example: procedure P with parent Q and custom = true returns Q. With
                        // custom = false, or with a null parent, it returns P.
                        if (flag && parent != null)
                            procedureTypeId = parent.Value;
                    }
                return procedureTypeId;
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка при определении типа процедуры.", e);
            }
        }

        /// <summary>
        /// Maps each debtor account id to the number of transactions recorded against it across all
        /// of the debtor's manager procedures. Accounts with no such transactions are absent from
        /// the map, not mapped to zero.
        /// </summary>
        public System.Collections.Generic.Dictionary<Guid, int> GetDebtorAccountsAndAccountTransactionCounts(Guid deptorId)
        {
            StringBuilder textCommand = new StringBuilder();
            textCommand.Append("SELECT T.deptor_account_id, COUNT(*) AS t_count FROM (AccountTransaction T ");
            textCommand.Append("INNER JOIN Account A ON A.account_id = T.account_id) ");
            textCommand.Append("INNER JOIN ManagerProcedure MP ON MP.manproc_id = A.manproc_id ");
            textCommand.Append("WHERE MP.deptor_id = @deptor_id AND T.transaction_type <> @transaction_type AND T.deptor_account_id IS NOT NULL ");
            textCommand.Append("GROUP BY T.deptor_account_id");
            
            IDbCommand command = _connection.CreateCommand();
            command.CommandText = textCommand.ToString();
            
            Common.AddTypedParameter(command, "@deptor_id", DbType.Guid, deptorId);
            // Transactions of type 5 are left out of the counts.
            Common.AddTypedParameter(command, "@transaction_type", DbType.Int32, 5);

            System.Collections.Generic.Dictionary<Guid, int> result = new System.Collections.Generic.Dictionary<Guid, int>();

            try
            {
                using (IDataReader reader = command.ExecuteReader())
                    while (reader.Read())
                    {
                        Guid deptorAccountId = Guid.Empty;
                        int count = 0;
                        for (int i = 0; i < reader.FieldCount; i++)
                        {
                            if (!reader.IsDBNull(i))
                            {
                                switch (reader.GetName(i))
                                {
                                    case "deptor_account_id":
                                        deptorAccountId = reader.GetGuid(i);
                                        break;
                                    case "t_count":
                                        // Convert.ToInt32 takes the COUNT value whatever integer
                                        // type the provider returns for it.
                                        count = Convert.ToInt32(reader.GetValue(i));
                                        break;
                                }
                            }
                        }
                        // The GROUP BY already gives one row per account, and this guard keeps Add
                        // from throwing if an id were repeated.
                        if (!result.ContainsKey(deptorAccountId))
                            result.Add(deptorAccountId, count);
                    }
                return result;
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка при получении количества денежных операций по счетам должника, в рамках процедуры.", e);
            }
        }
    }
}
