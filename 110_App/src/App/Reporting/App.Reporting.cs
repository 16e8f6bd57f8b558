/*
 * Holds a versioned, named progress record (Package) that owns lists of Track and Marker objects,
 * each also a Progress, so every level carries its own completed and total figures; Package.Create
 * fills a zero-version package's figures through the inherited Update.
 */
namespace App.Reporting
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.InteropServices;
    using System.Web;
    using global::Reporting;

    [System.Runtime.InteropServices.ComVisible(true)]
    public class Package:global::Reporting.Progress
    {
        public const int DefaultCapacity = 10;

        public const int Limit = 50;

        public byte Major;

        public byte Minor;

        public byte Revision;

        public string Name;

        public System.Collections.Generic.List<Track> Tracks;

        public System.Collections.Generic.List<Marker> Tags;

        /// <summary>
        /// Whatever the defaults above, the object ends with the given version and name and two new
        /// empty lists, while the progress fields keep the zeros set by Progress.
        /// </summary>
        public Package(byte major, byte minor, byte revision, string name)
        {
            this.Major = 0;
            this.Minor = 0;
            this.Revision = 0;
            this.Name = string.Empty;
            this.Tracks = null;
            this.Tags = null;
            this.Major = major;
            this.Minor = minor;
            this.Revision = revision;
            this.Name = name;
            this.Tracks = new System.Collections.Generic.List<Track>();
            this.Tags = new System.Collections.Generic.List<Marker>();
        }

        /// <summary>
        /// Update runs Progress.Recalculate, because Progress calls its own non-virtual method; for
        /// total 4 and completed 1 the result has Percent 25 and RemainingPercent 75.
        /// </summary>
        public static Package Create(string name, double total, double completed)
        {
            Package package = new Package(0, 0, 0, name);
            package.Update(total, completed);
            return package;
        }

        /// <summary>
        /// Hides the inherited Recalculate and computes nothing: the returned object keeps version
        /// and name but has empty Tracks and Tags and zeroed progress fields.
        /// </summary>
        public Package Recalculate()
        {
            return new Package(this.Major, this.Minor, this.Revision, this.Name);
        }
    }

    [System.Runtime.InteropServices.ComVisible(true)]
    public class Track:global::Reporting.Progress
    {
        public string Title;

        public string Subtitle;

        public System.Collections.Generic.List<System.DateTime> Timestamps;

        /// <summary>
        /// Subtitle stays empty here, and Timestamps starts as a new empty list in both
        /// constructors.
        /// </summary>
        public Track(string title)
        {
            this.Title = string.Empty;
            this.Subtitle = string.Empty;
            this.Timestamps = new System.Collections.Generic.List<System.DateTime>();
            this.Title = title;
        }

        public Track(string title, string subtitle)
        {
            this.Title = string.Empty;
            this.Subtitle = string.Empty;
            this.Timestamps = new System.Collections.Generic.List<System.DateTime>();
            this.Title = title;
            this.Subtitle = subtitle;
        }
    }

    [System.Runtime.InteropServices.ComVisible(true)]
    public class Marker:global::Reporting.Progress
    {
        public byte Code;

        public Marker(byte code)
        {
            this.Code = code;
        }
    }
}
