/*
 * Sets has_pinned_file on mail records whose storage folder on disk contains files. The public
 * Update stores the caller's connection and transaction, which every later query and adapter uses,
 * and the scan then loads the Manager, MailIn, MailOut and MailOther tables into memory. For each
 * manager it resolves a root folder. Under each subfolder of that root it looks for a BASE_DIR
 * folder with one folder per mail type, each holding one folder per record named by its mail_id.
 * Matching rows are flagged in memory, and after the whole scan only that flag is written back to
 * the three tables; the caller owns commit or rollback.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using OBVEVO.Common;
using OBVEVO.Data;
using static OBVEVO.Data.DBCommon;
using OBVEVO.Data.DAO.Mail;
using log4net;

namespace OBVEVO.DBUpdate.MailUpdate
{
    public class MailUpdate32103to3220
    {
        private readonly ILog log = LogManager.GetLogger(typeof(MailUpdate32103to3220));

        /// <summary>
        /// These are set by the public Update before anything else runs; every read and write below
        /// depends on them, so the private Update must not be called first.
        /// </summary>
        private IDbConnection conn;
        private IDbTransaction trans;

        /// <summary>
        /// Expected layout: manager root, then any subfolder, then BASE_DIR, then a type folder,
        /// then a folder named by the mail_id that holds the files.
        /// </summary>
        private const string BASE_DIR = "Корреспонденция";

        /// <summary>
        /// Each dataset is loaded once before the scan, changed in memory by AddFilesToTabPages and
        /// written back at the end; the scan only sets a flag and never adds or removes rows.
        /// </summary>
        private MailDS mailInDs;
        private MailOutDS mailOutDs;
        private MailOtherDS mailOtherDs;

        /// <summary>
        /// Метод обновления до версии 3.220
        /// </summary>
        /// <param name="connection"></param>
        /// <param name="updateTrans"></param>
        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            log.InfoFormat("Начало обновления делопроизводства версии {0}", "3.210.3 -- 3.220");

            conn = connection;
            trans = updateTrans;

            Update();
        }

        /// <summary>
        /// Собственно процесс обновления
        /// </summary>
        private void Update()
        {
            var managers = Managers();

            // The datasets must be filled before the folder scan, because the scan looks rows up
            // in them.
            mailInDs = MailIns();
            mailOutDs = MailOuts();
            mailOtherDs = MailOthers();

            // Managers are processed one after another against the same in-memory datasets, so a
            // record found under the folders of several managers is simply flagged again.
            foreach (ManagerDS.ManagerRow manRow in managers.Manager)
            {
                var mailRoot = GetDirName(manRow);

                // A manager whose root folder does not exist is skipped without error.
                if (Directory.Exists(mailRoot))
                {
                    var dir = new DirectoryInfo(mailRoot);
                    foreach (var subDir in dir.GetDirectories())
                    {
                        var subMailDir = Path.Combine(subDir.FullName, BASE_DIR);

                        if (!Directory.Exists(subMailDir))
                            continue;

                        AddFilesToTabPages(subMailDir, MailTypeEnum.MailIn);
                        AddFilesToTabPages(subMailDir, MailTypeEnum.MailOut);
                        AddFilesToTabPages(subMailDir, MailTypeEnum.MailAgreement);
                        AddFilesToTabPages(subMailDir, MailTypeEnum.MailOrder);
                        AddFilesToTabPages(subMailDir, MailTypeEnum.MailOther);
                    }
                }
            }

            //  сохраняем изменения в БД
            UpdateMailIn();
            // Each write runs inside the caller's transaction; this class neither commits nor
            // rolls back.
            UpdateMailOut();
            UpdateMailOther();
        }

        /// <summary>
        /// Обходим папки вкладки выбранного типа и отмечаем письма, в папках которых есть файлы
        /// </summary>
        /// <param name="subMailDir"></param>
        /// <param name="mailType"></param>
        private void AddFilesToTabPages(string subMailDir, MailTypeEnum mailType)
        {
            // An unknown type yields an empty path, and the method then does nothing.
            var tabDir = GetTabDirClassic(subMailDir, mailType);
            if (!String.IsNullOrEmpty(tabDir))
            {
                if (Directory.Exists(tabDir))
                {
                    var dirTab = new DirectoryInfo(tabDir);

                    // Each direct subfolder of the type folder is treated as the folder of one
                    // record, named by its mail_id.
                    var dirs32 = dirTab.GetDirectories();
                    for (var i = 0; i < dirs32.Length; i++)
                    {
                        var currentDir = dirs32[i];
                        // GetFiles lists only files directly inside the folder, so a mail folder
                        // that holds only subfolders does not count as having a pinned file.
                        if (currentDir.GetFiles().Count() > 0)
                        {
                            //Проставляем письму признак "закрепленного" файла
                            switch (mailType)
                            {
                                case MailTypeEnum.MailIn:

                                    #region Добавляем файл из выбранной вкладки

                                    // The folder name is compared character for character with
                                    // Guid.ToString(), which gives the lowercase hyphenated form;
                                    // a folder named in uppercase or wrapped in braces finds no
                                    // row, and a folder with no matching record is ignored.
                                    var mailIn = mailInDs.MailIn
                                        .FirstOrDefault(row => row.mail_id.ToString() == currentDir.Name);

                                    if (mailIn != null)
                                        mailIn.has_pinned_file = true;

                                    #endregion

                                    break;
                                case MailTypeEnum.MailOut:

                                    #region Добавляем файл из выбранной вкладки

                                    var mailOut = mailOutDs.MailOut
                                        .FirstOrDefault(row => row.mail_id.ToString() == currentDir.Name);

                                    if (mailOut != null)
                                        mailOut.has_pinned_file = true;

                                    #endregion

                                    break;
                                // These three types share the MailOther table, so the same mail_id
                                // found under any of their folders flags the same row.
                                case MailTypeEnum.MailAgreement:
                                case MailTypeEnum.MailOrder:
                                case MailTypeEnum.MailOther:

                                    #region Добавляем файл из выбранной вкладки

                                    var mailOther = mailOtherDs.MailOther
                                        .FirstOrDefault(row => row.mail_id.ToString() == currentDir.Name);

                                    if (mailOther != null)
                                        mailOther.has_pinned_file = true;

                                    #endregion

                                    break;
                            }
                        }
                    }
                }
            }
        }

        #region Чтение папки по имени за v2

        /// <summary>
        /// Получаем папку для управляющей компании
        /// </summary>
        /// <param name="manager">Выбранная УК</param>
        /// <returns>Путь до папки управляющей компании</returns>
        private string GetDirName(ManagerDS.ManagerRow manager)
        {
            // For a null manager the empty result makes Directory.Exists return false in the
            // caller, so nothing is scanned.
            if (manager == null)
                return String.Empty;

            // A filestorage value is used as the folder name exactly as stored, without the
            // character cleanup applied to the fallback name.
            if (!manager.IsfilestorageNull() && !String.IsNullOrEmpty(manager.filestorage))
                return Path.Combine(Settings.Instance.AConnectedFMRoot, manager.filestorage);

            // The fallback folder name is a fixed prefix, the last name, a space, then the first
            // letters of the first and middle names when present; for example, last name Abc,
            // first name Def and middle name Ghi give the prefix followed by "Abc DG".
            var sbNull = new StringBuilder();
            sbNull.Append("Документы ");
            sbNull.AppendFormat("{0} ", manager.lastname);
            // The first initial is added only when firstname is not empty.
            if (!manager.IsfirstnameNull() && !String.IsNullOrEmpty(manager.firstname))
                sbNull.Append(manager.firstname[0]);
            if (!manager.IsmiddlenameNull() && !String.IsNullOrEmpty(manager.middlename))
            {
                sbNull.Append(manager.middlename[0]);
            }

            //  Все строки нужно почистить, так как должно быть валидным имя папки
            sbNull.Replace('«'.ToString(), "");
            sbNull.Replace('»'.ToString(), "");
            // Path separators become hyphens so the name stays a single folder level; for example,
            // "A/B?" becomes "A-B_".
            sbNull.Replace("\\", "-");
            sbNull.Replace("/", "-");
            sbNull.Replace("<", " ");
            sbNull.Replace(">", " ");
            sbNull.Replace("?", "_");
            sbNull.Replace("\"", "");
            sbNull.Replace("|", " ");
            sbNull.Replace(":", " ");
            sbNull.Replace("*", "-");

            // Both branches place the manager folder directly under the configured
            // AConnectedFMRoot.
            return Path.Combine(Settings.Instance.AConnectedFMRoot, sbNull.ToString());
        }

        /// <summary>
        /// Получаем папку для типа вложенного файла
        /// </summary>
        /// <param name="rootDir">Root для всех папок</param>
        /// <param name="mailType">Тип письма (входящее, исходящее, договор, приказ, прочее)</param>
        /// <returns>Папка файла по его типу</returns>
        private string GetTabDirClassic(string rootDir, MailTypeEnum mailType)
        {
            switch (mailType)
            {
                case MailTypeEnum.MailIn:
                    return Path.Combine(rootDir, "Входящие");
                case MailTypeEnum.MailOut:
                    return Path.Combine(rootDir, "Исходящие");
                case MailTypeEnum.MailAgreement:
                    return Path.Combine(rootDir, "Договоры");
                case MailTypeEnum.MailOrder:
                    return Path.Combine(rootDir, "Приказы");
                case MailTypeEnum.MailOther:
                    return Path.Combine(rootDir, "Прочие");
                // Unknown types fall through to an empty string, which AddFilesToTabPages treats
                // as nothing to scan.
                default:
                    return string.Empty;
            }
        }

        #endregion

        #region Работа с датасетами

        /// <summary>
        /// Получаем список УК
        /// </summary>
        /// <returns>Изстройка таблицы Manager</returns>
        private ManagerDS Managers()
        {
            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "SELECT * FROM Manager";
                    cmd.Transaction = trans;

                    var dAdapter = conn.GetAdapter();
                    // Mapping the adapter's default "Table" name to "Manager" makes Fill load rows
                    // into the typed Manager table instead of creating a new table.
                    dAdapter.TableMappings.Add("Table", "Manager");
                    dAdapter.SelectCommand = cmd;
                    var dsList = new ManagerDS();
                    dAdapter.Fill(dsList);
                    // The dataset is returned from inside the using block; only the command is
                    // disposed, and the filled rows stay usable.
                    return dsList;
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении списка управляющих", ex);
            }
        }

        /// <summary>
        /// Получаем список входящих для делопроизводства 
        /// </summary>
        /// <returns>Изстройка таблицы MailIn</returns>
        private MailDS MailIns()
        {
            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "SELECT * FROM MailIn";
                    cmd.Transaction = trans;

                    var dAdapter = conn.GetAdapter();
                    dAdapter.SelectCommand = cmd;
                    // This follows the same pattern as Managers: the mapping directs Fill into the
                    // typed MailIn table, and it is read only when Fill runs, so setting it after
                    // SelectCommand makes no difference.
                    dAdapter.TableMappings.Add("Table", "MailIn");

                    var dsList = new MailDS();
                    dAdapter.Fill(dsList);
                    return dsList;
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении входящих из делопроизводства", ex);
            }
        }

        /// <summary>
        /// Получаем список исходящих для делопроизводства 
        /// </summary>
        /// <returns>Изстройка таблицы MailOut</returns>
        private MailOutDS MailOuts()
        {
            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "SELECT * FROM MailOut";
                    cmd.Transaction = trans;

                    var dAdapter = conn.GetAdapter();
                    dAdapter.SelectCommand = cmd;
                    dAdapter.TableMappings.Add("Table", "MailOut");

                    var dsList = new MailOutDS();
                    dAdapter.Fill(dsList);
                    return dsList;
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении исходящих из делопроизводства", ex);
            }
        }

        /// <summary>
        /// Получаем список договоров, приказов и прочих для делопроизводства 
        /// </summary>
        /// <returns>Изстройка таблицы MailOther</returns>
        private MailOtherDS MailOthers()
        {
            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "SELECT * FROM MailOther";
                    cmd.Transaction = trans;

                    var dAdapter = conn.GetAdapter();
                    dAdapter.SelectCommand = cmd;
                    // The MailOther table receives the agreement, order and other records that the
                    // scan flags under three different type folders.
                    dAdapter.TableMappings.Add("Table", "MailOther");

                    var dsList = new MailOtherDS();
                    dAdapter.Fill(dsList);
                    return dsList;
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении договоров, приказов и прочих из делопроизводства", ex);
            }
        }

        #endregion

        #region Обновление таблиц в БД

        /// <summary>
        /// Обновляем таблицу входящих 
        /// </summary>
        /// <param name="tran"></param>
        private void UpdateMailIn(IDbTransaction tran = null)
        {
            try
            {
                var dAdapter = conn.GetAdapter();
                // The mapping lets Update(DataSet) find the MailIn table under the default source
                // name; the adapter then sends each modified row through UpdateCommand.
                dAdapter.TableMappings.Add("Table", "MailIn");

                dAdapter.UpdateCommand = GetMailInAmendmentsCmd();
                // The command is attached to the shared trans field, so this write is part of the
                // caller's transaction.
                dAdapter.UpdateCommand.Transaction = trans;

                // Only an UpdateCommand is set, which is enough because the scan only modifies
                // existing rows.
                dAdapter.Update(mailInDs);
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении входящих в делопроизводстве", ex);
            }
        }

        /// <summary>
        /// Обновляем таблицу исходящих 
        /// </summary>
        /// <param name="tran"></param>
        private void UpdateMailOut(IDbTransaction tran = null)
        {
            try
            {
                var dAdapter = conn.GetAdapter();
                dAdapter.TableMappings.Add("Table", "MailOut");

                dAdapter.UpdateCommand = GetMailOutUpdCmd();
                dAdapter.UpdateCommand.Transaction = trans;

                // MailOut rows changed by the scan are written the same way as MailIn rows.
                dAdapter.Update(mailOutDs);
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении исходящих в делопроизводстве", ex);
            }
        }

        /// <summary>
        /// Обновляем таблицу договоров, приказов и прочих
        /// </summary>
        /// <param name="tran"></param>
        private void UpdateMailOther(IDbTransaction tran = null)
        {
            try
            {
                var dAdapter = conn.GetAdapter();
                dAdapter.TableMappings.Add("Table", "MailOther");

                dAdapter.UpdateCommand = GetMailOtherUpdCmd();
                dAdapter.UpdateCommand.Transaction = trans;

                // MailOther rows flagged under any of its three type folders are written in this
                // single pass.
                dAdapter.Update(mailOtherDs);
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении договоров, приказов и прочих в делопроизводстве", ex);
            }
        }

        /// <summary>
        /// Query для обновления таблицы входящих
        /// </summary>
        /// <returns></returns>
        private IDbCommand GetMailInAmendmentsCmd()
        {
            IDbCommand cmd = conn.CreateCommand();
            // Only has_pinned_file is written, keyed by mail_id, so other columns stay as they are
            // in the database even though whole rows were loaded.
            cmd.CommandText = "UPDATE MailIn SET " +
                              "has_pinned_file = @has_pinned_file" +
                              " WHERE mail_id = @mail_id";
            cmd.AddParameterWithoutValue("@has_pinned_file", DbType.Boolean, 0, "has_pinned_file");
            cmd.AddParameterWithoutValue("@mail_id", DbType.Guid, 0, "mail_id");
            return cmd;
        }

        /// <summary>
        /// Query для обновления таблицы исходящих
        /// </summary>
        /// <returns></returns>
        private IDbCommand GetMailOutUpdCmd()
        {
            IDbCommand cmd = conn.CreateCommand();
            // This is the same single-column update as for MailIn, applied to MailOut.
            cmd.CommandText = "UPDATE MailOut SET " +
                              "has_pinned_file = @has_pinned_file" +
                              " WHERE mail_id = @mail_id";
            cmd.AddParameterWithoutValue("@has_pinned_file", DbType.Boolean, 0, "has_pinned_file");
            cmd.AddParameterWithoutValue("@mail_id", DbType.Guid, 0, "mail_id");
            return cmd;
        }

        /// <summary>
        /// Query для обновления таблицы договоров, приказов и прочих
        /// </summary>
        /// <returns></returns>
        private IDbCommand GetMailOtherUpdCmd()
        {
            IDbCommand cmd = conn.CreateCommand();
            // This is the same single-column update, applied to the MailOther table shared by
            // agreements, orders and other records.
            cmd.CommandText = "UPDATE MailOther SET " +
                              "has_pinned_file = @has_pinned_file" +
                              " WHERE mail_id = @mail_id";
            cmd.AddParameterWithoutValue("@has_pinned_file", DbType.Boolean, 0, "has_pinned_file");
            cmd.AddParameterWithoutValue("@mail_id", DbType.Guid, 0, "mail_id");
            return cmd;
        }

        #endregion
    }
}
