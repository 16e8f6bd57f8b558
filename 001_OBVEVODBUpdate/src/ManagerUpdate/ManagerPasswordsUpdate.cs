/*
 * Encrypts stored service passwords for every manager. Update loads all managers through ManagerBO
 * and hands each row to CriptPasswords. CriptPasswords runs each non-empty password field through
 * Util.EncriptString and, if at least one changed, calls ExecuteUpdate to write all four password
 * columns of that manager with one UPDATE on the given connection. Each run encrypts whatever
 * values are currently stored.
 */
#region Using directives

using System;
using System.Data;
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.DBUpdate;
using OBVEVO.Common;

#endregion

namespace OBVEVO.DBUpdate.ManagerUpdate
{
    public class ManagerPasswordsUpdate
    {
        #region Vars

        private readonly ILog log = LogManager.GetLogger(typeof(ManagerPasswordsUpdate));

        #endregion

        #region Functions

        public void Update(IDbConnection connection)
        {
            log.InfoFormat("Шифруем пароли от сервисов  {0}--{1}", "3.97.2", "3.98.0");

            // Rows come from ManagerBO; the connection passed to Update is used only for the
            // writes in ExecuteUpdate.
            ManagerDS ds = ManagerBO.GetAll((IDbTransaction)null);
            foreach (ManagerDS.ManagerRow Manager in ds.Manager)
            {
                CriptPasswords(Manager , connection);
            }
        }

        /// <summary>
        /// Шифрует поля с паролями и обновляет их в БД
        /// </summary>
        static void CriptPasswords(ManagerDS.ManagerRow row, IDbConnection connection)
        {

            try
            {
                //показател будет ли обновлена запись в строке
                bool isUpdated = false;
                
                string elrolor_pswd = string.Empty;
                // A null or empty value is left alone and its local stays empty, which is what
                // ExecuteUpdate later receives for that column.
                if (!row.Isefir_pswdNull() && !string.IsNullOrEmpty(row.elrolor_pswd))
                {
                    elrolor_pswd = Util.EncriptString(row.elrolor_pswd);
                    // The row is changed in memory as well, but the DataSet is never saved; the
                    // database change comes only from ExecuteUpdate.
                    row.elrolor_pswd = elrolor_pswd;

                    isUpdated = true;
                }

                string analitics_pswd = string.Empty;
                if (!row.Isanalitics_pswdNull() && !string.IsNullOrEmpty(row.analitics_pswd))
                {
                    analitics_pswd = Util.EncriptString(row.analitics_pswd);
                    row.analitics_pswd = analitics_pswd;
                    isUpdated = true;
                    
                }

                string arbitr_pass = string.Empty;
                if (!row.Isarbitr_passNull() && !string.IsNullOrEmpty(row.arbitr_pass))
                {
                    arbitr_pass = Util.EncriptString(row.arbitr_pass);
                    row.arbitr_pass = arbitr_pass;
                    isUpdated = true;
                }
                
                string rsit_password = string.Empty;
                if (!row.Isrsit_passwordNull() && !string.IsNullOrEmpty(row.rsit_password))
                {
                    rsit_password = Util.EncriptString(row.rsit_password);
                    row.rsit_password = rsit_password;
                    isUpdated = true;
                }


                // Managers with no non-empty password get no UPDATE at all.
                if (isUpdated)
                    //Теперь необходимо сделать UPDATE только для одной записи в таблице, для
                    //этого используем ManagerRow и SQLcommand , чтобы UPDATE был только для 
                    //записи в таблице
                    ExecuteUpdate(row.manager_id, 
                        elrolor_pswd, 
                        analitics_pswd, 
                        arbitr_pass,
                        rsit_password, 
                        connection);

            }
            catch (Exception ex)
            {
                // This also wraps failures from ExecuteUpdate, so one failing manager stops the
                // loop in Update for all later managers.
                throw new Exception("Ошибка при шифровании паролей", ex);
            }
        }

        /// <summary>
        /// Выполняет запрос к базе для обновления паролей в БД
        /// </summary>
        static void ExecuteUpdate(Guid manager_id, 
            string newElrolor_pswd ,
            string newAnaliticsPswd, 
            string newArbitPass, 
            string newRsitPassword,
            IDbConnection conn)
        {
            try
            {
                // The WHERE on manager_id limits the statement to one row, and the values are
                // bound as parameters rather than inlined.
                IDbCommand cmd = conn.CreateCommand();
                cmd.CommandText =
                    "UPDATE Manager SET " +
                    "elrolor_pswd=@new_elrolor_pswd, " +
                    "analitics_pswd=@new_analitics_pswd, " +
                    "arbitr_pass=@new_arbitr_pass, " +
                    "rsit_password=@new_rsit_password " +
                    "WHERE manager_id=@manager_id";
                // Locals for skipped fields are still passed, as DBCommon.DBValue of an empty
                // string, so every executed UPDATE sets all four columns.
                cmd.AddWithValue("@new_elrolor_pswd", DBCommon.DBValue(newElrolor_pswd));
                cmd.AddWithValue("@new_analitics_pswd", DBCommon.DBValue(newAnaliticsPswd));
                cmd.AddWithValue("@new_arbitr_pass", DBCommon.DBValue(newArbitPass));
                cmd.AddWithValue("@new_rsit_password", DBCommon.DBValue(newRsitPassword));
                cmd.AddWithValue("@manager_id", DBCommon.DBValue(manager_id));
                cmd.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении паролей в БД", ex);
            }
        }

        #endregion
    }
}
