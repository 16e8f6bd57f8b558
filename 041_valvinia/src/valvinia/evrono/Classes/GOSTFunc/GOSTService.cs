using jalrotra.ext;
using Org.BouncyCastle.Crypto.Digests;
using System;
using System.IO;
using System.Text;
using valvinia.evrono.Interfaces.GOSTFunc;

namespace valvinia.evrono.Classes.GOSTFunc
{
    /// <summary>
    /// GOST R 34.11-2012 (256) hashes (lowercase hex, as crypto.hex writes them) and detached
    /// signatures of files, written beside the file as "&lt;file&gt;.sig" in the format the
    /// valvinia.mod.evrono.sign.type setting chooses (crypto.sign).
    /// </summary>
    public class GOSTService : IGOSTService
    {
        /// <summary>
        /// An attachment's content is its file in base64 (text when it is no base64, as
        /// FileUtils saves it), so the hash is that of the saved file.
        /// </summary>
        public string GOSTHashString_2012_256(string text)
        {
            byte[] bytes;
            try { bytes = Convert.FromBase64String(text); }
            catch (FormatException) { bytes = Encoding.UTF8.GetBytes(text); }
            return GOSTHashBytes_2012_256(bytes);
        }

        public string GOSTHashBytes_2012_256(byte[] byteArray)
        {
            var digest = new Gost3411_2012_256Digest();
            digest.BlockUpdate(byteArray, 0, byteArray.Length);
            var hash = new byte[digest.GetDigestSize()];
            digest.DoFinal(hash, 0);
            return crypto.hex(hash);
        }

        public bool SignFile(string directoryPath, string thumbprint)
        {
            File.WriteAllBytes(directoryPath + ".sig", crypto.sign(File.ReadAllBytes(directoryPath), thumbprint));
            return true;
        }
    }
}
