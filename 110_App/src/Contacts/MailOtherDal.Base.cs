/*
 * Loads and stores MailOther rows as RecordAudit objects through static methods that take the
 * connection and transaction on each call. LoadMailOthers reads every row for a case id, and
 * fillDR maps each row by column name. InsertMailOther writes one new row linked to a package id.
 * Failures in either method are rethrown as ApplicationException with a resource message, with the
 * original exception inside.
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
    /// <summary>
    /// Обработка данных DAL для MailOther
    /// </summary>
    internal class MailOtherRepository
    {
        #region SQL


        /// <summary>
        ///  SQL для получения списка писем
        /// </summary>
        public const string SQLSelectData = @"SELECT * FROM MailOther WHERE manproc_id=@manproc_id";
        #endregion
        #region Support functions

        /// <summary>
        /// Maps a reader row by matching column names to resource field names. Null columns and
        /// unrecognised names are skipped, so missing data leaves those properties at their initial
        /// values. The package-id column fills ApprovedById, and the for-creditors column fills
        /// IsApproved.
        /// </summary>
        static RecordAudit fillDR(IDataReader dr)
        {
            RecordAudit result = new RecordAudit();

            for (int i = 0; i < dr.FieldCount; i++)
            {
                if (!dr.IsDBNull(i))
                {
                    string name = dr.GetName(i);
                    // The last branch uses Convert.ToInt32, which accepts any convertible value:
                    // decimal 3.0 gives 3 and the string 7 gives 7. A value beyond the int range
                    // throws OverflowException, which LoadMailOthers wraps as the select error.
                    if (name == StringTable.FieldId()) result.Id(dr.GetGuid(i));
                    else if (name == StringTable.CachedString747()) result.ManprocId(dr.GetGuid(i));
                    else if (name == StringTable.FieldPackageId()) result.ApprovedById(new Guid?(dr.GetGuid(i)));
                    else if (name == StringTable.FieldForCreditors()) result.IsApproved(dr.GetBoolean(i));
                    else if (name == StringTable.FieldAddressId()) result.Revision(Convert.ToInt32(dr.GetValue(i)));
                }
            }
            return result;
        }

        #endregion
        #region Методы работы с MailOther



        /// <summary>
        ///  Получить список писем
        /// </summary>
        /// <param name="idManproc">ID дела</param>
        /// <param name="conn">Подключение</param>
        /// <param name="tran">Транзакция</param>
        /// <returns></returns>
        public static IEnumerable<RecordAudit> LoadMailOthers(Guid idManproc, IDbConnection conn, IDbTransaction tran = null)
        {

            try
            {
                var result = new List<RecordAudit>();
                using (IDbCommand cmdSel = conn.CreateCommand())
                {
                    cmdSel.CommandText = StringTable.MailOtherSelectSql();
                    // The transaction is set only when one is supplied.
                    if (tran != null)
                        cmdSel.Transaction = tran;

                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(cmdSel, StringTable.LocalText649(), DbType.Guid, idManproc);
                    using (IDataReader dr = cmdSel.ExecuteReader())
                    {
                        // Rows are collected in reader order, and a case with no matching rows
                        // gives an empty list.
                        while (dr.Read())
                        {
                            result.Add(fillDR(dr));
                        }
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.MailOtherSelectError(), ex);
            }

        }




        /// <summary>
        ///  Сохранить информацию о письме для создания записи в MailOther
        /// </summary>
        /// <param name="idPackage">ID пакета</param>
        /// <param name="data">данные о письме</param>
        /// <param name="conn">Подключение</param>
        /// <param name="tran">Транзакция</param>
        /// <returns></returns>
        public static void InsertMailOther(System.Guid idPackage, RecordAudit data, IDbConnection conn, IDbTransaction tran)
        {
            // Unlike the MailIn insert, there is no separator and no second owner column here.
            // Three column fragments, VALUES, and four value fragments must together reference the
            // four parameters bound below.
            StringBuilder sqlString = new StringBuilder();
            sqlString.Append(StringTable.MailOtherInsertSql());
            sqlString.Append(StringTable.MailOtherColumnsSql1());
            sqlString.Append(StringTable.MailOtherColumnsSql2());
            sqlString.Append(StringTable.MailOtherColumnsSql3());
            sqlString.Append(StringTable.SqlValuesClause());
            sqlString.Append(StringTable.MailOtherValuesSql1());
            sqlString.Append(StringTable.MailOtherValuesSql2());
            sqlString.Append(StringTable.MailOtherValuesSql3());
            sqlString.Append(StringTable.MailOtherValuesSql4());
            sqlString.Append(StringTable.SqlInsertCloseClause());
            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sqlString.ToString();
                    cmd.Transaction = tran;

                    cmd.AddParameterWithValue(StringTable.ParamMailId(), DbType.Guid, data.Id());
                    cmd.AddParameterWithValue(StringTable.ParamManprocId(), DbType.Guid, data.ManprocId());
                    // ApprovedById is nullable and goes through DbValue. IsApproved and Revision
                    // are not written by this insert.
                    cmd.AddParameterWithValue(StringTable.ParamOwnerId(), DbType.Guid, GARTARO.DBHelpers.DBCommandsHelper.DbValue(data.ApprovedById()));
                    // The package-id parameter takes the idPackage argument, not a property of
                    // data.
                    cmd.AddParameterWithValue(StringTable.ParamPackageId(), DbType.Guid, idPackage);
                    cmd.ExecuteNonQuery();
                }

            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.MailOtherInsertError(), ex);
            }

        }
        #endregion

    }
}
