/*
 * Builds the database connection settings and uses "BackgroundTasks" as the application name
 * whenever the caller passes no designation.
 */
#region Using Directives

using GARTARO.DBHelpers;

#endregion

namespace GARTARO.BackgroundTasks.ConsoleApp.Models
{
    internal class BackgroundTasksSettingsDbConnection : AmaSettingsDbConnection
    {
        #region Методы IDBConnectionFactory

        protected override string GetApplicationName(string additionalDesignation = null)
        {
            return base.GetApplicationName(additionalDesignation ?? "BackgroundTasks");
        }

        #endregion
    }
}
