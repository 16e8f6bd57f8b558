/*
 * Allows one running copy per entry assembly name and version, using a named mutex kept in a
 * static field. RunSingle either claims the mutex and runs the given form, or brings the existing
 * window forward. TryClaim makes the same check without starting a form. ReleaseMutex needs one of
 * them to have run first on the thread that owns the mutex.
 */
using System;
using System.Windows.Forms;
using System.Threading;
using System.Reflection;
using App.Grid;
using App.Resources;

namespace App.Core2
{
    public sealed class SingleInstance
    {
        private static Mutex mutex;
        private const string MutexNameFormat = "SingleInstanceMutex-{0}-{1}";

        private static string GetMutexName()
        {
            // Without an entry assembly, the name and version fall back to StringTable values.
            string name = StringTable.ao();
            string version = StringTable.MV();
            Assembly entryAssembly = Assembly.GetEntryAssembly();
            if (entryAssembly != null) {
                AssemblyName assemblyName = entryAssembly.GetName();
                if (assemblyName != null) {
                    name = assemblyName.Name;
                    version = assemblyName.Version.ToString();
                }
            }
            return string.Format(StringTable.Mv(), name, version);
        }

        public static void RunSingle(Type formType, string windowTitle)
        {
            mutex = new Mutex(initiallyOwned: false, GetMutexName());
            // Waits only 1 ms; on success, the form type needs a public parameterless constructor.
            if (mutex.WaitOne(1, exitContext: true)) {
                Application.Run((Form)formType.GetConstructor(Type.EmptyTypes).Invoke(null));
            }
            else {
                ShellHelper.ActivateWindow(windowTitle);
            }
        }
        public static void ReleaseMutex()
        {
            mutex.ReleaseMutex();
        }
        public static bool TryClaim(string windowTitle)
        {
            try {
                mutex = new Mutex(initiallyOwned: false, GetMutexName());
                if (!mutex.WaitOne(1, exitContext: true)) {
                    ShellHelper.ActivateWindow(windowTitle);
                    // True means another instance holds the mutex. False means this process now
                    // owns it, or an exception such as AbandonedMutexException was thrown.
                    return true;
                }
                return false;
            }
            catch {
                return false;
            }
        }
    }
}
