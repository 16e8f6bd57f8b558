using System;
using System.Threading;
using System.Reflection;
using System.Windows.Forms;

namespace OBVEVO.Common.CS.Sys
{
    /// <summary>
    /// This provides methods for different .NET applications that need to restrict the execution
    /// of the application to only one instance. To use, call the ProxyMain method in you application's
    /// entry point.
    /// </summary>
    public sealed class SingleInstanceHelper
    {
        /// <summary>
        /// This field is shared by ProxyMain and ActivatePrevInstance. Calling both replaces the
        /// first mutex.
        /// </summary>
        private static Mutex mutex;
        /// <summary>
        /// This method acts as the entry point for execution with the Single Instance 
        /// Helper is used. It ensures that the application always runs in a single process,
        /// either by creating a new process or acting as a proxy to an already running process.
        /// </summary>
        public static void ProxyMain(Type newFormType, string windowName)
        {

            // create the mutex that indicates there is a first instance
            mutex = new Mutex(false, SingleInstanceHelper.UniqueIdentifier);

            // if we obtain mutex ownership then run the desired main
            if (mutex.WaitOne(1, true))
            {

                // run the main form as expected with aplication run
                Application.Run((Form)newFormType.GetConstructor(Type.EmptyTypes).Invoke(null));
            }
            else
            {
                // The mutex is already held, so this process only brings the existing window
                // forward and then returns.
                WinAPIWrapper.ActivateWindow(windowName);
            }

        }

        public static void ReleaseInstance()
        {
            // This must run on the thread that acquired the mutex in ProxyMain, otherwise
            // ReleaseMutex throws.
            mutex.ReleaseMutex();
        }


        // this is a unique mutex name for the application to use
        private const string UNIQUE_MUTEX_NAME = "SingleInstanceMutex-{0}-{1}";

        public SingleInstanceHelper()
        {
        }

        /// <summary>
        /// Get a unique identifier string associated with this application.
        /// </summary>
        private static string UniqueIdentifier
        {
            get
            {
                // determine unique suffix from entry assembly attributes
                string companyPart = "";
                string nameVersionPart = "0.0.0.0";
                Assembly assembly = Assembly.GetEntryAssembly();
                if (assembly != null)
                {
                    AssemblyName assemblyName = assembly.GetName();
                    if (assemblyName != null)
                    {
                        companyPart = assemblyName.Name;
                        nameVersionPart =
                          assemblyName.Version.ToString();
                    }

                }

                return string.Format(UNIQUE_MUTEX_NAME,
                  companyPart, nameVersionPart);
            }
        }

        public static bool ActivatePrevInstance(string windowName)
        {
            try
            {
                mutex = new Mutex(false, SingleInstanceHelper.UniqueIdentifier);
                // Getting the mutex means no earlier instance is running. The mutex is then kept
                // so later starts see this one.
                if (mutex.WaitOne(1, true))
                {
                    return false;
                }
                WinAPIWrapper.ActivateWindow(windowName);
                return true;
            }
            catch
            {
                return false;
            }

        }

    }
}
