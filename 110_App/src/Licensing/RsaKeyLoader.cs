using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace Licensing
{
    class RsaKeyLoader
    {
        private const string BEGIN = "-----BEGIN PUBLIC KEY-----";
        private const string END = "-----END PUBLIC KEY-----";

        public static RSACryptoServiceProvider LoadPublicKey(string publicKeyPEM)
        {
            byte[] DER = ExtractDER(publicKeyPEM.Trim());

            if (DER == null)
                return null;

            return DecodePublicKey(DER);
        }

        private static byte[] ExtractDER(string pem)
        {
            string clean = pem.Trim();
            if (!clean.StartsWith(BEGIN) || !clean.EndsWith(END))
            {
                return null;
            }

            StringBuilder sb = new StringBuilder(clean);
            sb.Replace(BEGIN, String.Empty);
            sb.Replace(END, String.Empty);
            string base64 = sb.ToString().Trim();
            byte[] der;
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

        static RSACryptoServiceProvider DecodePublicKey(byte[] der)
        {
            // encoded OID sequence for  PKCS #1 rsaEncryption szOID_RSA_RSA = "1.2.840.113549.1.1.1"
            byte[] SeqOID = { 0x30, 0x0D, 0x06, 0x09, 0x2A, 0x86, 0x48, 0x86, 0xF7, 0x0D, 0x01, 0x01, 0x01, 0x05, 0x00 };

            byte[] seq = new byte[15];
            try
            {
                // ---------  Set up stream to read the asn.1 encoded SubjectPublicKeyInfo blob  ------
                using (MemoryStream mem = new MemoryStream(der))
                using (BinaryReader binr = new BinaryReader(mem)) //wrap Memory Stream with BinaryReader for easy reading
                {
                    ushort twobytes = binr.ReadUInt16();
                    switch (twobytes)
                    {
                        case 0x8130:
                            binr.ReadByte();
                            break;
                        case 0x8230:
                            binr.ReadInt16();
                            break;
                        default:
                            return null;
                    }

                    seq = binr.ReadBytes(15);       //read the Sequence OID
                    if (!CompareBytes(seq, SeqOID))            //make sure Sequence for OID is correct
                        return null;

                    twobytes = binr.ReadUInt16();
                    if (twobytes == 0x8103)
                        binr.ReadByte();
                    else if (twobytes == 0x8203)
                        binr.ReadInt16();
                    else
                        return null;

                    byte bt = binr.ReadByte();
                    if (bt != 0x00)     //expect null byte next
                        return null;

                    twobytes = binr.ReadUInt16();
                    if (twobytes == 0x8130)
                        binr.ReadByte();
                    else if (twobytes == 0x8230)
                        binr.ReadInt16();
                    else
                        return null;

                    twobytes = binr.ReadUInt16();
                    byte lowbyte = 0x00;
                    byte highbyte = 0x00;

                    if (twobytes == 0x8102) //data read as little endian order (actual data order for Integer is 
                        lowbyte = binr.ReadByte(); // 2 bytes followed by Integer value)
                    else if (twobytes == 0x8202)
                    {
                        highbyte = binr.ReadByte(); //advance 2 bytes
                        lowbyte = binr.ReadByte();
                    }
                    else
                        return null;
                    byte[] modint = { lowbyte, highbyte, 0x00, 0x00 };   //reverse byte order since asn.1 key uses big endian order
                    int modsize = BitConverter.ToInt32(modint, 0);

                    byte firstbyte = binr.ReadByte();
                    binr.BaseStream.Seek(-1, SeekOrigin.Current);

                    if (firstbyte == 0x00)
                    {   //if first byte (highest order) of modulus is zero, don't include it
                        binr.ReadByte();    //skip this null byte
                        modsize -= 1;   //reduce modulus buffer size by 1
                    }

                    byte[] modulus = binr.ReadBytes(modsize);   //read the modulus bytes

                    if (binr.ReadByte() != 0x02)            //expect an Integer for the exponent data
                        return null;
                    int expbytes = (int)binr.ReadByte();        // should only need one byte for actual exponent data (for all useful values)
                    byte[] exponent = binr.ReadBytes(expbytes);

                    // ------- create RSACryptoServiceProvider instance and initialize with public key -----
                    RSACryptoServiceProvider result = new RSACryptoServiceProvider();

                    RSAParameters RSAKeyInfo = new RSAParameters();
                    RSAKeyInfo.Modulus = modulus;
                    RSAKeyInfo.Exponent = exponent;
                    result.ImportParameters(RSAKeyInfo);

                    return result;
                }

            }
            catch (Exception)
            {
                //something wrong --> return failure
                return null;
            }
        }

        private static bool CompareBytes(byte[] compare, byte[] toCompare)
        {   //compare two byte arrays (assume equal starting length)
            if (compare.Length != toCompare.Length)
                return false;

            int i = 0;
            foreach (byte c in compare)
                if (c != toCompare[i])
                    return false;
                else { i++; }
            return true;
        }
    }
}
