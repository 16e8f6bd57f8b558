/*
 * Reports a file transfer to event handlers with the file name and a byte count, both of which can
 * also be set after construction.
 */
using System;

namespace App.CreditorDemands
{
    public class FileTransferEventArgs : EventArgs
    {
        public string FileName { get; set; }

        public long BytesTransferred { get; set; }

        public FileTransferEventArgs(string fileName, long bytesTransferred)
        {
            FileName = fileName;
            BytesTransferred = bytesTransferred;
        }
    }
}
