/*
 * Serializable result pairing an ok flag with file_info, which resolves to
 * torlavan.models.FileInfo because System.IO is not imported.
 */
using System;

namespace torlavan.models
{
    [Serializable]
    public class Signature
    {
        public bool ok { get; set; }
        public FileInfo file_info { get; set; }
    }
}
