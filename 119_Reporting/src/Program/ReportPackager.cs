/*
 * Entry point of the diagnostics tool. It runs a fixed list of report tasks that each write text
 * files into one shared temporary folder, then packs every file in that folder into diagnostic.zip
 * in the system temp directory and deletes the folder. Providers builds the task list on first
 * use, giving every task the same folder path, and CollectAndPackage runs the tasks in list order
 * before packaging. Main wraps the whole run, logs any failure, tries the folder cleanup in its
 * finally block and logs the elapsed time.
 */
namespace Program
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.IO;
    using System.IO.Packaging;

    /// <summary>
    /// Класс запускает процесс сбора информации о окружении
    /// </summary>
    internal class ReportPackager
    {
        /// <summary>
        /// The logger
        /// </summary>
        private static readonly log4net.ILog Log = log4net.LogManager.GetLogger(typeof(ReportPackager));

        /// <summary>
        /// The items tmp
        /// </summary>
        private static IList<global::Tasks.ReportTask> m_itemsTmp = new List<global::Tasks.ReportTask>();

        /// <summary>
        /// The директория для сбора информации
        /// </summary>
        private static readonly string Provider_Path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());

        /// <summary>
        /// The имя выходного файла с информацией о АРМ
        /// </summary>
        private static readonly string m_paramZip = "diagnostic.zip";

        /// <summary>
        /// относительный уникальный адрес в OPC пакете
        /// </summary>
        private static readonly string Provider_RelationshipType = "http://schemas.microsoft.com/opc/2006/sample/document";

        /// <summary>
        /// Gets information lazy.
        /// </summary>
        private static IList<global::Tasks.ReportTask> Providers
        {
            get
            {
                // The static list is filled only while it is empty, so the tasks are created once
                // per process and later reads return the same instances.
                if (m_itemsTmp.Count == 0)
                {
                    // All tasks get the same Provider_Path, a GUID-named folder under the temp
                    // path computed once per process, and run in the order listed. Their output
                    // files sit side by side, so a task that reuses another's file name replaces
                    // the earlier file.
                    m_itemsTmp.Add(new global::Reporting.AmaInfoReport(Provider_Path));
                    m_itemsTmp.Add(new global::Diagnostics.WmiCheck(Provider_Path));
                    m_itemsTmp.Add(new global::Configuration.DiskSpaceReport(Provider_Path));
                    m_itemsTmp.Add(new global::Reporting.DocumentsReport(Provider_Path));
                    m_itemsTmp.Add(new global::Diagnostics.FileManagerSizeReport(Provider_Path));
                    m_itemsTmp.Add(new global::Tasks.ManagersReport(Provider_Path));
                    m_itemsTmp.Add(new global::Reporting.CopyLogsReport(Provider_Path));
                    m_itemsTmp.Add(new global::Reporting.ProcessReport(Provider_Path));
                    m_itemsTmp.Add(new global::Tasks.OfficeInfoReport(Provider_Path));
                    m_itemsTmp.Add(new global::Diagnostics.DocumentArchiveReport(Provider_Path));
                    m_itemsTmp.Add(new global::Reporting.DatabaseStatsReport(Provider_Path));
                    m_itemsTmp.Add(new global::Tasks.ExtDirectoryTask(Provider_Path));
                    m_itemsTmp.Add(new global::Reporting.NetStartReport(Provider_Path));
                    m_itemsTmp.Add(new InternationalSettingsReport(Provider_Path));
                    m_itemsTmp.Add(new global::Registry.SetupRegistryReport(Provider_Path));
                    m_itemsTmp.Add(new global::Diagnostics.SystemInfoReport(Provider_Path));
                    m_itemsTmp.Add(new AmaSettingsReport(Provider_Path));
                    m_itemsTmp.Add(new UninstallRegistryReport(Provider_Path));
                    m_itemsTmp.Add(new global::Registry.ControlRegistryReport(Provider_Path));
                    m_itemsTmp.Add(new global::Registry.SystemTableExport(Provider_Path));
                    m_itemsTmp.Add(new global::Registry.ActionListReport(Provider_Path));
                    m_itemsTmp.Add(new global::Diagnostics.ActionDocumentReport(Provider_Path));
                    m_itemsTmp.Add(new IeVersionReport(Provider_Path));
                }

                return m_itemsTmp;
            }
        }

        /// <summary>
        /// Копируем файлы в архив.
        /// </summary>
        /// <param name="input">Входной поток.</param>
        /// <param name="output">Выходной поток.</param>
        private static void CopyStream(Stream input, Stream output)
        {
            // Copies in 4096-byte chunks until Read returns 0. For example, a 10,000-byte file
            // takes reads of 4096, 4096 and 1808 bytes.
            byte[] buffer = new byte[4096];
            int bytesread = 0;
            while ((bytesread = input.Read(buffer, 0, 4096)) > 0)
            {
                output.Write(buffer, 0, bytesread);
            }
        }

        /// <summary>
        /// Собирает отчеты и упаковывает их в архив.
        /// </summary>
        private static void CollectAndPackage()
        {
            // Logging is configured before anything is logged, so the debug messages below and the
            // tasks' own loggers go to the configured appenders.
            log4net.Config.XmlConfigurator.Configure();
            // The folder must exist before the tasks run, because they open files inside it with
            // StreamWriter, which does not create folders.
            DirectoryInfo directory = Directory.CreateDirectory(Provider_Path);
            Log.DebugFormat("Директория с отчетами {0}", Provider_Path);
            foreach (global::Tasks.ReportTask item in Providers)
            {
                Log.DebugFormat("Вызов Write класса {0}", item.GetType().ToString());
                // The tasks shown here catch and log their own exceptions, so one failing task
                // does not stop the rest. An exception that escapes Run ends the loop and skips
                // packaging.
                item.Run();
            }

            // The archive sits in the temp directory itself, outside Provider_Path, so the
            // recursive delete in Main leaves it in place. FileMode.Create replaces an archive
            // left by an earlier run.
            string fullPathToZipFile = Path.Combine(Path.GetTempPath(), m_paramZip);
            Log.DebugFormat("Путь до пакета {0}", fullPathToZipFile);
            using (Package package = Package.Open(fullPathToZipFile, FileMode.Create))
            {
                foreach (FileInfo file in directory.GetFiles())
                {
                    // schema: something like "/outfile1.txt"
                    // put all files in packaging root
                    Log.DebugFormat("Запись в пакет файл {0}", file.Name);
                    // Each file becomes a text/plain part at the package root named after the
                    // file, so DiskSpace.txt becomes /DiskSpace.txt. Each part also gets a
                    // package-level relationship of type Provider_RelationshipType that points to
                    // it.
                    PackagePart packagePart = package
                        .CreatePart(new Uri("/" + file.Name, UriKind.Relative), "text/plain", CompressionOption.Maximum);
                    using (FileStream fileStream = new FileStream(file.FullName, FileMode.Open, FileAccess.Read))
                    {
                        CopyStream(fileStream, packagePart.GetStream());
                    }

                    // add TargetMode.Internal because we refer to part inside
                    package.CreateRelationship(packagePart.@Uri, TargetMode.Internal, Provider_RelationshipType);
                }
            }
        }

        /// <summary>
        /// Defines the entry point of the application.
        /// </summary>
        /// <param name="args">The arguments.</param>
        private static void Main(string[] args)
        {
            Stopwatch stopwatch = null;

            try
            {
                stopwatch = new Stopwatch();
                stopwatch.Start();

                CollectAndPackage();
            }
            catch (Exception e)
            {
                Log.Error(e);
            }
            finally
            {
                // Cleanup runs even when collection failed. A failed delete, for example while a
                // file is still open, is logged rather than thrown, so the elapsed time is still
                // logged afterwards.
                if (!string.IsNullOrEmpty(Provider_Path))
                {
                    try
                    {
                        Directory.Delete(Provider_Path, true);
                    }
                    catch (Exception e)
                    {
                        Log.Error(e);
                    }
                }

                stopwatch.Stop();

                // The elapsed time covers logging setup, every task and packaging, but not the
                // cleanup.
                Log.DebugFormat("UserInfo Elapsed {0}", stopwatch.Elapsed.ToString());
            }
        }
    }
}
