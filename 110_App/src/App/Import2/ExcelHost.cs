/*
 * Starts the spreadsheet application as a COM server from a class id and holds it for the host's
 * lifetime. The culture built from the application's language code is passed to every late-bound
 * call, and BeginCultureScope puts it on the calling thread, so callers wrap COM work in that
 * scope. GetApplicationWrapper returns a fresh, caller-owned wrapper on each call. Dispose quits
 * and releases the application, then forces garbage collection so leftover COM wrappers are
 * finalized.
 */
using System;
using System.Globalization;
using System.Reflection;
using System.Threading;
using App.Csv;
using App.Resources;

namespace App.Import2
{
    public class ExcelHost : IDisposable
    {
        #region Nested types

        /// <summary>
        /// Sets the current thread's culture and restores the captured one on Dispose. Nested
        /// scopes restore correctly only when disposed in reverse order.
        /// </summary>
        private class CultureScope : IDisposable
        {
            private Thread thread;
            
            private CultureInfo previousCulture;

            public CultureScope(CultureInfo culture)
            {
                // The thread is captured so Dispose restores the culture on that thread, even if
                // called from another one.
                thread = Thread.CurrentThread;
                previousCulture = thread.CurrentCulture;
                thread.CurrentCulture = culture;
            }

            public void Dispose()
            {
                // previousCulture is cleared after restoring, so later Dispose calls do nothing.
                if (previousCulture != null)
                {
                    thread.CurrentCulture = previousCulture;
                    previousCulture = null;
                }
            }
        }
        #endregion

        #region Fields

        private CultureInfo applicationCulture;
        private IExcelApplication application;
        private Type applicationType;

        #endregion

        #region Constructors

        public ExcelHost()
        {
            application = (IExcelApplication)Activator.CreateInstance(Type.GetTypeFromCLSID(
                new Guid(StringTable.ExcelClassId())));

            applicationType = application.GetType();

            // The numeric language id read from LanguageCodes builds the culture. CultureInfo
            // throws if that id is not a supported culture.
            int languageId = application.LanguageCodes[LanguageId.Japanese];
            applicationCulture = new CultureInfo(languageId);
        }

        #endregion
        #region Public methods

        public ExcelApplication GetApplicationWrapper()
        {
            // Reads the workbooks member anew on each call. The caller owns the returned wrapper
            // and must dispose it.
            return new ExcelApplication(applicationCulture, applicationType.InvokeMember(StringTable.WorkbooksProperty(),
                BindingFlags.GetProperty, null, application, null, applicationCulture));
        }

        public void SetVisible(bool visible)
        {
            applicationType.InvokeMember(StringTable.VisibleProperty(), BindingFlags.SetProperty, null,
                application, new object[] { visible }, applicationCulture);
        }

        public System.IDisposable BeginCultureScope()
        {
            return new CultureScope(applicationCulture);
        }
        #endregion
        
        #region Implementation of IDisposable

        /// <summary>
        /// Quits the application and releases the COM object.
        /// </summary>
        public void Dispose()
        {
            // Each cleanup step sits in a finally block, so a failing quit still releases the COM
            // object, nulls the field and collects; the first exception then propagates. A second
            // Dispose does nothing.
            if (application != null)
            {
                try
                {
                    using (var wrapper = GetApplicationWrapper())
                    {
                        wrapper.Quit();
                    }
                }
                finally
                {
                    try
                    {
                        application.Quit();
                    }
                    finally
                    {
                        try
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(application);
                        }
                        finally
                        {
                            application = null;
                            // Collecting, waiting for finalizers and collecting again lets
                            // unreachable runtime callable wrappers be finalized and drop their
                            // COM references.
                            GC.Collect(GC.MaxGeneration);
                            GC.WaitForPendingFinalizers();
                            GC.Collect(GC.MaxGeneration);
                        }
                    }
                }
            }
        }

        #endregion
    }
}
