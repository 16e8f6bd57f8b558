/*
 * Input and output of IМетоды.DoSigning; the name FileInfo clashes with System.IO.FileInfo when
 * both namespaces are imported.
 */
using System;

namespace torlavan.models.dosign
{
    [Serializable]
    public class FileInfo
    {
        public string file_name { get; set; }

        public long file_size { get; set; }

        public string md5 { get; set; }

        public string file_content { get; set; }
        public string Thumbprint { get; set; }
    }
    [Serializable]
    public class SignatureResult
    {
        public string Signature { get; set; }
    }
}
