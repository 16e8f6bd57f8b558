/*
 * Turns PEM public key text into an RSACryptoServiceProvider holding only a modulus and an
 * exponent, used for signature checks. FromPem strips the header and footer and Base64 decodes the
 * text in ExtractDerData. ParseDer then walks the bytes in a fixed order and returns null instead
 * of throwing whenever the text or an expected byte differs. A non-null result therefore always
 * carries imported key parameters.
 */
using System;
using System.IO;
using System.Management;
using System.Net.NetworkInformation;
using System.Security.Cryptography;

namespace LicenseSupport
{
    class PublicKeyParser
    {
        private const string PemHeader = "-----BEGIN PUBLIC KEY-----";
        private const string PemFooter = "-----END PUBLIC KEY-----";

        /// <summary>
        /// Получить параметры шифрования из строки-представления публичного ключа
        /// </summary>
        /// <param name="publicKeyText">строка-представление публичного ключа</param>
        /// <returns></returns>
        public static RSACryptoServiceProvider FromPem(string publicKeyText)
        {
            // A null from either step is passed straight back to the caller.
            byte[] derData = ExtractDerData(publicKeyText.Trim());
            if (derData == null)
            {
                return null;
            }
            return ParseDer(derData);
        }

        /// <summary>
        /// Получить бинарное представление DER кодирования (согласно RFC 5280) SubjectPublicKeyInfo
        /// </summary>
        /// <param name="publicKeyText">строка-представление публичного ключа</param>
        /// <returns></returns>
        private static byte[] ExtractDerData(string publicKeyText)
        {
            string temp = publicKeyText.Trim();
            // The header and footer markers come from the string table; text lacking either one
            // gives null.
            if (!temp.StartsWith(StringTables.StringTable.GetString9()) || !temp.EndsWith(StringTables.StringTable.GetString10()))
            {
                return null;
            }
            else
            {
                System.Text.StringBuilder builder = new System.Text.StringBuilder(temp);
                builder.Replace(StringTables.StringTable.GetString9(), StringTables.StringTable.GetString11());
                builder.Replace(StringTables.StringTable.GetString10(), StringTables.StringTable.GetString11());
                byte[] derData;
                // Convert.FromBase64String skips whitespace, so line breaks inside the body are
                // accepted. Invalid characters give null through the FormatException handler.
                string base64Text = builder.ToString().Trim();
                try
                {
                    derData = Convert.FromBase64String(base64Text);
                }
                catch (FormatException)
                {
                    return null;
                }
                return derData;
            }
        }

        /// <summary>
        /// Извлечь закодированные данные из DER последовательности и получить параметры шифрования согласно RFC 3447 (PKCS #1)
        /// </summary>
        /// <param name="derData"></param>
        /// <returns></returns>
        private static RSACryptoServiceProvider ParseDer(byte[] derData)
        {
            byte[] rsaOid = new byte[] { 0x30, 0x0d, 0x06, 0x09, 0x2a, 0x86, 0x48, 0x86, 0xf7, 0x0d, 0x01, 0x01, 0x01, 0x05, 0x00 };
            using (MemoryStream context = new MemoryStream(derData))
            using (BinaryReader reader = new BinaryReader(context))
            {
                try
                {
                    ushort twoBytes;
                    // ReadUInt16 is little-endian, so 0x8130 matches stream bytes 0x30 0x81. The
                    // first form is followed by one more byte and the second by two, and both are
                    // skipped unread.
                    twoBytes = reader.ReadUInt16();
                    switch (twoBytes)
                    {
                        case 0x8130:
                            reader.ReadByte();
                            break;
                        case 0x8230:
                            reader.ReadInt16();
                            break;
                        default:
                            return null;
                    }

                    // The next 15 bytes must equal rsaOid exactly, otherwise the key is rejected.
                    if (!CompareBytes(reader.ReadBytes(15), rsaOid))
                    {
                        return null;
                    }

                    twoBytes = reader.ReadUInt16();
                    if (twoBytes == 0x8103)
                    {
                        reader.ReadByte();
                    }
                    else if (twoBytes == 0x8203)
                    {
                        reader.ReadInt16();
                    }
                    else
                    {
                        return null;
                    }

                    // A single zero byte must come next before parsing goes on.
                    if (reader.ReadByte() != 0x00)
                    {
                        return null;
                    }

                    twoBytes = reader.ReadUInt16();
                    if (twoBytes == 0x8130)
                    {
                        reader.ReadByte();
                    }
                    else if (twoBytes == 0x8230)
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

                    // The modulus size is given as either one byte or two bytes, high byte first.
                    // Stream bytes 0x02 0x82 0x01 0x01 give high 0x01 and low 0x01, and
                    // BitConverter over {0x01, 0x01, 0, 0} yields 257.
                    if (twoBytes == 0x8102)
                    {
                        lowByte = reader.ReadByte();
                    }
                    else if (twoBytes == 0x8202)
                    {
                        highByte = reader.ReadByte();
                        lowByte = reader.ReadByte();
                    }
                    else
                    {
                        return null;
                    }

                    int modulusSize = BitConverter.ToInt32(new byte[] { lowByte, highByte, 0x00, 0x00 }, 0);

                    // Peeks one byte by reading it and seeking back. A leading zero is consumed
                    // and dropped from the size, so 257 becomes a 256-byte modulus.
                    byte bt = reader.ReadByte();
                    reader.BaseStream.Seek(-1, SeekOrigin.Current);
                    if (bt == 0x00)
                    {
                        reader.ReadByte();
                        modulusSize--;
                    }

                    byte[] modulus = reader.ReadBytes(modulusSize);

                    // The exponent must be introduced by 0x02, and its size must fit in one byte.
                    if (reader.ReadByte() != 0x02)
                    {
                        return null;
                    }

                    int exponentSize = reader.ReadByte();
                    byte[] exponent = reader.ReadBytes(exponentSize);

                    RSACryptoServiceProvider RSA = new RSACryptoServiceProvider();
                    RSAParameters params_RSA = new RSAParameters
                    {
                        Modulus = modulus,
                        Exponent = exponent
                    };
                    RSA.ImportParameters(params_RSA);
                    return RSA;
                }
                catch (Exception)
                {
                    // Any read error, such as running past the end of the data, yields null
                    // instead of an exception.
                    return null;
                }
            }
        }

        /// <summary>
        /// Arrays of different length never match, which also rejects a short ReadBytes result near
        /// the end of the stream. Otherwise the bytes are compared position by position, stopping
        /// at the first difference.
        /// </summary>
        private static bool CompareBytes(byte[] source, byte[] target)
        {
            if (source.Length != target.Length)
            {
                return false;
            }

            int i = 0;
            foreach (byte x in source)
            {
                if (x != target[i])
                {
                    return false;
                }
                i++;
            }

            return true;
        }
    }
}
