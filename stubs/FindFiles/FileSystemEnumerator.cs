// Stand-in for FindFiles.FileSystemEnumerator, with which the content sync of the data exchange reads
// the *.bnd files of a folder. Each match is an array: [0] the full path of a file that fits the
// pattern, [1] its size in bytes. Only the members the callers use.
using System;
using System.Collections.Generic;
using System.IO;

namespace FindFiles
{
    public class FileSystemEnumerator : IDisposable
    {
        private readonly string path;
        private readonly string filePattern;
        private readonly bool includeSubDirs;

        public FileSystemEnumerator(string path, string filePattern, bool includeSubDirs)
        {
            this.path = path;
            this.filePattern = filePattern;
            this.includeSubDirs = includeSubDirs;
        }

        public IEnumerable<object[]> Matches()
        {
            SearchOption option = includeSubDirs ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly;
            foreach (string file in Directory.EnumerateFiles(path, filePattern, option))
            {
                yield return new object[] { file, new FileInfo(file).Length };
            }
        }

        public void Dispose()
        {
        }
    }
}
