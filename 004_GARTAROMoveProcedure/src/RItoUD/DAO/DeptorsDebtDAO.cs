/*
 * Copies the debt rows (DeptorsDebt) of one procedure into another procedure.
 * GetCopyingDeptorsDebt lists the ID of each row tied to the old manproc_id. CopyDeptorsDebtTo is
 * then called once per ID. It duplicates that row under a fresh ID, the new manproc_id and the new
 * author, and takes every other listed column from the source row. Both methods run on the
 * connection given to the constructor and join the optional transaction, so a caller that passes
 * one transaction to every call can commit or roll back the whole copy together. Any failure is
 * rethrown as ApplicationException, with the original error kept as the inner exception.
 */
using GARTARO.DBHelpers;
using GARTARO.MoveProcedure.RItoUD.Models;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    /// <summary>
    /// DAO для работы с <see cref="DeptorsDebt"/> дебиторкой.
    /// </summary>
    internal class DeptorsDebtDAO
    {
        /// <summary>
        /// Connection that every command of this DAO is created from. It is used as given and is
        /// never opened or closed here, so it must already be open when a method runs.
        /// </summary>
        private IDbConnection _conn;

        public DeptorsDebtDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// Получение списка <see cref="DeptorsDebt.ID">дебиторки</see> для копирования в новую процедуру.
        /// </summary>
        /// <param name="oldManprocId">Идентификатор Процедуры, дебиторку которой нужно получить.</param>
        /// <returns>Список идентификаторов дебиторки</returns>
        public List<Guid> GetCopyingDeptorsDebt(Guid oldManprocId, IDbTransaction tr = null)
        {
            List<Guid> res = new List<Guid>();
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT ID FROM DeptorsDebt ");
            // Only rows whose manproc_id equals the parameter are selected, and no ORDER BY is
            // given, so the IDs come back in whatever order the database returns them. A procedure
            // with no rows gives an empty list, not an error.
            sb.Append("WHERE manproc_id = @old_manproc_id");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    // With tr null the command joins no transaction. Passing the caller's
                    // transaction lets this read see rows the caller has already written in it.
                    cmd.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(cmd, "@old_manproc_id", DbType.Guid, oldManprocId);

                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Column 0 is ID, read with GetGuid, so it must hold a non-null GUID.
                            res.Add(reader.GetGuid(0));
                        }
                    }
                }

                return res;
            }
            catch (Exception ex)
            {
                // Any error from creating, executing or reading the command ends up here, and the
                // original is kept as InnerException.
                throw new ApplicationException("Произошла ошибка при получении списка дебиторской задолженности для копирования.", ex);
            }
        }

        /// <summary>
        /// Копирование <see cref="DeptorsDebt">дебиторки.</see>
        /// </summary>
        /// <param name="oldId">Идентификатор <see cref="DeptorsDebt.ID">дебиторки,</see> копирование которой нужно делать.</param>
        /// <param name="newManprocId">Идентификатор новой <see cref="DeptorsDebt.ManprocId">процедуры,</see> в которую нужно скопировать дебиторку.</param>
        /// <param name="newAuthorId">Идентификатор пользователя, переводящего процедуру.</param>
        /// <returns>Идентификатор вставленной записи.</returns>
        public Guid CopyDeptorsDebtTo(Guid oldId, Guid newManprocId, Guid? newAuthorId, IDbTransaction tr = null)
        {
            // The new key is generated in .NET before the INSERT runs, so it can be returned
            // without reading it back from the database.
            Guid newId = Guid.NewGuid();
            StringBuilder sb = new StringBuilder();
            sb.Append("INSERT INTO DeptorsDebt (");
            // The INSERT column list and the SELECT list below are matched by position. A column
            // added, removed or moved in one must change at the same place in the other, or values
            // land in the wrong columns.
            sb.Append("ID, manproc_id, DebtNumber, DebitorName, DebitorAddress, Summ, DebtDate, DebtValue, ");
            sb.Append("ExactDate, ExactSumm, WriteBase, WriteDate, DebtStatus, inn, debitor_ogrn, ");
            // For MS Access connections comment is wrapped in square brackets, Access's way of
            // quoting an identifier; other providers get the bare name. The same choice is
            // repeated in the SELECT list, and the two branches must stay in step.
            if (_conn.IsMSAccess())
            {
                sb.Append("[comment], ");
            }
            else
            {
                sb.Append("comment, ");
            }
            sb.Append("author, item_sold, price_sold, date_sold, sold_contract_number, item_exclude, has_request, ");
            sb.Append("analyse_request_hash, analyse_data, analyse_price, analyse_url, analyse_revision, allow_send_to_mimelio, ");
            sb.Append("debt_document_reason, debt_date_reason, debt_number_reason, debitor_contact_id, debt_pretenzion, ");
            sb.Append("debt_court, debt_executive_documents, debtor_bankruptcy, debt_sale, sum_debited, sum_exacted, ");
            sb.Append("sum_repaid_debtor, has_pinned_file, in_report, recepients_to_all, recepients_to_pro, recepient_pro_json, ");
            sb.Append("fedresurs_class_json, region_code, bidding_stage_id, at_dm_for_bidding, deduct_json, reason_for_exclusion, not_included) ");
            sb.Append("SELECT ");
            // Only ID, manproc_id and author are replaced by parameters. All other values,
            // including sums, statuses, sale and analysis fields, are copied unchanged from the
            // source row.
            sb.Append("@new_id AS ID, @new_manproc_id AS manproc_id, DebtNumber, DebitorName, DebitorAddress, Summ, DebtDate, DebtValue, ");
            sb.Append("ExactDate, ExactSumm, WriteBase, WriteDate, DebtStatus, inn, debitor_ogrn, ");
            if (_conn.IsMSAccess())
            {
                sb.Append("[comment], ");
            }
            else
            {
                sb.Append("comment, ");
            }
            sb.Append("@new_author AS author, item_sold, price_sold, date_sold, sold_contract_number, item_exclude, has_request, ");
            sb.Append("analyse_request_hash, analyse_data, analyse_price, analyse_url, analyse_revision, allow_send_to_mimelio, ");
            sb.Append("debt_document_reason, debt_date_reason, debt_number_reason, debitor_contact_id, debt_pretenzion, ");
            sb.Append("debt_court, debt_executive_documents, debtor_bankruptcy, debt_sale, sum_debited, sum_exacted, ");
            sb.Append("sum_repaid_debtor, has_pinned_file, in_report, recepients_to_all, recepients_to_pro, recepient_pro_json, ");
            sb.Append("fedresurs_class_json, region_code, bidding_stage_id, at_dm_for_bidding, deduct_json, reason_for_exclusion, not_included ");
            sb.Append("FROM DeptorsDebt ");
            sb.Append("WHERE ID = @old_id");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    // Sharing the caller's transaction means this insert is committed or rolled
                    // back together with the rest of the caller's copy work.
                    cmd.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(cmd, "@new_id", DbType.Guid, newId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@new_manproc_id", DbType.Guid, newManprocId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@new_author", DbType.Guid, DBCommandsHelper.DbValue(newAuthorId));
                    DBCommandsHelper.AddParameterWithValue(cmd, "@old_id", DbType.Guid, oldId);
                    // The affected-row count is not checked. If oldId matches no row, the INSERT
                    // ... SELECT inserts nothing, no error is raised, and newId is still returned.
                    cmd.ExecuteNonQuery();

                    return newId;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при копировании дебиторской задолженности в новую процедуру.", ex);
            }
        }
    }
}
