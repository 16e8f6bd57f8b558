/*
 * Builds an RSACryptoServiceProvider holding only a public modulus and exponent from PEM text.
 * FromPem trims the text, and DecodePem removes the header and footer and base64-decodes the rest.
 * FromSubjectPublicKeyInfo then walks the bytes with a BinaryReader, checking fixed marker values,
 * skipping length bytes and extracting modulus and exponent. A missing header, bad base64 or any
 * unexpected byte makes the result null instead of throwing. A null pem still throws at the first
 * Trim.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace GARTARO.ServerLicense.Requests
{
    internal class PemPublicKeyReader
    {
        private const string PemHeader = "-----BEGIN PUBLIC KEY-----";
        private const string PemFooter = "-----END PUBLIC KEY-----";

        public static RSACryptoServiceProvider FromPem(string pem)
        {
            // DecodePem returns null for text that lacks the header and footer or is not valid
            // base64, and that null is passed straight back.
            var der = DecodePem(pem.Trim());
            if (der == null) return null;
            return FromSubjectPublicKeyInfo(der);
        }

        private static byte[] DecodePem(string pem)
        {
            var trimmed = pem.Trim();
            // After trimming, the text must begin with the header and end with the footer exactly.
            // Anything before or after them causes rejection.
            if (!trimmed.StartsWith(PemHeader) || !trimmed.EndsWith(PemFooter)) return null;
            StringBuilder builder = new StringBuilder(trimmed);
            builder.Replace(PemHeader, "");
            builder.Replace(PemFooter, "");

            byte[] der;

            // Convert.FromBase64String ignores spaces, tabs and line breaks, so multi-line PEM
            // bodies decode without joining the lines first.
            string base64 = builder.ToString().Trim();
            try
            {
                der = Convert.FromBase64String(base64);
            }
            catch (FormatException)
            {
                return null;
            }
            return der;
        }

        /// <summary>
        /// Each step reads a two-byte value and accepts one of two expected values. One value is
        /// followed by one more length byte and the other by two; these length bytes are read and
        /// discarded. Any other value, or an exception from reading past the end, returns null.
        /// </summary>
        private static RSACryptoServiceProvider FromSubjectPublicKeyInfo(byte[] data)
        {
            byte[] rsaOid = new byte[] { 0x30, 0x0D, 0x06, 0x09, 0x2A, 0x86, 0x48, 0x86, 0xF7, 0x0D, 0x01, 0x01, 0x01, 0x05, 0x00 };
            using (MemoryStream stream = new MemoryStream(data))
            using (BinaryReader reader = new BinaryReader(stream))
            try
            {
                ushort twoBytes = reader.ReadUInt16();
                switch (twoBytes)
                {
                    case 33072:
                        reader.ReadByte();
                        break;
                    case 33328:
                        reader.ReadInt16();
                        break;
                    default:
                        return null;
                }
                // ReadBytes returns fewer than 15 bytes near the end of data. The length check in
                // BytesEqual then fails, and null is returned.
                if (!BytesEqual(reader.ReadBytes(15), rsaOid)) return null;

                twoBytes = reader.ReadUInt16();
                if (twoBytes == 33027)
                {
                    reader.ReadByte();
                }
                else if (twoBytes == 33283)
                {
                    reader.ReadInt16();
                }
                else
                {
                    return null;
                }
                // A single zero byte must follow this header before the next structure starts.
                if (reader.ReadByte() != 0) return null;

                twoBytes = reader.ReadUInt16();
                if (twoBytes == 33072)
                {
                    reader.ReadByte();
                }
                else if (twoBytes == 33328)
                {
                    reader.ReadInt16();
                }
                else
                {
                    return null;
                }

                twoBytes = reader.ReadUInt16();
                byte lowByte = 0;
                byte highByte = 0;
                if (twoBytes == 33026)
                {
                    lowByte = reader.ReadByte();
                }
                else if (twoBytes == 33282)
                {
                    highByte = reader.ReadByte();
                    lowByte = reader.ReadByte();
                }
                else
                {
                    return null;
                }

                // The length bytes are combined as a little-endian int. Example: the two-byte form
                // with bytes 0x01, 0x01 sets highByte 1 and lowByte 1, giving 257. The one-byte
                // form with 0x81 gives 129.
                int modulusSize = BitConverter.ToInt32(new byte[] { lowByte, highByte, 0, 0 }, 0);
                var firstByte = reader.ReadByte();
                // Peeks at the first modulus byte by reading it and stepping back one position.
                reader.BaseStream.Seek(-1, SeekOrigin.Current);
                if (firstByte == 0)
                {
                    reader.ReadByte();
                    // A leading zero byte is skipped and excluded from the count, so 257 becomes a
                    // 256-byte modulus and Modulus holds no leading zero.
                    --modulusSize;
                }

                byte[] modulus = reader.ReadBytes(modulusSize);
                // The byte after the modulus must equal 2. Otherwise the data is rejected.
                if (reader.ReadByte() != 2) return null;

                // The exponent length is a single byte, so at most 255 exponent bytes are read.
                var exponentSize = reader.ReadByte();
                byte[] exponent = reader.ReadBytes(exponentSize);

                RSACryptoServiceProvider rsa = new RSACryptoServiceProvider();
                RSAParameters parameters = new RSAParameters()
                {
                    Modulus = modulus,
                    Exponent = exponent
                };
                rsa.ImportParameters(parameters);
                return rsa;
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Compares element by element and returns false on the first difference. Arrays of
        /// different lengths are unequal.
        /// </summary>
        private static bool BytesEqual(byte[] left, byte[] right)
        {
            if (left.Length != right.Length) return false;
            int index = 0;
            foreach (byte value in left)
            {
                if (value != right[index]) return false;
                index++;
            }
            return true;
        }

    }
}
