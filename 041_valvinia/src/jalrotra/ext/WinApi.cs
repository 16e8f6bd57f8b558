/*
 * Declares CryptoAPI constants, P/Invoke entry points in advapi32.dll and Crypt32.dll, and
 * sequential-layout structs that callers fill and pass by reference to those functions. Handles
 * travel as IntPtr. A provider context from CryptAcquireContext feeds CryptCreateHash and
 * CryptGetUserKey. The hash is then filled with CryptHashData and either read with
 * CryptGetHashParam or signed with CryptSignHash. Hash and key handles are destroyed before their
 * context is released. Message signing, verifying and decrypting use the *_PARA structs, whose
 * size field must hold Marshal.SizeOf of the struct. CRYPT_BLOB adds byte-wise comparison over
 * unmanaged memory.
 */
using System;
using System.Runtime.InteropServices;
/// <summary>
/// CAdES API
/// </summary>
namespace jalrotra.ext
{
    /// <summary>
    /// Static holder only: every constant, extern and nested struct is reached through the class
    /// name, and no instance state exists.
    /// </summary>
    public class WinApi
    {
        #region WinApi section constants
        /// <summary>
        /// CryptoAPI constants from WinCrypt.h
        /// </summary>
        public const int CRYPT_VERIFYCONTEXT = unchecked((int)0xF0000000);
        public const uint ALG_TYPE_ANY = (0);
        /// <summary>
        /// 4 &lt;&lt; 13 is 0x8000, the class bits OR-ed into each hash algorithm id below.
        /// </summary>
        public const uint ALG_CLASS_HASH = (4 << 13);
        public const uint ALG_SID_GR3411 = 30;
        public const uint ALG_SID_GR3411_2012_256 = 33;
        public const uint ALG_SID_GR3411_2012_512 = 34;
        /// <summary>
        /// Traced value: 0x8000 | 0x800 | 30 gives 0x881E. The two 2012 ids differ only in the last
        /// term and give 0x8821 and 0x8822. These are passed as algId to CryptCreateHash.
        /// </summary>
        public const uint CALG_GR3411 = (ALG_CLASS_HASH | (4 << 9) | ALG_SID_GR3411);
        public const uint CALG_GR3411_2012_256 = (ALG_CLASS_HASH | (4 << 9) | ALG_SID_GR3411_2012_256);
        public const uint CALG_GR3411_2012_512 = (ALG_CLASS_HASH | (4 << 9) | ALG_SID_GR3411_2012_512);
        /// <summary>
        /// Passed as dwProvType to CryptAcquireContext.
        /// </summary>
        public const int PROV_GOST_2001_DH = 75;
        public const int PROV_GOST_2012_256 = 80;
        public const int PROV_GOST_2012_512 = 81;
        /// <summary>
        /// As dwParam to CryptGetHashParam, this reads the finished hash value into pbData.
        /// </summary>
        public const int HP_HASHVAL = 0x0002;
        /// <summary>
        /// Property ids for the propertyId argument of CertGetCertificateContextProperty.
        /// </summary>
        public const int CERT_KEY_PROV_INFO_PROP_ID = 2;
        public const int CERT_HASH_PROP_ID = 3;
        /// <summary>
        /// CertOpenStore takes the provider as IntPtr, so this value is wrapped as new IntPtr(10)
        /// rather than passed as a string.
        /// </summary>
        public const int CERT_STORE_PROV_SYSTEM = 10;
        public const int CERT_STORE_READONLY_FLAG = 0x00008000;
        /// <summary>
        /// These are 0x10000 and 0x20000. They are OR-ed into CertOpenStore flags, for example with
        /// CERT_STORE_READONLY_FLAG to give 0x18000.
        /// </summary>
        public const int CERT_SYSTEM_STORE_CURRENT_USER = (1 << 16);
        public const int CERT_SYSTEM_STORE_LOCAL_MACHINE = (2 << 16);
        /// <summary>
        /// These HRESULTs exceed int.MaxValue, so unchecked casts turn them into the negative ints
        /// that Marshal.GetLastWin32Error returns.
        /// </summary>
        public const int CRYPT_E_NO_SIGNER = unchecked((int)0x8009200E);
        public const int CRYPT_E_NOT_FOUND = unchecked((int)0x80092004);
        /// <summary>
        /// Equals X509_ASN_ENCODING | PKCS_7_ASN_ENCODING, that is 0x00010001, written out as
        /// literals.
        /// </summary>
        public const int ENCODING = (0x00000001 | 0x00010000);
        /// <summary>
        /// CertEnumCertificatesInStore can leave either this code or CRYPT_E_NOT_FOUND when it
        /// returns zero at the end of a store.
        /// </summary>
        public const int ERROR_NO_MORE_FILES = 0x12;
        public const int NTE_BAD_SIGNATURE = unchecked((int)0x80090006);
        public const int PKCS_7_ASN_ENCODING = 0x00010000;
        public const int X509_ASN_ENCODING = 0x00000001;
        /// <summary>
        /// GOST Algorithm OIDs
        /// </summary>
        public const string OID_GOST_34_11_94 = "1.2.643.2.2.3";
        /// <summary>
        /// OID strings go into CRYPT_ALGORITHM_IDENTIFIER.objectIdAnsiString, where they are
        /// marshaled as ANSI.
        /// </summary>
        public const string OID_GOST_34_11_2012_256 = "1.2.643.7.1.1.3.2";
        public const string OID_GOST_34_11_2012_512 = "1.2.643.7.1.1.3.3";
        /// <summary>
        /// Message option flags
        /// </summary>
        public const int CMSG_DETACHED_FLAG = 0x00000004;
        /// <summary>
        /// CMSG_SIGNED is the dwMsgType for CryptMsgOpenToEncode. CMSG_DETACHED_FLAG in dwFlags
        /// leaves the content out of the encoded message.
        /// </summary>
        public const int CMSG_SIGNED = 2;
        /// <summary>
        /// These are bit flags combined with OR. Each CPCMSG value equals its CPCRYPT_MESSAGE
        /// counterpart: 0x100 and 0x200.
        /// </summary>
        public const int CPCMSG_CADES_STRICT = 0x00000100;
        public const int CPCMSG_CADES_DISABLE = 0x00000200;
        public const int CPCMSG_CADES_DISABLE_CERT_SEARCH = 0x00000400;
        public const int CPCRYPT_MESSAGE_CADES_STRICT = 0x00000100;
        public const int CPCRYPT_MESSAGE_CADES_DISABLE = 0x00000200;
        #endregion
        #region WinApi section DllImport        
        /// <summary>
        /// Every entry with SetLastError = true lets Marshal.GetLastWin32Error report the failure
        /// after a false or zero return. Here, passing null pbData first returns the needed length
        /// in pdwDataLen.
        /// </summary>
        [DllImport("advapi32.dll", SetLastError = true)]
        public static extern bool CryptGetHashParam(IntPtr hHash, int dwParam, [In, Out] byte[] pbData, ref uint pdwDataLen, int dwFlags);
        /// <summary>
        /// Destroy hash and key handles before releasing the context they were created from.
        /// </summary>
        [DllImport("advapi32.dll", SetLastError = true)]
        public static extern bool CryptReleaseContext(IntPtr hProv, int dwFlags);
        [DllImport("advapi32.dll", SetLastError = true)]
        public static extern bool CryptDestroyKey(IntPtr hKey);
        [DllImport("advapi32.dll", SetLastError = true)]
        public static extern bool CryptDestroyHash(IntPtr hHash);
        /// <summary>
        /// Call once with null pbSignature to learn pdwSigLen, then again with an array of that
        /// size. dwKeySpec picks the key pair in the acquired context.
        /// </summary>
        [DllImport("Advapi32.dll", SetLastError = true)]
        public static extern bool CryptSignHash(IntPtr hHash, int dwKeySpec, [MarshalAs(UnmanagedType.LPWStr)] string sDescription, int dwFlags, [Out] byte[] pbSignature, ref int pdwSigLen);
        /// <summary>
        /// May be called repeatedly to feed data in pieces. After HP_HASHVAL has been read, the
        /// hash is finished and accepts no more data.
        /// </summary>
        [DllImport("Advapi32.dll", SetLastError = true)]
        public static extern bool CryptHashData(IntPtr hHash, [MarshalAs(UnmanagedType.LPArray)] byte[] pbData, [MarshalAs(UnmanagedType.U4)] Int32 dwDataLen, [MarshalAs(UnmanagedType.U4)] Int32 dwFlags);
        /// <summary>
        /// On success, hProv receives the handle. CharSet.Auto selects the wide-character export on
        /// Windows NT-based systems.
        /// </summary>
        [DllImport("advapi32.dll", SetLastError = true, CharSet = CharSet.Auto)]
        public static extern bool CryptAcquireContext(ref IntPtr hProv, string pszContainer, string pszProvider, int dwProvType, int dwFlags);
        /// <summary>
        /// hKey is IntPtr.Zero for unkeyed hash algorithms. phHash receives the handle, which is
        /// later freed with CryptDestroyHash.
        /// </summary>
        [DllImport("advapi32.dll", SetLastError = true, CharSet = CharSet.Auto)]
        public static extern bool CryptCreateHash(IntPtr hProv, uint algId, IntPtr hKey, uint dwFlags, ref IntPtr phHash);
        /// <summary>
        /// The key handle returned in phUserKey is freed with CryptDestroyKey.
        /// </summary>
        [DllImport("Advapi32.dll", SetLastError = true)]
        public static extern bool CryptGetUserKey(IntPtr hProv, int dwKeySpec, ref IntPtr phUserKey);
        /// <summary>
        /// Call with a zero buffer to learn bufferLength, then with unmanaged memory of that size.
        /// The parameters usually come from CreateForPinnedStoreHandle.
        /// </summary>
        [DllImport("Crypt32.dll", SetLastError = true)]
        public static extern bool CryptDecryptMessage(ref CRYPT_DECRYPT_MESSAGE_PARA parameters, IntPtr encryptedData, int encryptedDataSize, IntPtr decryptedDataBuffer, ref int bufferLength, IntPtr certificate);
        /// <summary>
        /// contents and contentsSizes are parallel arrays of contentsCount entries, so contents[i]
        /// points to contentsSizes[i] bytes. A zero buffer first returns the needed signatureSize.
        /// </summary>
        [DllImport("Crypt32.dll", SetLastError = true)]
        public static extern bool CryptSignMessage(ref CRYPT_SIGN_MESSAGE_PARA parameters, [MarshalAs(UnmanagedType.Bool)] bool detachedSignature, int contentsCount, IntPtr[] contents, int[] contentsSizes, IntPtr buffer, ref int signatureSize);
        /// <summary>
        /// A nonzero certificate returned here must be freed with CertFreeCertificateContext.
        /// </summary>
        [DllImport("Crypt32.dll", SetLastError = true)]
        public static extern bool CryptVerifyDetachedMessageSignature(ref CRYPT_VERIFY_MESSAGE_PARA parameters, int signerIndex, byte[] signature, int signatureSize, int contentsCount, IntPtr[] contents, int[] contentsSizes, out IntPtr certificate);
        [DllImport("Crypt32.dll", SetLastError = true)]
        public static extern bool CertCloseStore(IntPtr store, int flags);
        /// <summary>
        /// Returns zero on failure. A nonzero context is freed with CertFreeCertificateContext.
        /// </summary>
        [DllImport("Crypt32.dll", SetLastError = true)]
        public static extern IntPtr CertCreateCertificateContext(int encoding, [In] byte[] certificateData, int certificateDataSize);
        /// <summary>
        /// Raises the context's reference count, so each duplicate needs its own
        /// CertFreeCertificateContext. No SetLastError is set, so Marshal.GetLastWin32Error does
        /// not report this call.
        /// </summary>
        [DllImport("Crypt32.dll")]
        public static extern IntPtr CertDuplicateCertificateContext(IntPtr certificate);
        /// <summary>
        /// Each call frees the context passed as previousCertificate. Only a context kept when
        /// leaving the loop early must be freed by the caller.
        /// </summary>
        [DllImport("Crypt32.dll", SetLastError = true)]
        public static extern IntPtr CertEnumCertificatesInStore(IntPtr store, IntPtr previousCertificate);
        [DllImport("Crypt32.dll")]
        public static extern bool CertFreeCertificateContext(IntPtr certificate);
        /// <summary>
        /// A zero buffer first returns the needed bufferSize, then unmanaged memory of that size
        /// receives the property.
        /// </summary>
        [DllImport("Crypt32.dll", SetLastError = true)]
        public static extern bool CertGetCertificateContextProperty(IntPtr certificate, int propertyId, [Out] IntPtr buffer, ref int bufferSize);
        /// <summary>
        /// For the system provider, parameters holds the store name as null-terminated UTF-16
        /// bytes, for example Encoding.Unicode.GetBytes("MY\0").
        /// </summary>
        [DllImport("Crypt32.dll", SetLastError = true)]
        public static extern IntPtr CertOpenStore(IntPtr storeProvider, int encoding, IntPtr cryptoProvider, int flags, byte[] parameters);
        /// <summary>
        /// The delegate inside pStreamInfo is marshaled as a function pointer. It must stay
        /// reachable until CryptMsgClose, or the garbage collector may reclaim it while native code
        /// still calls it.
        /// </summary>
        [DllImport("Crypt32.dll", SetLastError = true)]
        public static extern IntPtr CryptMsgOpenToEncode(int dwMsgEncodingType, int dwFlags, int dwMsgType, [In] ref CMSG_SIGNED_ENCODE_INFO pvMsgEncodeInfo, string pszInnerContentObjID, ref CMSG_STREAM_INFO pStreamInfo);
        /// <summary>
        /// Pass fFinal true on the last piece. With streaming, encoded output arrives through the
        /// stream callback rather than a return buffer.
        /// </summary>
        [DllImport("Crypt32.dll", SetLastError = true)]
        public static extern bool CryptMsgUpdate(IntPtr hCryptMsg, [In] byte[] pbData, int cbData, bool fFinal);
        [DllImport("Crypt32.dll", SetLastError = true)]
        public static extern bool CryptMsgUpdate(IntPtr hCryptMsg, [In] IntPtr pbData, int cbData, bool fFinal);
        [DllImport("Crypt32.dll", SetLastError = true)]
        public static extern bool CryptMsgClose(IntPtr hCryptMsg);
        #endregion
        /// <summary>
        /// Field order mirrors the native struct, and flags is left at 0 by the factory below.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct CRYPT_DECRYPT_MESSAGE_PARA
        {
            internal int size;
            internal int encoding;
            internal int storesCount;
            internal IntPtr stores;
            internal int flags;

            /// <summary>
            /// The GCHandle must be allocated as Pinned over the store handle; otherwise
            /// AddrOfPinnedObject throws InvalidOperationException. stores points into that pinned
            /// memory, so the handle must stay allocated until CryptDecryptMessage returns.
            /// storesCount 1 means exactly one store.
            /// </summary>
            internal static CRYPT_DECRYPT_MESSAGE_PARA CreateForPinnedStoreHandle(GCHandle pinnedStoreHandle)
            {
                return new CRYPT_DECRYPT_MESSAGE_PARA
                {
                    size = Marshal.SizeOf(typeof(CRYPT_DECRYPT_MESSAGE_PARA)),
                    encoding = ENCODING,
                    storesCount = 1,
                    stores = pinnedStoreHandle.AddrOfPinnedObject()
                };
            }
        }
        [StructLayout(LayoutKind.Sequential)]
        public struct CMSG_STREAM_INFO
        {
            public int cbContent;
            /// <summary>
            /// Invoked by native code during CryptMsgUpdate. The struct does not keep the delegate
            /// alive by itself.
            /// </summary>
            public StreamOutputCallbackDelegate pfnStreamOutput;
            public IntPtr pvArg;
        }
        [StructLayout(LayoutKind.Sequential)]
        public struct CRYPT_ALGORITHM_IDENTIFIER
        {
            /// <summary>
            /// LPStr keeps the OID ANSI even inside structs declared CharSet.Unicode.
            /// </summary>
            [MarshalAs(UnmanagedType.LPStr)]
            public string objectIdAnsiString;
            /// <summary>
            /// A zeroed blob means no algorithm parameters.
            /// </summary>
            public CRYPT_BLOB parameters;
        }
        /// <summary>
        /// Return true to continue. fFinal is true on the last output chunk.
        /// </summary>
        public delegate bool StreamOutputCallbackDelegate(IntPtr pvArg, IntPtr pbData, int cbData, bool fFinal);
        /// <summary>
        /// Each count field pairs with the pointer after it, which points to an unmanaged array of
        /// that many entries.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct CRYPT_SIGN_MESSAGE_PARA
        {
            internal int size;
            internal int encoding;
            internal IntPtr signerCertificate;
            internal CRYPT_ALGORITHM_IDENTIFIER hashAlgorithm;
            internal IntPtr hashAlgorithmAdditionalParameters;
            internal int certificatesCount;
            internal IntPtr certificates;
            internal int revocationListsCount;
            internal IntPtr revocationLists;
            internal int authenticatedAttributesCount;
            internal IntPtr authenticatedAttributes;
            internal int unauthenticatedAttributesCount;
            internal IntPtr unauthenticatedAttributes;
            internal int flags;
            internal int innerContentType;
            /// <summary>
            /// The trailing hash-encryption fields are only read when size covers them, which
            /// Marshal.SizeOf of this struct ensures.
            /// </summary>
            internal CRYPT_ALGORITHM_IDENTIFIER hashEncryptionAlgorithm;
            internal IntPtr hashEncryptionAlgorithmAdditionalParameters;
        }
        [StructLayout(LayoutKind.Sequential)]
        public struct CRYPT_VERIFY_MESSAGE_PARA
        {
            internal int size;
            internal int encoding;
            internal IntPtr cryptoProvider;
            internal IntPtr getSignerCertificateCallback;
            internal IntPtr callbackCookie;
        }
        [StructLayout(LayoutKind.Sequential)]
        public struct CMSG_SIGNED_ENCODE_INFO
        {
            public int cbSize;
            /// <summary>
            /// rgSigners points to cSigners CMSG_SIGNER_ENCODE_INFO structs copied into unmanaged
            /// memory. Each following count/pointer pair works the same way.
            /// </summary>
            public int cSigners;
            public IntPtr rgSigners;
            public int cCertEncoded;
            public IntPtr rgCertEncoded;
            public int cCrlEncoded;
            public IntPtr rgCrlEncoded;
            public int cAttrCertEncoded;
            public IntPtr rgAttrCertEncoded;
        }
        /// <summary>
        /// CharSet.Unicode does not affect the OID strings, because CRYPT_ALGORITHM_IDENTIFIER
        /// marks them LPStr.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
        public struct CMSG_SIGNER_ENCODE_INFO
        {
            public int cbSize;
            public IntPtr pCertInfo;
            /// <summary>
            /// Holds the provider handle from CryptAcquireContext, and dwKeySpec selects its key
            /// pair.
            /// </summary>
            public IntPtr hCryptProvOrhNCryptKey;
            public int dwKeySpec;
            public CRYPT_ALGORITHM_IDENTIFIER HashAlgorithm;
            public IntPtr pvHashAuxInfo;
            public int cAuthAttr;
            public IntPtr rgAuthAttr;
            public int cUnauthAttr;
            public IntPtr rgUnauthAttr;
            public CERT_ID SignerId;
            public CRYPT_ALGORITHM_IDENTIFIER HashEncryptionAlgorithm;
            public IntPtr pvHashEncryptionAuxInfo;
        }
        /// <summary>
        /// Read with Marshal.PtrToStructure from a context pointer. encodedCertificate points to
        /// encodedCertificateSize bytes that are valid only until the context is freed.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct CERT_CONTEXT
        {
            public int encoding;
            public IntPtr encodedCertificate;
            public int encodedCertificateSize;
            public IntPtr certificateInformation;
            public IntPtr certificateStore;
        }

