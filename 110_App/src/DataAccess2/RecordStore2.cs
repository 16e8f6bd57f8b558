/*
 * Reads and writes per-version values over one injected connection, with every SQL text built from
 * StringTable fragments. GetRecord reads them into an Invoice. Each upsert first runs a command
 * filtered by versionID and calls the matching private _insert overload only when that command
 * reports zero affected rows. The number is stored as text via num.ToString(), and GetRecord
 * parses it back with uint.TryParse. Failures are rethrown as ApplicationException with the
 * original as inner exception.
 */
using GARTARO.DBHelpers;
using App.Messages;
using App.Resources;
using System;
using System.Data;
using System.Text;

namespace DataAccess2
{
    #region Gateway

    /// <summary>
    /// The connection is stored once and never opened or closed here; the caller owns its state and
    /// lifetime.
    /// </summary>
    public class RecordStore2
    {
        private readonly IDbConnection _dbConnection;

        public RecordStore2(IDbConnection dbConnection)
        {
            this._dbConnection = dbConnection;
        }

        /// <summary>
        /// Reads columns 0 to 2 of every returned row into one Invoice, so when several rows come
        /// back, the last row's values win. With no rows, the Invoice is returned as constructed.
        /// </summary>
        public Invoice GetRecord(System.Guid versionID)
        {
            Invoice result = new Invoice();
            System.Text.StringBuilder sqlText = new System.Text.StringBuilder();
            sqlText.Append(StringTable.cPB());
            sqlText.Append(StringTable.amN());

            try
            {
                using (IDbCommand dbCommand = this._dbConnection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText.ToString();

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.LocalText649(),
                        DbType.Guid,
                        versionID);

                    using (IDataReader dataReader = dbCommand.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            // Per-row defaults: an empty string stands for a database null in the
                            // text columns, and null stands for one in the date column.
                            string sValue = string.Empty;
                            string sDegree = string.Empty;
                            DateTime? date=null;
                            if (!dataReader.IsDBNull(0))
                            { sValue = dataReader.GetString(0); }
                            if (!dataReader.IsDBNull(1))
                            { sDegree = dataReader.GetString(1); }
                            if (!dataReader.IsDBNull(2))
                            { date= dataReader.GetDateTime(2);}

                            uint val = 0;
                            // A value that fails to parse leaves InvoiceNumber at its previous
                            // value. For example, "0042" sets it to 42, while "" or "-5" fail and
                            // change nothing.
                            if (uint.TryParse(sValue, out val))
                                result.InvoiceNumber = val;
                            // Reference and IssuedOn are overwritten on every row, even with an
                            // empty string or null.
                            result.Reference = sDegree;
                            result.IssuedOn = date;
                        }
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cPb(), ex);
            }
        }

        /// <summary>
        /// Runs an update filtered by versionID first and inserts only if the update touched no
        /// rows. The two commands run separately, with no transaction around them. The number is
        /// sent as text, so 42 becomes "42".
        /// </summary>
        public void Upsert(UInt32 num, String period, Guid versionID)
        {
            System.Text.StringBuilder sqlText = new StringBuilder();
            sqlText.Append(StringTable.cPC());
            sqlText.Append(StringTable.cPc());
            sqlText.Append(StringTable.cPD());
            sqlText.Append(StringTable.amN());

            try
            {
                int iAffectedRows = 0;
                using (IDbCommand dbCommand = this._dbConnection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText.ToString();

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.cPd(),
                        DbType.String,
                        num.ToString());

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.cPE(),
                        DbType.String,
                        period);

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.LocalText649(),
                        DbType.Guid,
                        versionID);

