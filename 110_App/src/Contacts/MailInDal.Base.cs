/*
 * Loads and stores incoming-mail rows as RecordStatus objects through static methods that take the
 * connection and transaction on each call. LoadMailIns runs the select for one case id, and fillDR
 * maps each reader row by column name. InsertMailIn writes a new row tied to a package id.
 * UpdateMailIn then writes a package id, or a database null, onto an existing row found by its Id.
 * Each method wraps any failure in ApplicationException with a resource message and keeps the
 * original as the inner exception.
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
    /// Обработка данных DAL для MailIn
    /// </summary>
    /// <remarks>
    /// Обработка данных для MailIn, включая загрузку и сохранение данных
    /// </remarks>
    internal class MailInRepository
    {
        #region SQL


        /// <summary>
        ///  SQL для получения списка входящих писем
        /// </summary>
        public const string SQLSelectData = @"SELECT * FROM MailIn WHERE manproc_id=@manproc_id";
        #endregion
        #region Support functions

        /// <summary>
        /// Maps one reader row to a RecordStatus by matching each column name against resource
        /// field names, so column order does not matter and unknown columns are ignored. Null
        /// columns are skipped, which leaves their properties at the new object's initial values.
        /// For example, a row with a value in the id column and a null owner column yields an
        /// object with Id set and ReferenceId untouched.
        /// </summary>
        static RecordStatus fillDR(IDataReader dr)
        {
            RecordStatus result = new RecordStatus();

            for (int i = 0; i < dr.FieldCount; i++)
            {
                if (!dr.IsDBNull(i))
                {
                    string name = dr.GetName(i);
                    // Names are compared exactly with ==, so a column whose case differs from the
                    // resource text is dropped silently. The owner, target and package ids are
                    // wrapped as Guid? only inside the DBNull check, so GetGuid never reads a null
                    // here.
                    if (name == StringTable.FieldId()) result.Id(dr.GetGuid(i));
                    else if (name == StringTable.CachedString747()) result.ManprocId(dr.GetGuid(i));
                    else if(name == StringTable.FieldMailInOwnerId()) result.ReferenceId(new Guid?(dr.GetGuid(i)));
                    else if(name == StringTable.LocalText696()) result.TargetId(new Guid?(dr.GetGuid(i)));
                    else if(name == StringTable.FieldPackageId()) result.PackageId(new Guid?(dr.GetGuid(i)));
                    else if(name == StringTable.FieldForCreditors()) result.IsLocked(dr.GetBoolean(i));
                }
            }
            return result;
        }

        #endregion
        #region Методы работы с MailIN



        /// <summary>
        ///  Получить список входящих писем
        /// </summary>
        /// <param name="idManproc">ID дела</param>
        /// <param name="conn">Подключение</param>
        /// <param name="tran">Транзакция</param>
        /// <returns></returns>
        public static IEnumerable<RecordStatus> LoadMailIns(Guid idManproc, IDbConnection conn, IDbTransaction tran = null)
        {

            // The whole read sits inside the try, so errors from creating the command, binding,
            // executing or mapping all surface as the select error.
            try
            {
                var result = new List<RecordStatus>();
                using (IDbCommand cmdSel = conn.CreateCommand())
                {
                    cmdSel.CommandText = StringTable.MailInSelectSql();
                    // The transaction is assigned only when one is given; otherwise the command's
                    // Transaction property keeps its default.
                    if (tran != null)
                        cmdSel.Transaction = tran;

                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(cmdSel, StringTable.LocalText649(), DbType.Guid, idManproc);
                    using (IDataReader dr = cmdSel.ExecuteReader())
                    {
                        // Rows are added in reader order, and a case with no mail returns an empty
                        // list, not null.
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
                throw new ApplicationException(StringTable.MailInSelectError(), ex);
            }

        }




        /// <summary>
        ///  Сохранить информацию о входящем письме для создания записи в MailIn
        /// </summary>
        /// <param name="idPackage">ID пакета</param>
        /// <param name="data">данные о письме</param>
        /// <param name="conn">Подключение</param>
        /// <param name="tran">Транзакция</param>
        /// <returns></returns>
        public static void InsertMailIn(System.Guid idPackage, RecordStatus data, IDbConnection conn, IDbTransaction tran)
        {
            // The statement is built from ordered fragments: the column list, then VALUES, then
            // the value list, with the same separator entry in both halves. The LocalText696
            // entry, which fillDR also reads as the TargetId column, is appended here as a column
            // name. The value fragments must name the five parameters bound below.
            StringBuilder sqlString = new StringBuilder();
            sqlString.Append(StringTable.MailInInsertSql());
            sqlString.Append(StringTable.MailInColumnsSql1());
            sqlString.Append(StringTable.MailInColumnsSql2());
            sqlString.Append(StringTable.MailInColumnsSql3());
            sqlString.Append(StringTable.MailInColumnSeparator());
            sqlString.Append(StringTable.LocalText696());
            sqlString.Append(StringTable.MailInColumnsSql4());
            sqlString.Append(StringTable.SqlValuesClause());
            sqlString.Append(StringTable.MailInValuesSql1());
            sqlString.Append(StringTable.MailInValuesSql2());
            sqlString.Append(StringTable.MailInValuesSql3());
            sqlString.Append(StringTable.MailInColumnSeparator());
            sqlString.Append(StringTable.MailInValuesSql4());
            sqlString.Append(StringTable.MailInValuesSql5());
            sqlString.Append(StringTable.SqlInsertCloseClause());

            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sqlString.ToString();
                    cmd.Transaction = tran;

                    cmd.AddParameterWithValue(StringTable.ParamMailId(), DbType.Guid, data.Id());
                    cmd.AddParameterWithValue(StringTable.ParamManprocId(), DbType.Guid, data.ManprocId());
                    // ReferenceId and TargetId are nullable and go through DbValue, while Id,
                    // ManprocId and the package id are bound directly.
                    cmd.AddParameterWithValue(StringTable.ParamOwnerId(), DbType.Guid, GARTARO.DBHelpers.DBCommandsHelper.DbValue(data.ReferenceId()));
                    cmd.AddParameterWithValue(StringTable.ParamSubOwnerId(), DbType.Guid, GARTARO.DBHelpers.DBCommandsHelper.DbValue(data.TargetId()));
                    // The package id comes from the idPackage argument, not from data.PackageId.
                    cmd.AddParameterWithValue(StringTable.ParamPackageId(), DbType.Guid, idPackage);
                    cmd.ExecuteNonQuery();
                }

            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.MailInInsertError(), ex);
            }

        }




        /// <summary>
        ///  Связать созданный документ с письмом
        /// </summary>
        /// <param name="data">данные о письме</param>
        /// <param name="conn">Подключение</param>
        /// <param name="tran">Транзакция</param>
        /// <returns></returns>
        public static void UpdateMailIn(RecordStatus data, IDbConnection conn, IDbTransaction tran)
        {
            StringBuilder sqlString = new StringBuilder();
            sqlString.Append(StringTable.MailInUpdateSql());
            sqlString.Append(StringTable.MailInUpdateSetSql());
            sqlString.Append(StringTable.MailInUpdateWhereSql());

            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sqlString.ToString();
                    cmd.Transaction = tran;

                    // A null PackageId is bound explicitly as DBNull.Value, so the update writes a
                    // database null; any other value is bound as the Guid.
                    if (data.PackageId() != null)
                        GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(cmd, StringTable.ParamUpdatePackageId(), DbType.Guid, data.PackageId());
                    else
                        GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(cmd, StringTable.ParamUpdatePackageId(), DbType.Guid, DBNull.Value);

                    // Id selects the row to update. If no row matches, ExecuteNonQuery affects
                    // zero rows and no error is raised, because its result is not checked.
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(cmd, StringTable.ParamUpdateId(), DbType.Guid, data.Id());
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.MailInUpdateError(), ex);
            }

        }
        #endregion

    }
}
