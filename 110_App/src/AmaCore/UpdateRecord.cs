/*
 * Holds the result of one update check: the installed and latest versions, the publish date and
 * the release notes, all fixed at construction and returned by getters.
 */
using System;
using System.Runtime.InteropServices;

namespace AmaCore
{
    [ComVisible(true)]
    public class UpdateRecord
    {
        private AppVersion latestVersion;

        private string notes;

        private AppVersion installedVersion;

        private DateTime publishedDate;

        public AppVersion GetLatestVersion()
        {
            return this.latestVersion;
        }

        public string GetNotes()
        {
            return this.notes;
        }

        public AppVersion GetInstalledVersion()
        {
            return this.installedVersion;
        }

        public DateTime GetPublishedDate()
        {
            return this.publishedDate;
        }

        /// <summary>
        /// Values are stored exactly as given, with no checks for null or for version order.
        /// </summary>
        public UpdateRecord(AppVersion installed, DateTime published, AppVersion latest, string updateNotes)
        {
            installedVersion = installed;
            publishedDate = published;
            latestVersion = latest;
            notes = updateNotes;
        }
    }
}
