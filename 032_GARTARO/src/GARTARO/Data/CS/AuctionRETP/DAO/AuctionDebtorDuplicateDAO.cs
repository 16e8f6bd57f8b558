/*
 * Finds every debtor with a given INN and works out, for each one, whether the caller may edit its
 * properties and whether it may be deleted. There are two variants: one keyed on a manager id and
 * one keyed on a user's role in the procedure's project group. Each public method builds a
 * parameterized query and passes every row through a shared reader that fills in ids and display
 * names. It then applies its own permission rule and collapses the rows to one entry per debtor.
 * All commands are created on the single connection passed to the constructor.
 */
using GARTARO.Data.CS.AuctionRETP.Models;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace GARTARO.Data.CS.AuctionRETP.DAO
{
    public class AuctionDebtorDuplicateDAO
    {
        /// <summary>
        /// Set once by the constructor and used to create every command. The class never opens,
        /// closes or disposes it.
        /// </summary>
        private IDbConnection connection = null;


        public AuctionDebtorDuplicateDAO(IDbConnection conn)
        {
            this.connection = conn;
        }


        /// <summary>
        /// Returns one entry per debtor with this INN. An entry is marked editable when any of that
        /// debtor's procedures is run by managerId, because an editable row replaces a non-editable
        /// one for the same debtor.
        /// </summary>
        public IEnumerable<DebtorDuplicateInfo> GetGetDebtorsDuplicatesByManager(string inn, Guid managerId)
        {
            // Keyed by debtor id because the join yields one row per procedure of a debtor; the
            // first row seen for each debtor is kept unless a later row grants editing.
            var resarr = new Dictionary<Guid, DebtorDuplicateInfo>();

            // The command is disposed after reading, together with the reader opened from it.
            using (IDbCommand cmd = this.GetDebtorsDuplicatesByInnCommand(inn))
            {
                using (IDataReader r = cmd.ExecuteReader())
                {
                    while (r.Read())
                    {
                        DebtorDuplicateInfo ent = new DebtorDuplicateInfo();
                        this.ReadDebtorDuplicateInfoFromDataReaderByManager(ent, managerId, r);

                        // A later row for the same debtor replaces the kept one only when it
                        // grants editing to this manager.
                        if (!resarr.ContainsKey(ent.DebtorId))
                        {
                            resarr.Add(ent.DebtorId, ent);
                        }
                        else if (ent.DebtorPropsEditable && !resarr[ent.DebtorId].DebtorPropsEditable)
                        {
                            resarr[ent.DebtorId] = ent;
                        }
                    }
                }
            }

            return resarr.Values.ToArray();
        }

        /// <summary>
        /// The LEFT JOIN keeps debtors that have no procedure: they yield a single row whose
        /// manager and procedure columns are NULL. A debtor with three procedures yields three
        /// rows, one per procedure with its manager.
        /// </summary>
        private IDbCommand GetDebtorsDuplicatesByInnCommand(string inn)
        {
            StringBuilder sbSql = new StringBuilder();
            sbSql.AppendLine("SELECT D.deptor_id, SUB.manager_id, SUB.manproc_id, SUB.m_lastname, ");
            sbSql.AppendLine("SUB.m_firstname, SUB.m_middlename, D.name, D.fullname FROM Deptor D ");
            sbSql.AppendLine("LEFT JOIN (");
            sbSql.AppendLine("  SELECT MP.manproc_id, M.manager_id, MP.deptor_id, M.lastname as m_lastname, ");
            sbSql.AppendLine("  M.firstname as m_firstname, M.middlename as m_middlename FROM ManagerProcedure MP ");
            sbSql.AppendLine("  INNER JOIN Manager M ON M.manager_id = MP.manager_id ");
            sbSql.AppendLine(") SUB ON SUB.deptor_id = D.deptor_id ");
            sbSql.AppendLine("WHERE D.inn = @inn");

            IDbCommand cmd = connection.CreateCommand();
            cmd.CommandText = sbSql.ToString();
            // The INN goes in as a typed parameter, not as part of the SQL text.
            Common.AddTypedParameter(cmd, "@inn", DbType.String, inn);

            return cmd;
        }

        private void ReadDebtorDuplicateInfoFromDataReaderByManager(DebtorDuplicateInfo ent, Guid managerId, IDataReader r)
        {
            this.ReadDebtorDuplicateInfoFromDataReader(ent, r);

            // Editing is granted only when the row carries both a procedure and a manager, and
            // that manager equals the requested one.
            if (ent.ManagerId != null && ent.ManProcId != null && managerId == ent.ManagerId.Value)
            {
                ent.DebtorPropsEditable = true;
            }

            // A NULL procedure id only arises from the LEFT JOIN when the debtor has no procedures
            // at all, so only such debtors are flagged deletable.
            if (ent.ManProcId == null)
            {
                ent.DebtorDeletable = true;
            }

            return;
        }


        /// <summary>
        /// Same per-debtor merge as the manager variant, but the editing rule depends on the user's
        /// role in the project group of each procedure.
        /// </summary>
        public IEnumerable<DebtorDuplicateInfo> GetDebtorsDuplicatesByUser(string inn, Guid userId)
        {
            IDbCommand cmd = this.GetDebtorsDuplicatesByInnForUserCommand(inn, userId);
            Dictionary<Guid, DebtorDuplicateInfo> resarr = new Dictionary<Guid, DebtorDuplicateInfo>();

            // Wrapping the already-created command in using disposes it even if ExecuteReader or a
            // read throws.
            using (cmd)
            {
                using (IDataReader r = cmd.ExecuteReader())
                {
                    while (r.Read())
                    {
                        DebtorDuplicateInfo ent = new DebtorDuplicateInfo();
                        this.ReadDebtorDuplicateInfoFromDataReaderByUser(ent, userId, r);

                        if (!resarr.ContainsKey(ent.DebtorId))
                        {
                            resarr.Add(ent.DebtorId, ent);
                        }
                        else if (ent.DebtorPropsEditable && !resarr[ent.DebtorId].DebtorPropsEditable)
                        {
                            resarr[ent.DebtorId] = ent;
                        }
                    }
                }
            }

            return resarr.Values.ToArray();
        }

        /// <summary>
        /// The roles are filtered to this user inside a nested LEFT JOIN. Procedures in groups
        /// where the user has no role still appear, with role_id NULL. If the user has several
        /// roles in one group, that procedure appears once per role.
        /// </summary>
        private IDbCommand GetDebtorsDuplicatesByInnForUserCommand(string inn, Guid userId)
        {
            StringBuilder sbSql = new StringBuilder();
            sbSql.AppendLine("SELECT D.deptor_id, SUB.manager_id, SUB.manproc_id, SUB.m_lastname, ");
            sbSql.AppendLine("SUB.m_firstname, SUB.m_middlename, D.name, D.fullname, SUB.role_id FROM Deptor D ");
            sbSql.AppendLine("LEFT JOIN ( ");
            sbSql.AppendLine("  SELECT MP.manproc_id, M.manager_id, MP.deptor_id, M.lastname as m_lastname, ");
            sbSql.AppendLine("  M.firstname as m_firstname, M.middlename as m_middlename, PGR.role_id FROM (ManagerProcedure MP ");
            sbSql.AppendLine("  INNER JOIN Manager M ON M.manager_id = MP.manager_id) ");
            sbSql.AppendLine("  LEFT JOIN ( ");
            sbSql.AppendLine("    SELECT role_id, project_group_id FROM ProjectGroupUserRole ");
            sbSql.AppendLine("    WHERE user_id = @user_id ");
            sbSql.AppendLine("  ) PGR ON PGR.project_group_id = MP.project_group_id ");
            sbSql.AppendLine(") SUB ON SUB.deptor_id = D.deptor_id ");
            sbSql.AppendLine("WHERE D.inn = @inn");

            IDbCommand cmd = connection.CreateCommand();
            cmd.CommandText = sbSql.ToString();
            Common.AddTypedParameter(cmd, "@user_id", DbType.Guid, userId);
            Common.AddTypedParameter(cmd, "@inn", DbType.String, inn);

            return cmd;
        }

        private void ReadDebtorDuplicateInfoFromDataReaderByUser(DebtorDuplicateInfo ent, Guid userId, IDataReader r)
        {
            // When role_id is NULL, the row falls back to 5. Only 1, 2 and 3 are in the access
            // list, so the fallback never grants editing.
            int roleDefaultValue = 5;
            int roleAdminValue = 1;
            int roleOperatorValue = 2;
            int roleReadOnlyValue = 3;
            this.ReadDebtorDuplicateInfoFromDataReader(ent, r);
            int roleId = roleDefaultValue;
            // The column is looked up by name, so this reader works only with the user query. The
            // manager query has no role_id column, and GetOrdinal would fail on it.
            var roleIdValue = r.GetValue(r.GetOrdinal("role_id"));
            if (roleIdValue == null || roleIdValue.Equals(DBNull.Value))
            {
                roleId = roleDefaultValue;
            }
            else
            {
                roleId = Convert.ToInt32(roleIdValue);
            }
            int[] accessRoles = { roleAdminValue, roleOperatorValue, roleReadOnlyValue };
            // Example: a row with a procedure, a manager and role_id 2 becomes editable. The same
            // row with role_id NULL stays non-editable.
            if (ent.ManagerId != null && ent.ManProcId != null && accessRoles.Contains(roleId))
            {
                ent.DebtorPropsEditable = true;
            }

            if (ent.ManProcId == null)
            {
                ent.DebtorDeletable = true;
            }
        }

        /// <summary>
        /// Fills the entity by column name rather than position, so either query's column set works
        /// and unmatched columns such as role_id are ignored. NULL columns are skipped, which
        /// leaves the entity's own defaults in place, for example no manager id on a debtor without
        /// procedures.
        /// </summary>
        private void ReadDebtorDuplicateInfoFromDataReader(DebtorDuplicateInfo ent, IDataReader r)
        {
            string m_lastname = "", m_firstname = "", m_middlename = "", denorm_name = "", denorm_fullname = "";

            for (int index = 0; index < r.FieldCount; index++)
            {
                if (r.IsDBNull(index))
                    continue;

                var columnName = r.GetName(index);

                switch (columnName)
                {
                    case "deptor_id":
                        Guid debtorId = r.GetGuid(index);
                        ent.DebtorId = debtorId;
                        break;
                    case "manager_id":
                        Guid managerId = r.GetGuid(index);
                        ent.ManagerId = managerId;
                        break;
                    case "manproc_id":
                        Guid manprocId = r.GetGuid(index);
                        ent.ManProcId = manprocId;
                        break;
                    case "m_lastname":
                        m_lastname = r.GetString(index);
                        break;
                    case "m_firstname":
                        m_firstname = r.GetString(index);
                        break;
                    case "m_middlename":
                        m_middlename = r.GetString(index);
                        break;
                    case "name":
                        denorm_name = r.GetString(index);
                        break;
                    case "fullname":
                        denorm_fullname = r.GetString(index);
                        break;
                }
            }

            // формирование ФИО управляющего и наименования должника
            if (ent.ManagerId != null)
            {
                // Last name followed by the initials, each with a dot. Example: "Smith", "John",
                // "Paul" gives "Smith J.P.". An empty middle name still leaves its dot, giving
                // "Smith J..".
                ent.ManagerName = string.Format("{0} {1}.{2}.", m_lastname, (m_firstname != null && m_firstname.Length > 0 ? m_firstname[0].ToString() : ""),
                                             (m_middlename != null && m_middlename.Length > 0 ? m_middlename[0].ToString() : "")).Trim();
            }

            // The short name is preferred and the full name is the fallback. If both are NULL or
            // empty, the result is the empty initial value.
            ent.DebtorName = !string.IsNullOrEmpty(denorm_name) ? denorm_name : denorm_fullname;
        }
    }
}
