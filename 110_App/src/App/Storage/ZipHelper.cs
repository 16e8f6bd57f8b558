/*
 * Compresses a byte array into a zip archive with one named entry, all in memory, and reads one
 * named entry back out of such an archive, using SharpZipLib. Before each operation the library's
 * global default code page is set to 866, which governs how entry names are encoded. Both methods
 * return null for null input or after any exception, whose text is first shown as a warning.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;

using ICSharpCode.SharpZipLib.Zip;

using AmaCore;

namespace App.Storage
{
    public class ZipHelper
    {

        // ******************** Универсальные функции ********************

        /// <summary> Упаковать массив байт
        /// </summary>
        public static Byte[] ZipBytes(string entryName, Byte[] data)
        {
            if (data == null)
                return null;

            try
            {
                // This is a static library setting, so it also applies to any other zip work in
                // the process after this call.
                ZipConstants.DefaultCodePage = 866;
                MemoryStream output = new MemoryStream();

                ZipOutputStream zipStream = new ZipOutputStream(output);
                // Level 9 is the library's highest compression level.
                zipStream.SetLevel(9);

                ZipEntry entry = new ZipEntry(entryName);

                entry.DateTime = DateTime.Now;

                zipStream.PutNextEntry(entry);

                MemoryStream input = new MemoryStream(data);

                Byte[] buffer = new Byte[1024];
                while (true)
                {
                    int read = input.Read(buffer, 0, buffer.Length);
                    if (read <= 0)
                        break;

                    zipStream.Write(buffer, 0, read);
                }

                // Finish writes the archive's closing records; ToArray still returns the bytes
                // after the MemoryStream has been closed.
                zipStream.Finish();
                zipStream.Close();
                output.Close();

                return output.ToArray();
            }
            catch (Exception ex)
            {
                MessageDisplay.ShowWarning(SettingsStore.Owner, ex.ToString());
                return null;
            }
        }

        /// <summary> Распаковать массив байт
        /// </summary>
        public static Byte[] UnzipEntryBytes(string entryName, Byte[] data)
        {
            if (data == null)
                return null;

            try
            {
                ZipConstants.DefaultCodePage = 866;
                MemoryStream input = new MemoryStream(data);

                ZipInputStream zipStream = new ZipInputStream(input);

                ZipEntry entry;
                // Entries are scanned in order and the first whose name matches exactly, including
                // case, is returned.
                while ((entry = zipStream.GetNextEntry()) != null)
                {
                    if (entry.Name == entryName)
                    {
                        // The result array is sized from the entry's recorded uncompressed size.
                        Byte[] result = new Byte[entry.Size];
                        
                        int bufferSize = 1024;
                        Byte[] buffer = new Byte[bufferSize];

                        long offset = 0;
                        while (true)
                        {
                            int read = zipStream.Read(buffer, 0, buffer.Length);
                            if (read <= 0)
                                break;

                            // Full reads are copied as a block and partial reads byte by byte; a
                            // 2500-byte entry read as 1024, 1024 and 452 is written at offsets 0,
                            // 1024 and 2048, ending at 2500.
                            if (read == bufferSize)
                                buffer.CopyTo(result, offset);
                            else
                            {
                                for (int index = 0; index < read; index++)
                                    result[offset + index] = buffer[index];  
                            }

                            offset += read;
                        }

                        return result;
                    }
                }

                // When no entry matches, the input bytes are returned unchanged rather than null.
                input.Close();

                return input.ToArray();
            }
            catch (Exception ex)
            {
                MessageDisplay.ShowWarning(SettingsStore.Owner, ex.ToString());
                return null;
            }
        }
    }
}
