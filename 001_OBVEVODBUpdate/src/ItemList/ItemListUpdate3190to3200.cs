/*
 * Sets has_pinned_file to true for ItemList rows whose photo folder on disk holds at least one
 * file that does not end in ".bnd". It loads every manager, derives each manager's documents
 * folder under Settings.Instance.AConnectedFMRoot, and takes each subfolder there as a debtor
 * folder. Inside each debtor's "Фотографии" folder, every child folder name is read as an item id.
 * Errors for a single item folder are logged and skipped, while errors elsewhere are wrapped and
 * rethrown. The flag is only ever set to true, never cleared.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;

using log4net;

using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Model;

namespace OBVEVO.DBUpdate.ItemList
{
    /// <summary>
    /// Производит обновление таблиц до версии 3.200
    /// </summary>
    public class ItemListUpdate3190to3200
    {
        private readonly ILog log = LogManager.GetLogger(typeof(ItemListUpdate3190to3200));

        /// <summary>
        /// выполнить обновление
        /// </summary>
        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            log.InfoFormat("Start update item list verson {0}", "3.190.0 -- 3.200.0");

            UpdateItemListPinnedFile(connection, updateTrans);
        }

        /// <summary>
        /// Обновить признак наличия прикрепленных файлов по папкам фотографий
        /// </summary>
        private void UpdateItemListPinnedFile(IDbConnection connection, IDbTransaction updateTrans)
        {
            try
            {
                ManagerDS manager = GetManagers(connection, updateTrans);
                List<string> foldersPaths = new List<string>();

                foreach (ManagerDS.ManagerRow managerRow in manager.Manager)
                {
                    foldersPaths.Add(
                        GetManagerFolder(connection, updateTrans, managerRow));
                }

                List<string> allDebtorsPath = new List<string>();

                foreach (var documentPath in foldersPaths)
                {
                    // Managers whose folder does not exist are skipped; a null manager yields an
                    // empty path, for which Directory.Exists returns false.
                    if (Directory.Exists(documentPath))
                    {
                        allDebtorsPath.AddRange(Directory.GetDirectories(documentPath));
                    }
                }

                foreach (var debtorPath in allDebtorsPath)
                {
                    string photoPath = Path.Combine(debtorPath, "Фотографии");
                    if (Directory.Exists(photoPath))
                    {
                        string[] debtorsPhotoPath = Directory.GetDirectories(photoPath);
                        foreach (var obj in debtorsPhotoPath)
                        {
                            // Only the folder's own files are counted. A folder holding nothing
                            // but ".bnd" files counts as empty. The check is case-sensitive, so a
                            // ".BND" file still counts as a pinned file.
                            if (Directory.GetFiles(obj, "*.*", SearchOption.TopDirectoryOnly)
                                    .Where(d => !d.EndsWith(".bnd")).Count()
                                > 0)
                            {
                                try
                                {
                                    // The folder name must parse as a Guid; any other name throws
                                    // FormatException, which is logged so the scan moves on to the
                                    // next folder. A valid Guid with no matching row updates zero
                                    // rows without error.
                                    Guid guid = new Guid(Path.GetFileName(obj));
                                    UpdateItemListPinnedFile(connection, updateTrans, guid);
                                }
                                catch (ArgumentNullException ex)
                                {
                                    log.Error("Входная строка равна null", ex);
                                }
                                catch (FormatException ex)
                                {
                                    log.Error("Входная строка имеет неверный формат", ex);
                                }
                                catch (Exception ex)
                                {
                                    // BOException from the database update is also only logged
                                    // here, so one failing item does not stop the others.
                                    log.Error(ex);
                                }
                            }
                        }
                    }
                }
            }
            catch (ArgumentNullException ex)
            {
                throw new ArgumentNullException("Ошибка при обновлении данных таблицы конкурсной массы до версии 3.20, входная строка равна null", ex);
            }
            catch (FormatException ex)
            {
                throw new FormatException("Ошибка при обновлении данных таблицы конкурсной массы до версии 3.20, входная строка имеет неверный формат", ex);
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении данных таблицы конкурсной массы до версии 3.20", ex);
            }
        }

        /// <summary>
        /// Получить список всех управляющих
        /// </summary>
        private ManagerDS GetManagers(IDbConnection connection, IDbTransaction updateTrans)
        {
            const string query = "SELECT * FROM Manager";
            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = query;
                    command.Transaction = updateTrans;
                    IDbDataAdapter adapter = connection.GetAdapter();
                    // Maps the adapter's default "Table" result to the typed Manager table, so
                    // Fill populates manager.Manager instead of adding a new table.
                    adapter.TableMappings.Add("Table", "Manager");
                    adapter.SelectCommand = command;
                    ManagerDS ds = new ManagerDS();
                    adapter.Fill(ds);
                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении списка управляющих", ex);
            }
        }

        /// <summary>
        /// обновить поле наличия прикрепленных файлов
        /// </summary>
        private void UpdateItemListPinnedFile(IDbConnection connection, IDbTransaction updateTrans, Guid itemId)
        {
            const string query = "UPDATE ItemList SET has_pinned_file = @has_pinned_file WHERE item_id = @item_id";
            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = query;
                    command.Transaction = updateTrans;

                    command.AddWithValue("@has_pinned_file", true);
                    command.AddWithValue("@item_id", itemId);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Ошибка при обновлении признака о наличии прикрепленных файлов", ex);
            }
        }

        /// <summary>
        /// получить путь к папке управляющего
        /// </summary>
        private string GetManagerFolder(IDbConnection connection, IDbTransaction updateTrans, ManagerDS.ManagerRow manager)
        {
            if (manager == null) return string.Empty;

            // если папка уже задана
            if (!manager.IsfilestorageNull() &&
                !string.IsNullOrEmpty(manager.filestorage))
            {
                return Path.Combine(Settings.Instance.AConnectedFMRoot, manager.filestorage);
            }

            // если не задано, формируем стандартно
            StringBuilder managerFolder = new StringBuilder();
            managerFolder.Append("Документы ");
            managerFolder.AppendFormat("{0} ", manager.lastname);
            managerFolder.Append(manager.firstname[0]);
            if (!manager.IsmiddlenameNull() && !string.IsNullOrEmpty(manager.middlename))
            {
                managerFolder.Append(manager.middlename[0]);
            }

            // Characters that Windows does not allow in file names are removed or replaced, along
            // with « and ». This keeps the built name consistent with folder names created
            // elsewhere under the same rule.
            managerFolder.Replace("«", "");
            managerFolder.Replace("»", "");
            managerFolder.Replace(@"\", "-");
            managerFolder.Replace("/", "-");
            managerFolder.Replace("<", " ");
            managerFolder.Replace(">", " ");
            managerFolder.Replace("?", "_");
            managerFolder.Replace("\"", "");
            managerFolder.Replace("|", " ");
            managerFolder.Replace(":", " ");
            managerFolder.Replace("*", "-");

            return Path.Combine(Settings.Instance.AConnectedFMRoot,
                managerFolder.ToString());
        }
    }
}
