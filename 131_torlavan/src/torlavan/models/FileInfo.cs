using System;

namespace torlavan.models
{
    /// <summary>
    /// Declared in torlavan.models; code that also imports System.IO must qualify FileInfo to avoid
    /// a name clash.
    /// </summary>
    [Serializable]
    public class FileInfo
    {
        public string filename { get; set; }
        public string md5sum { get; set; }
        public string body { get; set; }
    }
}
