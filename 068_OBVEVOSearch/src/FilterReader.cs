/*
 * Exposes the text an IFilter extracts from a document as a TextReader. The constructor gets the
 * filter from FilterLoader and throws ArgumentException when none is available. Read walks the
 * filter's chunks, keeps only text chunks and copies their text into the caller's array, holding
 * back any overflow for the next call. Close and the finalizer both release the COM filter.
 * IsReadDoc lists the filter-backed extensions, and IsReadTxt accepts only .txt, which
 * FilterLoader has no filter for.
 */
using FilterInterop;
using FilterConstants;
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace OBVEVO.Search
{
    public class FilterReader : TextReader
    {
        private IFilter _filter;
        /// <summary>
        /// Once set, every later Read returns 0, which TextReader callers take as end of stream.
        /// </summary>
        private bool hitEnd;
        private STAT_CHUNK _chunk;
        private bool textSegmentAvailable;
        /// <summary>
        /// Holds characters GetText returned beyond what the caller asked for; the next Read hands
        /// them out first.
        /// </summary>
        private char[] _splitArray;

        public override void Close()
        {
            Dispose(true);
            // Suppressing finalization after the release keeps the finalizer from releasing the
            // same COM object a second time.
            GC.SuppressFinalize(this);
        }
        ~FilterReader()
        {
            Dispose(false);
        }

        protected override void Dispose(bool disposing)
        {
            if (_filter != null)
                Marshal.ReleaseComObject(_filter);
        }

        public override int Read(char[] array, int offset, int count)
        {
            int eofReported = 0;
            int readBytes = 0;

            // count and readBytes count characters, not bytes. The loop runs until the request is
            // filled or the filter is exhausted, so one call may span several chunks.
            while (!hitEnd && readBytes < count)
            {
                // if we've already read some text for the last segment, copy that over first.
                if (_splitArray != null)
                {
                    // Example: with 200 characters held over and 50 requested, 50 are copied and
                    // the remaining 150 move into a new, shorter array.
                    int copyCount = _splitArray.Length < count - readBytes ? _splitArray.Length : count - readBytes;
                    Array.Copy(_splitArray, 0, array, offset + readBytes, copyCount);
                    readBytes += copyCount;
                    if (copyCount < _splitArray.Length)
                    {
                        var newSplit = new char[_splitArray.Length - copyCount];
                        Array.Copy(_splitArray, copyCount, newSplit, 0, newSplit.Length);
                        _splitArray = newSplit;
                    }
                    else
                        _splitArray = null;
                }
                else
                {
                    // if no text segment available for reading, try to get another one
                    if (!textSegmentAvailable)
                    {

                        var hr = _filter.GetChunk(out _chunk);

                        // A non-text chunk, or a skipped embedding or link, leaves
                        // textSegmentAvailable false, so the next pass fetches another chunk.
                        textSegmentAvailable =
                                   hr == FilterReturnCode.S_OK && (_chunk.flags & CHUNKSTATE.CHUNK_TEXT) != 0;

                        if (hr == FilterReturnCode.FILTER_E_END_OF_CHUNKS)
                            eofReported++;

                        // End is set on the second end-of-chunks report within this call, or on any other
                        // error but an embedding or link without a filter, which only skips that chunk.
                        if (eofReported > 1 || (hr != FilterReturnCode.S_OK && hr != FilterReturnCode.FILTER_E_END_OF_CHUNKS
                            && hr != FilterReturnCode.FILTER_E_EMBEDDING_UNAVAILABLE && hr != FilterReturnCode.FILTER_E_LINK_UNAVAILABLE))
                            this.hitEnd = true;
                    }

                    // if there is text read it
                    if (textSegmentAvailable)
                    {

                        uint chars = (uint)(count - readBytes);

                        // The buffer is never smaller than 8192 characters, even when fewer are
                        // wanted, so GetText may return more than fits. chars goes in as the
                        // buffer size and comes back as the number written.
                        if (chars < 8192)
                        {
                            chars = 8192;
                        }

                        char[] buffer = new char[chars];
                        // read
                        var hr = _filter.GetText(ref chars, buffer);
                        if (hr == FilterReturnCode.S_OK || hr == FilterReturnCode.FILTER_S_LAST_TEXT)
                        {
                            int copyCount = (int)chars;
                            if (copyCount + readBytes > count)
                            {
                                // Example: with count 100, readBytes 40 and 300 characters
                                // returned, split is 240. The last 240 characters wait in
                                // _splitArray, and 60 are copied now.
                                int split = copyCount + readBytes - count;
                                _splitArray = new char[split];
                                Array.Copy(buffer, copyCount - split, _splitArray, 0, split);
                                copyCount -= split;
                            }
                            else
                                _splitArray = null;
                            Array.Copy(buffer, 0, array, offset + readBytes, copyCount);
                            readBytes += copyCount;
                        }
                        // FILTER_S_LAST_TEXT or any failure ends this chunk, so the next pass
                        // moves on with GetChunk.
                        if (hr != FilterReturnCode.S_OK)
                            this.textSegmentAvailable = false;
                    }
                }

            }


            return readBytes;
        }

        public FilterReader(string fileName, string extension)
        {
            _filter = FilterLoader.LoadIFilter(fileName, extension);
            if (_filter == null)
                throw new ArgumentException("no filter defined for " + fileName);
        }

        /// <summary>
        /// Matching ignores case in both checks.
        /// </summary>
        public static bool IsRead(string extension)
        {
            return IsReadDoc(extension) || IsReadTxt(extension);
        }
        public static bool IsReadDoc(string extension)
        {
            var extension_l = extension.ToLower();
            return
                extension_l == ".doc" ||
                extension_l == ".docx" ||
                extension_l == ".xls" ||
                extension_l == ".xlsx" ||
                extension_l == ".htm" ||
                extension_l == ".html";
        }
        public static bool IsReadTxt(string extension)
        {
            var extension_l = extension.ToLower();
            return extension_l == ".txt";
        }
    }
}
