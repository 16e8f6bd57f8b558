/*
 * Flags account transactions that have files attached on disk by walking each manager's storage
 * folder and setting has_pinned_file in the database. All Manager rows are loaded, and each row is
 * turned into a storage root by GetManagerFilestoragePath. Below every root the code walks the
 * layout <sub-folder>/Денежные операции/<date folder>/<transaction folder>. A transaction folder
 * counts as having a file when it holds any file not ending in ".bnd". Its folder name is parsed
 * as the transaction Guid and passed to UpdateAccountTransaction. Every query and update runs on
 * the caller's connection inside the caller's transaction.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using OBVEVO.Data;
using log4net;
using OBVEVO.Common;
using System.IO;

namespace OBVEVO.DBUpdate.AccountTransaction
{
    /// <summary>
    /// Оновлення даних до версії 3.20
    /// </summary>
    public class AccountTransactionUpdate3190to3200
   {
        private readonly ILog log = LogManager.GetLogger(typeof(AccountTransactionUpdate3190to3200));

        /// <summary>
        /// Обновляет данные транзакций расчетных счетов
        /// </summary>
        /// <param name="connection"></param>
        /// <param name="updateTrans"></param>
        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            log.InfoFormat("Start update account transaction verson {0}", "3.190.0 -- 3.200.0");
            UpdateAccountTransactions(connection, updateTrans);
        }

        /// <summary>
        /// Обновляет данные транзакций расчетных счетов
        /// Обновляет признак наличия прикрепленных файлов
        /// для транзакций данного типа:
        /// (1 - Поступление, 2 - Списание, 3 - Вознаграждение, 4 - Возмещение расходов)
        /// </summary>
        /// <param name="con"></param>
        /// <param name="trans"></param>
        private void UpdateAccountTransactions(IDbConnection con, IDbTransaction trans)
        {
            try
            {
                // Reads every Manager row into a typed DataSet, so each manager yields one storage
                // root below.
                ManagerDS managerDS = LoadManagersData(con, trans);//загружаем данные по УП

                List<string> managersFilestorages = new List<string>();//для хранения коллекции всех возможных путей к папкам УП
                foreach (ManagerDS.ManagerRow managerRow in managerDS.Manager)
                {
                    // One path per manager row, in table order; a null row gives an empty string,
                    // which the existence check below then skips.
                    managersFilestorages.Add(GetManagerFilestoragePath(con, trans, managerRow));
                }

                List<string> lstSubDirectories = new List<string>();//коллекция всех вложенных папок
                foreach (string subFolder in managersFilestorages)
                {
                    // Roots not present on disk, including the empty string, are skipped, so
                    // managers without a folder add nothing.
                    if (Directory.Exists(subFolder))
                    {
                        // Only the immediate sub-folders of each root are collected; deeper levels
                        // are reached by the nested loops below.
                        lstSubDirectories.AddRange(Directory.GetDirectories(subFolder));
                    }
                }

                foreach (string dir in lstSubDirectories)//обходим всех УП
                {
                    string[] subDirectories = Directory.GetDirectories(dir);//получаем коллекцию процедур банкротства для текущего УП
                    string subFolder = Path.Combine(dir, "Денежные операции");//получаем путь к папке согласно новой структуре папок
                    // A sub-folder without "Денежные операции" holds no payment data and is passed
                    // over.
                    if (!Directory.Exists(subFolder))//проверяем наличие папки на диске
                    {
                        continue;
                    }
                    string[] paymentDir = Directory.GetDirectories(subFolder);//получаем список дат платежей
                    foreach (string calendarDateTime in paymentDir)//обходим все даты платежей
                    {
                        string[] dirs = Directory.GetDirectories(calendarDateTime);//получаем список папок со списанием/_1/2.../
                        foreach (string tran in dirs)//обходим все списания/_1/2...
                        {
                            //если был добавлен файл в папку списания, то проставляем признак наличия прикрепленного файла
                            if (Directory.GetFiles(tran, "*.*", SearchOption.TopDirectoryOnly).Where(x => !x.EndsWith(".bnd")).Count() > 0)
                            {
                                // Only folders with at least one file not ending in ".bnd" get
                                // here. For example, a folder holding just "a.bnd" is skipped,
                                // while one holding "a.bnd" and "scan.pdf" is flagged.
                                try
                                {
                                    // The transaction folder's own name must be a Guid string. Any
                                    // other name throws FormatException, which is logged below.
                                    var id = new Guid(Path.GetFileName(tran));

                                    // If no AccountTransaction row has this id, the UPDATE affects
                                    // zero rows and the loop simply goes on.
                                    this.UpdateAccountTransaction(con, trans, id);
                                }
                                catch (ArgumentNullException ex)
                                {
                                    log.Error("Входная строка равна null", ex);
                                }
                                catch (FormatException fe)
                                {
                                    log.Error("Входная строка имеет неверный формат", fe);
                                }
                                catch (Exception ex)
                                {
                                    // Any other per-folder failure, including the BOException from
                                    // UpdateAccountTransaction, is only logged, so one bad folder
                                    // does not stop the rest of the scan.
                                    log.Error(ex);
                                }
                            }
                        }
                    }
                }


            }
            catch (ArgumentNullException ex)
            {
                // Failures outside the per-folder block, such as loading managers or listing
                // directories, abort the whole update. They are rethrown with a message naming
                // version 3.20, and ArgumentNullException and FormatException keep their type.
                throw new ArgumentNullException("Ошибка при обновлении данных движения денежных средств до версии 3.20, входная строка равна null", ex);
            }
            catch (FormatException ex)
            {
                throw new FormatException("Ошибка при обновлении данных движения денежных средств до версии 3.20, входная строка имеет неверный формат", ex);
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении данных движения денежных средств до версии 3.20", ex);
            }
        }

        /// <summary>
        /// Fills a ManagerDS with the whole Manager table. The "Table" to "Manager" mapping sends
        /// the adapter's default result set into managerDS.Manager.
        /// </summary>
        private ManagerDS LoadManagersData(IDbConnection con, IDbTransaction trans)
        {
            string sql = @"SELECT * FROM Manager";
            try
            {
                using (IDbCommand cmd = con.CreateCommand())
                {
                    cmd.CommandText = sql;
                    cmd.Transaction = trans;
                    IDbDataAdapter da = con.GetAdapter();
                    da.TableMappings.Add("Table", "Manager");
                    da.SelectCommand = cmd;
                    ManagerDS ds = new ManagerDS();
                    da.Fill(ds);
                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new BOException(@"Произошла ошибка при получении списка управляющих", ex);
            }
        }

        /// <summary>
        /// Сохраняет признак наличия прикрепленных файлов
        /// </summary>
        /// <param name="con"></param>
        /// <param name="trans"></param>
        /// <param name="tranId">Ид-р транзакции</param>
        private void UpdateAccountTransaction(IDbConnection con, IDbTransaction trans, Guid tranId)
        {
            // The flag is only ever set to true here and never cleared, so running the scan again
            // cannot unset transactions flagged earlier.
            string update = @"UPDATE AccountTransaction SET has_pinned_file = @has_pinned_file WHERE transaction_id = @transaction_id";

            try
            {
                using (IDbCommand cmd = con.CreateCommand())
                {
                    cmd.CommandText = update;
                    cmd.Transaction = trans;
                    cmd.AddWithValue("@has_pinned_file", true);
                    cmd.AddWithValue("@transaction_id", tranId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new BOException(@"Ошибка при обновлении признака о наличии прикрепленных файлов", ex);
            }
        }

        /// <summary>
        /// Builds a manager's storage root under Settings.Instance.AConnectedFMRoot, from the
        /// filestorage column when it is set and from the manager's name otherwise.
        /// </summary>
        private string GetManagerFilestoragePath(IDbConnection con, IDbTransaction trans, ManagerDS.ManagerRow row)
        {
            if (row == null)
                return string.Empty;

            if (!row.IsfilestorageNull() && !string.IsNullOrEmpty(row.filestorage))
            {
                return Path.Combine(Settings.Instance.AConnectedFMRoot, row.filestorage);
            }

            // The folder name is "Документы " + last name + space + initials. For example, Иванов
            // / Петр / Сергеевич gives "Документы Иванов ПС", and with no middle name it gives
            // "Документы Иванов П". An empty first name throws IndexOutOfRangeException.
            StringBuilder builder = new StringBuilder();
            builder.Append("Документы ");

            builder.AppendFormat(@"{0} ", row.lastname);
            builder.Append(row.firstname[0]);
            if (!row.IsmiddlenameNull() && !string.IsNullOrEmpty(row.middlename))
            {
                builder.Append(row.middlename[0]);
            }
            // Guillemets and double quotes are removed, and the characters Windows forbids in file
            // names are replaced. For example, a last name "А/Б" becomes "А-Б" and "x:y" becomes
            // "x y".
            builder.Replace('«'.ToString(), "");
            builder.Replace('»'.ToString(), "");

            builder.Replace(@"\", "-");
            builder.Replace(@"/", "-");
            builder.Replace("<", " ");
            builder.Replace(">", " ");
            builder.Replace("?", "_");
            builder.Replace("\"", "");
            builder.Replace("|", " ");
            builder.Replace(":", " ");
            builder.Replace("*", "-");

            return Path.Combine(Settings.Instance.AConnectedFMRoot, builder.ToString());
        }
   }
}
