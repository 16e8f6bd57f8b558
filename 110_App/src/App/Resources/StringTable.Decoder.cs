using System;

namespace App.Resources
{
    /// <summary>
    /// The string table's cache and decoders. Nothing is decoded: every accessor ends in
    /// DecodeString, which throws NotSupportedException.
    /// </summary>
    internal partial class StringTable
    {
        /// <summary>Index, offset and length of an entry whose place in the packed data is not known.</summary>
        private const int NotInSources = -1;

        /// <summary>Decoded entries by index; stays empty, since nothing is decoded.</summary>
        private static readonly string[] Cache = new string[24448];

        private static string amdd(int index, int offset, int length)
        {
            return DecodeString(index, offset, length);
        }

        private static string ReadString(int index, int offset, int length)
        {
            return DecodeString(index, offset, length);
        }

        private static string DecodeString(int index, int offset, int length)
        {
            throw new NotSupportedException("The string data is not part of the sources (App.Resources.StringTable, entry " + index + ").");
        }
    }
}
