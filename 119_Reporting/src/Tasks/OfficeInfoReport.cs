/*
 * Creates the COM class registered under the CLSID in the code and reads its Build, Path,
 * ProductCode and Version through the WordApplication type. It writes these as labelled lines to
 * OfficeInfo.txt, then quits and releases the COM object. If creation or any read fails, the
 * finally block still shuts down an instance that was created. The exception is then written to
 * both the console and the log.
 */
namespace Tasks
{
    using System;
    using System.IO;
    using System.Runtime.InteropServices;
    using Configuration;
    using Microsoft.Win32;

    /// <summary>
    /// Сведения о MS Office
    /// </summary>
    public class OfficeInfoReport : ReportTask
    {
        /// <summary>
        /// логгер
        /// </summary>
        private readonly log4net.ILog Log = log4net.LogManager.GetLogger(typeof(OfficeInfoReport));

        /// <summary>
        /// Initializes a new instance of the <see cref="OfficeInfoReport" /> class.
        /// </summary>
        /// <param name="outputDirectory">The output directory.</param>
        public OfficeInfoReport(string outputDirectory)
            : base(outputDirectory)
        {
        }

        /// <summary>
        /// Reads a registration value of the office.
        /// </summary>
        /// <param name="version">The office version.</param>
        /// <param name="productId">The product id.</param>
        /// <param name="valueName">The value name.</param>
        /// <returns>The value or null.</returns>
        private string GetRegistrationValue(string version, string productId, string valueName)
        {
            string keyPath = string.Format("HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\Office\\{0}\\Registration\\{1}", version, productId);
            return Registry.GetValue(keyPath, valueName, string.Empty) as string;
        }

        /// <summary>
        /// Writes this instance.
        /// </summary>
        public override void Run()
        {
            try
            {
                using (StreamWriter fs = new StreamWriter(Path.Combine(this.OutputDirectory, "OfficeInfo.txt"), false, System.Text.Encoding.UTF8))
                {
                    global::Registry.WordApplication application = null;
                    string version = string.Empty;
                    string productCode = string.Empty;
                    try
                    {
                        // Marshal.GetTypeFromCLSID supplies the type and Activator.CreateInstance
                        // creates the object. If the class cannot be created this throws, and the
                        // file stays empty.
                        application = (global::Registry.WordApplication)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("000209FF-0000-0000-C000-000000000046")));
                        // Version and ProductCode are kept in locals declared outside the try, so
                        // they are still available after the instance is released.
                        version = application.Version;
                        productCode = application.ProductCode();

                        fs.WriteLine("Build: " + application.Build);
                        fs.WriteLine("Path: " + application.Path);
                        fs.WriteLine("ProductCode: " + productCode);
                        fs.WriteLine("Version: " + version);
                    }
                    finally
                    {
                        // application is non-null only if creation succeeded, so the cleanup only
                        // touches an instance that exists.
                        if (application != null)
                        {
                            try
                            {
                                // Passing Type.Missing by reference leaves the three optional Quit
                                // arguments at their defaults. Quit is called through
                                // IHostApplication, and any failure there is ignored so that
                                // ReleaseComObject still runs.
                                object saveChanges = Type.Missing;
                                object originalFormat = Type.Missing;
                                object routeDocument = Type.Missing;
                                ((IHostApplication)application).Quit(ref saveChanges, ref originalFormat, ref routeDocument);
                            }
                            catch
                            {
                            }

                            // Releasing the runtime callable wrapper drops this process's
                            // reference to the COM object right away instead of waiting for
                            // garbage collection.
                            Marshal.ReleaseComObject(application);
                        }
                    }

                    if (string.IsNullOrEmpty(version) || string.IsNullOrEmpty(productCode))
                    {
                        return;
                    }
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e);
                this.Log.Error(e);
            }
        }
    }
}