                    iAffectedRows = dbCommand.ExecuteNonQuery();

                }
                // Zero affected rows leads to the insert. Any other count, including more than
                // one, skips it.
                if (iAffectedRows == 0)
                    this._insert(num,
                        period,
                        versionID);

            }
            catch (Exception ex)
            {
                // An exception from _insert is already an ApplicationException, and it is wrapped
                // once more here.
                throw new ApplicationException(StringTable.cPe(), ex);
            }
        }

        /// <summary>
        /// Same update-then-insert flow as Upsert, but it also writes changedate under cPG() and
        /// falls back to the four-argument _insert.
        /// </summary>
        public void UpsertWithDate(UInt32 num, String period, Guid versionID, DateTime changedate)
        {
            System.Text.StringBuilder sqlText = new StringBuilder();
            sqlText.Append(StringTable.cPC());
            sqlText.Append(StringTable.cPc());
            sqlText.Append(StringTable.cPF());
            sqlText.Append(StringTable.cPf());
            sqlText.Append(StringTable.amN());
            try
            {
                int iAffectedRows = 0;
                using (IDbCommand dbCommand = this._dbConnection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText.ToString();

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.cPd(),
                        DbType.String,
                        num.ToString());

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.cPE(),
                        DbType.String,
                        period);

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.cPG(),
                        DbType.DateTime,
                        changedate);

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.LocalText649(),
                        DbType.Guid,
                        versionID);

                    iAffectedRows = dbCommand.ExecuteNonQuery();

                }
                // Only when the update touched no rows does the date-carrying insert run, so the
                // date is written on either path.
                if (iAffectedRows == 0)
                {
                    this._insert(num,
                        period,
                        versionID, changedate);
                }

            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cPe(), ex);
            }
        }

        /// <summary>
        /// Writes only a text value and a date, never the number. downloadedInfo is bound under the
        /// same cPE() name that Upsert uses for period.
        /// </summary>
        public void UpsertByNameDate(String downloadedInfo, Guid versionID, DateTime lastDownloadedDat_e)
        {
            System.Text.StringBuilder sqlText = new StringBuilder();
            sqlText.Append(StringTable.cPC());
            sqlText.Append(StringTable.cPg());
            sqlText.Append(StringTable.cPf());
            sqlText.Append(StringTable.amN());

            try
            {
                int iAffectedRows = 0;
                using (IDbCommand dbCommand = this._dbConnection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText.ToString();

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.cPE(),
                        DbType.String,
                        downloadedInfo);

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.cPG(),
                        DbType.DateTime,
                        lastDownloadedDat_e);

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.LocalText649(),
                        DbType.Guid,
                        versionID);

                    iAffectedRows = dbCommand.ExecuteNonQuery();

                }
                if (iAffectedRows == 0)
                    this._insert(
                        downloadedInfo,
                        versionID,
                        lastDownloadedDat_e);

            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cPH(), ex);
            }
        }
        /// <summary>
        /// The insert used by Upsert. Parameters are added version first, unlike in the update, so
        /// with positional binding their order must match the cPI() and cPi() text.
        /// </summary>
        private void _insert(UInt32 num, String period, Guid versionID)
        {
            System.Text.StringBuilder sqlText = new StringBuilder();
            sqlText.Append(StringTable.cPh());
            sqlText.Append(StringTable.cPI());
            sqlText.Append(StringTable.cPi());


            try
            {
                using (IDbCommand dbCommand = this._dbConnection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText.ToString();

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.LocalText649(),
                        DbType.Guid,
                        versionID);

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.cPd(),
                        DbType.String,
                        num.ToString());

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.cPE(),
                        DbType.String,
                        period);

                    dbCommand.ExecuteNonQuery();

                }


            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cPJ(), ex);
            }
        }
        /// <summary>
        /// The insert used by UpsertWithDate: the same three values as the first overload, followed
        /// by changedate under cPG().
        /// </summary>
        private void _insert(UInt32 num, String period, Guid versionID, DateTime changedate)
        {
            System.Text.StringBuilder sqlText = new StringBuilder();
            sqlText.Append(StringTable.cPh());
            sqlText.Append(StringTable.cPj());
            sqlText.Append(StringTable.cPK());

            try
            {
                using (IDbCommand dbCommand = this._dbConnection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText.ToString();

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.LocalText649(),
                        DbType.Guid,
                        versionID);

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.cPd(),
                        DbType.String,
                        num.ToString());

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.cPE(),
                        DbType.String,
                        period);

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.cPG(),
                        DbType.DateTime,
                        changedate);

                    dbCommand.ExecuteNonQuery();

                }

            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cPJ(), ex);
            }
        }

        /// <summary>
        /// The insert used by UpsertByNameDate: it writes the version, the text value and the date,
        /// with no number.
        /// </summary>
        private void _insert(String val1, Guid versionID, DateTime val2)
        {
            System.Text.StringBuilder sqlText = new StringBuilder();
            sqlText.Append(StringTable.cPh());
            sqlText.Append(StringTable.cPk());
            sqlText.Append(StringTable.cPL());


            try
            {
                using (IDbCommand dbCommand = this._dbConnection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText.ToString();

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.LocalText649(),
                        DbType.Guid,
                        versionID);

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.cPE(),
                        DbType.String,
                        val1);

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.cPG(),
                        DbType.DateTime,
                        val2);

                    dbCommand.ExecuteNonQuery();

                }


            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cPl(), ex);
            }
        }

        /// <summary>
        /// Deletes by versionID in one statement. The affected count is ignored, so deleting a
        /// version that has no row finishes without error.
        /// </summary>
        public void DeleteRecord(System.Guid versionID)
        {
            System.Text.StringBuilder sqlText = new StringBuilder();
            sqlText.Append(StringTable.cPC());
            sqlText.Append(StringTable.cPM());
            sqlText.Append(StringTable.cPm());
            sqlText.Append(StringTable.cPN());
            sqlText.Append(StringTable.amN());

            try
            {
                using (IDbCommand dbCommand = this._dbConnection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText.ToString();
                    DBCommandsHelper.AddParameterWithValue(dbCommand, StringTable.LocalText649(), DbType.Guid, versionID);
                    dbCommand.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cPn(), ex);
            }
        }


    }

    #endregion

}
