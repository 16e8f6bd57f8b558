/*
 * Packs a byte array into an in-memory zip holding one named entry, and pulls a named entry back
 * out of such a zip. Both set SharpZipLib's static ZipStrings.CodePage to 866 before working,
 * which affects entry-name encoding process-wide. Both return null for null input, and on any
 * exception both show the exception text through Alert.Warning and return null.
 */
using System;
using System.IO;
using System.Windows.Forms;

using OBVEVO.Common;

using GARTARO.Filters.GUI;

using ICSharpCode.SharpZipLib.Zip;

namespace GARTARO.Filters.Core.Zip
{
	public class ZipUtilities
	{
		public static byte[] CompressBytes(string entryname, byte[] buffer){
			if(buffer == null) return null;
			try{
				ZipStrings.CodePage = 866;
				MemoryStream ms = new MemoryStream();
				ZipOutputStream zos = new ZipOutputStream(ms);
				// Level 9 is SharpZipLib's strongest deflate compression.
				zos.SetLevel(9);
				ZipEntry entry = new ZipEntry(entryname);
				entry.DateTime = DateTime.Now;
				zos.PutNextEntry(entry);
			
				MemoryStream msBuffer = new MemoryStream(buffer);
				byte[] btBuffer = new byte[1024];
				while(true){
					int len = msBuffer.Read(btBuffer, 0, btBuffer.Length);
					if(len <= 0) break;
					zos.Write(btBuffer, 0, len);
				}
			
				zos.Finish();
				zos.Close();
				ms.Close();
				// GetBuffer still works after Close, but it returns the stream's whole underlying
				// array, whose length can exceed the bytes actually written.
				return ms.GetBuffer();
			}catch(Exception ex){
				Alert.Warning(UserFilter.FormForAlert, ex.ToString());
				return null;
			}
		}
		public static byte[] ExtractBytes(string entryname, byte[] buffer){

			if(buffer == null) return null;
			try{
				ZipStrings.CodePage = 866;
				MemoryStream msZIP = new MemoryStream(buffer);
				ZipInputStream zis = new ZipInputStream(msZIP);
				ZipEntry theEntry;
				while((theEntry = zis.GetNextEntry()) != null){
			
					// Entry names must match exactly, case included; the first match wins.
					if(theEntry.Name == entryname){
						// The array is sized from the entry header's uncompressed Size.
						byte[] buf = new byte[theEntry.Size];
						int READ_SIZEblock = 1024;
						byte[] buffBlock = new byte[READ_SIZEblock];
						long offset = 0;
						while(true){
							int nReadBytes = zis.Read(buffBlock, 0, buffBlock.Length);
							if(nReadBytes <= 0) break;
							// A full block is copied at once; a short final block is copied byte
							// by byte, so no stale bytes from earlier reads are written.
							if(nReadBytes == READ_SIZEblock){
								buffBlock.CopyTo(buf, offset);
							}else{
								for(int i=0; i<nReadBytes; i++){						
									buf[offset+i] = buffBlock[i];
								}
							}
							offset += nReadBytes;
						}
						return buf;
					}
				}
				msZIP.Close();
				// If no entry has the name, the original zip bytes are returned unchanged.
				return msZIP.ToArray();
			}catch(Exception ex){
				Alert.Warning(UserFilter.FormForAlert, ex.ToString());
				return null;
			}
		}
	}
}