        [StructLayout(LayoutKind.Sequential)]
        public struct CERT_ID
        {
            public int dwIdChoice;
            /// <summary>
            /// dwIdChoice tells which identifier kind this blob holds.
            /// </summary>
            public CRYPT_BLOB IssuerSerialNumberOrKeyIdOrHashId;
        }

        /// <summary>
        /// A size/pointer pair over unmanaged bytes. The struct does not own or free the memory it
        /// points to.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct CRYPT_BLOB
        {
            public int dataSize;
            public IntPtr data;

            /// <summary>
            /// Takes the pointer first and the size second, the reverse of the field order.
            /// </summary>
            public CRYPT_BLOB(IntPtr data, int dataSize)
            {
                this.dataSize = dataSize;
                this.data = data;
            }

            /// <summary>
            /// Copies dataSize bytes from data into a new managed array. data must point to at
            /// least that many readable bytes.
            /// </summary>
            public byte[] ReadBytes()
            {
                byte[] bytes = new byte[dataSize];
                Marshal.Copy(data, bytes, 0, dataSize);
                return bytes;
            }

            /// <summary>
            /// Compares contents, not addresses, so blobs at different pointers holding the same
            /// bytes are equal.
            /// </summary>
            public override bool Equals(object otherObject)
            {
                if (otherObject == null || GetType() != otherObject.GetType())
                {
                    return false;
                }
                // The GetType check above guarantees this unboxing succeeds.
                CRYPT_BLOB otherBlob = (CRYPT_BLOB)otherObject;
                return CompareBytes(this.ReadBytes(), otherBlob.ReadBytes()) == 0;
            }

            /// <summary>
            /// Returns zero when both arrays are the same reference, including both null. Otherwise
            /// null sorts before non-null.
            /// </summary>
            public static int CompareBytes(byte[] b1, byte[] b2)
            {
                // Get arrays and check for null
                if (b1 == b2) { return 0; } if (b1 == null) { return -1; } if (b2 == null) { return 1; }
                // compare bytes up to the length of the shorter array, then the lengths
                int rankSize = b1.Length; int len = b2.Length; for (int i = 0; i < Math.Min(rankSize, len); i++)
                {
                    // The first differing byte decides the result. For {1,5} against {1,2,3}, the
                    // result is positive.
                    int byteCompareResult = b1[i].CompareTo(b2[i]); if (byteCompareResult != 0)
                    {
                        return byteCompareResult;
                    }
                }
                // When all shared bytes match, the shorter array sorts first. For {1,2} against
                // {1,2,3}, this returns -1.
                return rankSize.CompareTo(len);
            }

            /// <summary>
            /// Throws on every call, so CRYPT_BLOB cannot be a key in hashed collections such as
            /// Dictionary or HashSet.
            /// </summary>
            public override int GetHashCode()
            {
                throw new NotSupportedException();
            }
        }
    }
}
