/*
 * Wraps Windows CryptoAPI functions from crypt32 and advapi32 through P/Invoke, together with
 * structs laid out for those calls, and builds three operations on them: hashing, PKCS#7
 * encryption for recipient certificates, and PKCS#7 signing with an optional signing-time
 * attribute. Each operation copies managed bytes into unmanaged memory and calls the native
 * function. Encryption and signing call it twice, first to learn the output size and then to fill
 * a buffer of that size. The result is copied back to a managed array and every unmanaged block
 * and handle is released. Failures become Win32Exception carrying the code that GetLastError read
 * before any cleanup call could overwrite it. ComputeMd5Hash tries the managed MD5 class first and
 * falls back to ComputeHashNative.
 */
namespace EASendMail {
/// <summary>
/// Every member is static, so no state is shared between calls apart from the constant fields.
/// </summary>
internal sealed class NativeCrypto
{
  /// <summary>
  /// Returns a certificate store handle, or zero on failure; the store is released with
  /// CertCloseStore.
  /// </summary>
  [System.Runtime.InteropServices.DllImport("crypt32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern System.IntPtr PFXImportCertStore(ref NativeCrypto.PfxBlob pPFX, System.IntPtr password, uint dwFlags);

  [System.Runtime.InteropServices.DllImport("crypt32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CertCloseStore(System.IntPtr hCertStore, uint dwFlags);

  /// <summary>
  /// The returned context is released with CertFreeCertificateContext.
  /// </summary>
  [System.Runtime.InteropServices.DllImport("crypt32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern System.IntPtr CertCreateCertificateContext(uint dwCertEncodingType, System.IntPtr pbCertEncoded, uint cbCertEncoded);

  [System.Runtime.InteropServices.DllImport("crypt32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern System.IntPtr CertFindCertificateInStore(System.IntPtr hCertStore, uint dwCertEncodingType, uint dwFindFlags, uint dwFindType, System.IntPtr pvFindPara, System.IntPtr pPrevCertContext);

  /// <summary>
  /// Overload that marshals a PfxBlob as the find parameter instead of a raw pointer.
  /// </summary>
  [System.Runtime.InteropServices.DllImport("crypt32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern System.IntPtr CertFindCertificateInStore(System.IntPtr hCertStore, uint dwCertEncodingType, uint dwFindFlags, uint dwFindType, NativeCrypto.PfxBlob pvFindPara, System.IntPtr pPrevCertContext);

  [System.Runtime.InteropServices.DllImport("crypt32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern System.IntPtr CertFindChainInStore(System.IntPtr hCertStore, uint dwCertEncodingType, uint dwFindFlags, uint dwFindType, System.IntPtr pvFindPara, System.IntPtr pPrevChainContext);

  [System.Runtime.InteropServices.DllImport("crypt32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CertCompareCertificate(uint dwCertEncodingType, System.IntPtr pCertId1, System.IntPtr pCertId2);

  [System.Runtime.InteropServices.DllImport("crypt32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CertFreeCertificateContext(System.IntPtr pCertContext);

  /// <summary>
  /// Returns the same context with its reference count raised, so each duplicate needs its own
  /// CertFreeCertificateContext.
  /// </summary>
  [System.Runtime.InteropServices.DllImport("crypt32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern System.IntPtr CertDuplicateCertificateContext(System.IntPtr pCertContext);

  [System.Runtime.InteropServices.DllImport("crypt32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern System.IntPtr CertDuplicateStore(System.IntPtr hCertStore);

  [System.Runtime.InteropServices.DllImport("crypt32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern System.IntPtr CertOpenStore(System.IntPtr lpszStoreProvider, uint dwEncodingType, System.IntPtr hCryptProv, uint dwFlags, System.IntPtr pvPara);

  /// <summary>
  /// Passing zero for pvData makes the call report only the required size in pcbData.
  /// </summary>
  [System.Runtime.InteropServices.DllImport("crypt32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CertGetCertificateContextProperty(System.IntPtr pCertContext, uint dwPropId, System.IntPtr pvData, ref uint pcbData);

  /// <summary>
  /// The protocol name goes in as a raw pointer, so the caller must supply a null-terminated UTF-16
  /// string.
  /// </summary>
  [System.Runtime.InteropServices.DllImport("crypt32.dll", CharSet = System.Runtime.InteropServices.CharSet.Unicode, SetLastError = true)]
  public static extern System.IntPtr CertOpenSystemStoreW(System.IntPtr hProv, System.IntPtr szSubsystemProtocol);

  [System.Runtime.InteropServices.DllImport("crypt32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern System.IntPtr CertGetIssuerCertificateFromStore(System.IntPtr hCertStore, System.IntPtr pSubjectContext, System.IntPtr pPrevIssuerContext, ref uint pdwFlags);

  /// <summary>
  /// rgpbToBeSigned and rgcbToBeSigned are parallel arrays with cToBeSigned entries each; a zero
  /// pbSignedBlob turns the call into a size query.
  /// </summary>
  [System.Runtime.InteropServices.DllImport("crypt32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CryptSignMessage(ref NativeCrypto.SignMessagePara pSignPara, bool fDetachedSignature, uint cToBeSigned, System.IntPtr[] rgpbToBeSigned, uint[] rgcbToBeSigned, System.IntPtr pbSignedBlob, ref uint pcbSignedBlob);

  [System.Runtime.InteropServices.DllImport("crypt32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CryptEncryptMessage(ref NativeCrypto.EncryptMessagePara pEncryptPara, uint cRecipientCert, System.IntPtr[] rgpRecipientCert, System.IntPtr pbToBeEncrypted, uint cbToBeEncrypted, System.IntPtr pbEncryptedBlob, ref uint pcbEncryptedBlob);

  [System.Runtime.InteropServices.DllImport("crypt32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CryptAcquireCertificatePrivateKey(System.IntPtr pCert, uint dwFlags, System.IntPtr pvParameters, ref System.IntPtr phCryptProvOrNCryptKey, ref uint pdwKeySpec, System.IntPtr pfCallerFreeProvOrNCryptKey);

  [System.Runtime.InteropServices.DllImport("crypt32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CryptEncodeObject(uint dwCertEncodingType, System.IntPtr lpszStructType, System.IntPtr pvStructInfo, System.IntPtr pbEncoded, ref uint pcbEncoded);

  [System.Runtime.InteropServices.DllImport("crypt32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CryptDecodeObject(uint dwCertEncodingType, System.IntPtr lpszStructType, System.IntPtr pbEncoded, uint cbEncoded, uint dwFlags, System.IntPtr pvStructInfo, ref uint pcbStructInfo);

  /// <summary>
  /// Passing zero for psz and csz returns the number of characters needed, including the
  /// terminator.
  /// </summary>
  [System.Runtime.InteropServices.DllImport("crypt32.dll", EntryPoint = "CertNameToStrW", CharSet = System.Runtime.InteropServices.CharSet.Unicode, SetLastError = true)]
  public static extern uint CertNameToStrW(uint dwCertEncodingType, System.IntPtr pName, uint dwStrType, System.IntPtr psz, uint csz);

  /// <summary>
  /// Strings are marshalled as ANSI; a null container selects the default key container.
  /// </summary>
  [System.Runtime.InteropServices.DllImport("advapi32.dll", CharSet = System.Runtime.InteropServices.CharSet.Ansi, SetLastError = true)]
  public static extern bool CryptAcquireContextA(ref System.IntPtr phProv, string szContainer, string szProvider, uint dwProvType, uint dwFlags);

  [System.Runtime.InteropServices.DllImport("advapi32.dll", CharSet = System.Runtime.InteropServices.CharSet.Unicode, SetLastError = true)]
  public static extern bool CryptAcquireContextW(ref System.IntPtr phProv, System.IntPtr szContainer, System.IntPtr szProvider, uint dwProvType, uint dwFlags);

  [System.Runtime.InteropServices.DllImport("advapi32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CryptReleaseContext(System.IntPtr hProv, uint dwFlags);

  [System.Runtime.InteropServices.DllImport("advapi32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CryptCreateHash(System.IntPtr hProv, uint Algid, System.IntPtr hKey, uint dwFlags, ref System.IntPtr phHash);

  [System.Runtime.InteropServices.DllImport("advapi32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CryptHashData(System.IntPtr hHash, System.IntPtr pbData, uint dwDataLen, uint dwFlags);

  /// <summary>
  /// Overload that passes a managed array directly, so the caller does not have to copy it into
  /// unmanaged memory first.
  /// </summary>
  [System.Runtime.InteropServices.DllImport("advapi32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CryptHashData(System.IntPtr hHash, byte[] pbData, uint dwDataLen, uint dwFlags);

  [System.Runtime.InteropServices.DllImport("advapi32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CryptSignHash(System.IntPtr hHash, uint dwKeySpec, System.IntPtr szDescription, uint dwFlags, System.IntPtr pbSignature, ref uint pdwSigLen);

  [System.Runtime.InteropServices.DllImport("advapi32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CryptDestroyHash(System.IntPtr hHash);

  [System.Runtime.InteropServices.DllImport("advapi32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CryptGetHashParam(System.IntPtr hHash, uint dwParam, byte[] pbData, ref uint pdwDataLen, uint dwFlags);

  /// <summary>
  /// Key handles are declared as UIntPtr here and in the next three imports, while context and hash
  /// handles use IntPtr, so callers must pass the matching type.
  /// </summary>
  [System.Runtime.InteropServices.DllImport("advapi32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CryptDestroyKey(System.UIntPtr hKey);

  [System.Runtime.InteropServices.DllImport("advapi32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CryptImportKey(System.IntPtr hProv, byte[] pbData, uint dwDataLen, System.UIntPtr hPubKey, uint dwFlags, ref System.UIntPtr phKey);

  [System.Runtime.InteropServices.DllImport("advapi32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CryptGetUserKey(System.IntPtr hProv, uint dwKeySpec, ref System.UIntPtr phUserKey);

  /// <summary>
  /// In and Out make the marshaller copy the exported key bytes back into the managed array.
  /// </summary>
  [System.Runtime.InteropServices.DllImport("advapi32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CryptExportKey(System.UIntPtr hKey, System.UIntPtr hExpKey, uint dwBlobType, uint dwFlags, [System.Runtime.InteropServices.In, System.Runtime.InteropServices.Out] byte[] pbData, ref uint pdwDataLen);


  /// <summary>
  /// EntryPoint binds to the wide function, and CharSet.Auto marshals the string arguments as
  /// UTF-16 on NT-based Windows.
  /// </summary>
  [System.Runtime.InteropServices.DllImport("advapi32.dll", EntryPoint = "CryptAcquireContextW", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
  public static extern bool CryptAcquireContextW2(ref System.IntPtr phProv, string szContainer, string szProvider, uint dwProvType, uint dwFlags);

  public static readonly uint MessageTypeSeven = 7;
  public static readonly uint KeySpecKeyExchange = 1;
  public static readonly uint KeySpecSignature = 2;
  public static readonly uint CRYPT_MACHINE_KEYSET = 32;
  public static readonly uint CRYPT_USER_KEYSET = 4096;
  /// <summary>
  /// Encoding flags are combined with OR, so Pkcs7AsnEncoding | X509AsnEncoding below gives 65536 |
  /// 1 = 65537.
  /// </summary>
  public static readonly uint CertEncodingFlag = 1;
  public static readonly uint SecondaryEncodingFlag = 2;
  public static readonly uint X509AsnEncoding = 1;
  public static readonly uint Pkcs7AsnEncoding = 65536;
  /// <summary>
  /// Holds the same OID string that SignMessage writes for the MD5 case; the field is static but
  /// not readonly.
  /// </summary>
  public static string Md5Oid = "1.2.840.113549.2.5";
  /// <summary>
  /// These structs use the default sequential layout, so field order and field types must match the
  /// native structures they are passed as. Here Size is a byte count and Data points at the bytes.
  /// </summary>
  public struct AttributeValue
  {
    public int Size;
    public System.IntPtr Data;
  }

  public struct CertPublicKeyInfo
  {
    public NativeCrypto.AlgorithmIdentifier Algorithm;
    public NativeCrypto.BitBlob PublicKey;
  }

  public struct FileTime
  {
    public uint Low;
    public uint High;
  }

  /// <summary>
  /// Struct string fields marshal as ANSI by default, so ObjectId reaches native code as a pointer
  /// to an ANSI OID string.
  /// </summary>
  public struct AlgorithmIdentifier
  {
    public string ObjectId;
    public NativeCrypto.AttributeValue Parameters;
  }

  public struct CertStoreInfo
  {
    public uint Flags;
    public System.IntPtr Handle;
    public uint Count;
    public System.IntPtr Items;
    public System.IntPtr Extra;
  }

  /// <summary>
  /// CbSize must hold the marshalled size of this struct, and SignMessage sets it with
  /// Marshal.SizeOf.
  /// </summary>
  public struct SignMessagePara
  {
    public uint CbSize;
    public uint MsgEncodingType;
    public System.IntPtr SigningCertificate;
    public NativeCrypto.AlgorithmIdentifier HashAlgorithm;
    public System.IntPtr HashAuxInfo;
    public uint CertCount;
    public System.IntPtr Certificates;
    public uint CrlCount;
    public System.IntPtr Crls;
    public uint AuthAttrCount;
    public System.IntPtr AuthAttributes;
    public uint UnauthAttrCount;
    public System.IntPtr UnauthAttributes;
    public uint Flags;
    public uint InnerContentType;
    public NativeCrypto.AlgorithmIdentifier HashEncryptionAlgorithm;
    public System.IntPtr HashEncryptionAuxInfo;
  }

  /// <summary>
  /// Size is the byte count of the block that Data points to.
  /// </summary>
  public struct PfxBlob
  {
    public uint Size;
    public System.IntPtr Data;
  }

  public struct EncryptMessagePara
  {
    public uint CbSize;
    public uint MsgEncodingType;
    public System.IntPtr Provider;
    public NativeCrypto.AlgorithmIdentifier ContentAlgorithm;
    public System.IntPtr EncryptionAuxInfo;
    public uint Flags;
    public uint InnerContentType;
  }

  /// <summary>
  /// The nested structs are embedded inline, so each one's size shifts every field after it.
  /// </summary>
  public struct CertInfo
  {
    public uint Version;
    public NativeCrypto.AttributeValue SerialNumber;
    public NativeCrypto.AlgorithmIdentifier SignatureAlgorithm;
    public NativeCrypto.AttributeValue Issuer;
    public NativeCrypto.FileTime NotBefore;
    public NativeCrypto.FileTime NotAfter;
    public NativeCrypto.AttributeValue Subject;
    public NativeCrypto.CertPublicKeyInfo PublicKeyInfo;
    public NativeCrypto.BitBlob IssuerUniqueId;
    public NativeCrypto.BitBlob SubjectUniqueId;
    public uint ExtensionCount;
    public System.IntPtr Extensions;
  }

  public struct Attribute
  {
    public System.IntPtr ObjectId;
    public uint ValueCount;
    public System.IntPtr Values;
  }

  public struct ByteBlob
  {
    public int UnusedBits;
    public byte[] Data;
  }

  /// <summary>
  /// Length counts bytes at Data, and UnusedBits counts the unused bits at the end of the last
  /// byte.
  /// </summary>
  public struct BitBlob
  {
    public int Length;
    public System.IntPtr Data;
    public uint UnusedBits;
  }

  public struct CertChainParams
  {
    public System.IntPtr Field0;
    public System.IntPtr Field1;
    public uint Field2;
    public uint Field3;
    public uint Field4;
    public System.IntPtr Field5;
    public uint Field6;
  }

  /// <summary>
  /// Hashes data, followed by extra, with the CryptoAPI algorithm id given and returns the digest
  /// bytes. It returns null when data is null or empty, and throws Win32Exception when a native
  /// call fails. Every path that leaves the method after acquiring the context destroys the hash
  /// and releases the context first.
  /// </summary>
  internal static byte[] ComputeHashNative(uint algorithmId, byte[] data, byte[] extra)
  {
    System.IntPtr provider = System.IntPtr.Zero;
    uint provRsaFull = 1;
    uint provRsaAes = 24;
    uint providerType = provRsaFull;
    string providerName = null;
    uint newKeySet = 0x00000008;
    uint verifyContext = 0xF0000000;
    uint calgSha256 = 0x800C;
    uint calgMd5 = 0x8003;
    // An id of 0 selects MD5, so ComputeHashNative(0, data, null) returns a 16-byte MD5 digest.
    if (algorithmId == 0)
    {
      algorithmId = calgMd5;
    }

    // SHA-256 needs the named AES provider and its type; every other id uses the default provider
    // of type 1.
    if (algorithmId == calgSha256)
    {
      providerName = "Microsoft Enhanced RSA and AES Cryptographic Provider";
      providerType = provRsaAes;
    }

    // The verify-context flag asks for a context without a persistent key container, which is
    // enough for hashing.
    bool acquired = CryptAcquireContextA(ref provider, null, providerName, providerType, verifyContext);
    if (!acquired)
    {
      // The second attempt adds the new-keyset flag; a Win32Exception is thrown only if both
      // attempts fail.
      acquired = CryptAcquireContextA(ref provider, null, providerName, providerType, newKeySet | verifyContext);
      if (!acquired)
      {
        throw new System.ComponentModel.Win32Exception();
      }
    }

    System.IntPtr hash = System.IntPtr.Zero;
    if (!CryptCreateHash(provider, algorithmId, System.IntPtr.Zero, 0, ref hash))
    {
      // The error code is read before CryptReleaseContext runs, because that P/Invoke would
      // overwrite the last-error value.
      int createError = GetLastError();
      CryptReleaseContext(provider, 0);
      throw new System.ComponentModel.Win32Exception(createError);
    }

    // A null or empty data array returns null even when extra is non-empty, and the hash already
    // created is destroyed first.
    if (data == null)
    {
      CryptDestroyHash(hash);
      CryptReleaseContext(provider, 0);
      return null;
    }

    if (data.Length == 0)
    {
      CryptDestroyHash(hash);
      CryptReleaseContext(provider, 0);
      return null;
    }

    if (!CryptHashData(hash, data, (uint)data.Length, 0))
    {
      int dataError = GetLastError();
      CryptDestroyHash(hash);
      CryptReleaseContext(provider, 0);
      throw new System.ComponentModel.Win32Exception(dataError);
    }

    // Hashing extra after data makes the digest cover both in sequence; data "ab" with extra "c"
    // gives the hash of "abc".
    if (extra != null && extra.Length > 0)
    {
      if (!CryptHashData(hash, extra, (uint)extra.Length, 0))
      {
        int extraError = GetLastError();
        CryptDestroyHash(hash);
        CryptReleaseContext(provider, 0);
        throw new System.ComponentModel.Win32Exception(extraError);
      }
    }

    // length goes in as the buffer capacity of 128 and comes back as the digest size, for example
    // 16 for MD5 or 32 for SHA-256.
    byte[] buffer = new byte[128];
    uint length = 128;
    // HP_HASHVALUE
    uint hashValueParam = 0x0002;
    if (!CryptGetHashParam(hash, hashValueParam, buffer, ref length, 0))
    {
      int paramError = GetLastError();
      CryptDestroyHash(hash);
      CryptReleaseContext(provider, 0);
      throw new System.ComponentModel.Win32Exception(paramError);
    }

    // Only the first length bytes are copied out, so the result is exactly the digest size.
    byte[] result = new byte[length];
    System.Buffer.BlockCopy(buffer, 0, result, 0, (int)length);
    CryptDestroyHash(hash);
    CryptReleaseContext(provider, 0);
    return result;
  }

  /// <summary>
  /// Computes an MD5 digest of data followed by extra with the managed MD5 class. algorithmId is
  /// used only when the method falls back to ComputeHashNative.
  /// </summary>
  internal static byte[] ComputeMd5Hash(uint algorithmId, byte[] data, byte[] extra)
  {
    try
    {
      System.Security.Cryptography.MD5CryptoServiceProvider md5 = new System.Security.Cryptography.MD5CryptoServiceProvider();
      // A null or empty extra gives the digest of data alone, so a missing suffix and an empty
      // suffix give the same result.
      if (extra == null)
      {
        byte[] plainHash;
        plainHash = md5.ComputeHash(data);
        md5.Clear();
        return plainHash;
      }

      if (extra.Length == 0)
      {
        byte[] emptyExtraHash;
        emptyExtraHash = md5.ComputeHash(data);
        md5.Clear();
        return emptyExtraHash;
      }

      // The output buffer is the input array at the same offset, so data is left unchanged.
      // TransformFinalBlock then adds extra and completes the hash that the Hash property returns.
      md5.TransformBlock(data, 0, data.Length, data, 0);
      md5.TransformFinalBlock(extra, 0, extra.Length);
      byte[] combinedHash = md5.Hash;
      md5.Clear();
      return combinedHash;
    }
    catch (System.Exception)
    {
    }

    // Any exception in the managed path ends up here. For example, a null data array makes
    // ComputeHash throw, and the native path then returns null for it.
    return ComputeHashNative(algorithmId, data, extra);
  }

  /// <summary>
  /// Encrypts data as a PKCS#7 enveloped message for the recipient certificate contexts given. It
  /// acquires a provider, queries the output size, encrypts into a buffer of that size and returns
  /// the encoded bytes. The input buffer and the provider are released on every path past
  /// acquisition.
  /// </summary>
  internal static byte[] EncryptMessage(System.IntPtr[] recipients, byte[] data, EncryptionAlgorithmType algorithm)
  {
    uint providerType = 0x00000001;
    // The RC2 OID is the starting value, so an enum value that matches no case below encrypts with
    // it.
    string algorithmOid = "1.2.840.113549.3.2";
    switch (algorithm)
    {
      case EncryptionAlgorithmType.ENCRYPTION_ALGORITHM_RC2:
        algorithmOid = "1.2.840.113549.3.2";
        break;
      case EncryptionAlgorithmType.ENCRYPTION_ALGORITHM_RC4:
        algorithmOid = "1.2.840.113549.3.4";
        break;
      case EncryptionAlgorithmType.ENCRYPTION_ALGORITHM_DES:
        algorithmOid = "1.3.14.3.2.7";
        break;
      case EncryptionAlgorithmType.ENCRYPTION_ALGORITHM_3DES:
        algorithmOid = "1.2.840.113549.3.7";
        break;
      case EncryptionAlgorithmType.ENCRYPTION_ALGORITHM_AES128:
        algorithmOid = "2.16.840.1.101.3.4.1.2";
        break;
      case EncryptionAlgorithmType.ENCRYPTION_ALGORITHM_AES192:
        algorithmOid = "2.16.840.1.101.3.4.1.22";
        break;
      case EncryptionAlgorithmType.ENCRYPTION_ALGORITHM_AES256:
        algorithmOid = "2.16.840.1.101.3.4.1.42";
        break;
    }

    uint newKeySet = 8;

    System.IntPtr provider = new System.IntPtr(0);
    // Four acquisitions are tried in order: the default user key container, then a new user
    // keyset, then the machine keyset, then a new machine keyset. Only when all four fail is an
    // exception thrown.
    bool ok = CryptAcquireContextA(ref provider, null, null, providerType, 0);
    if (!ok)
    {
      ok = CryptAcquireContextA(ref provider, null, null, providerType, newKeySet);
      if (!ok)
      {
        ok = CryptAcquireContextA(ref provider, null, null, providerType, CRYPT_MACHINE_KEYSET);
        if (!ok)
        {
          ok = CryptAcquireContextA(ref provider, null, null, providerType, newKeySet | CRYPT_MACHINE_KEYSET);
          if (!ok)
          {
            throw new System.ComponentModel.Win32Exception();
          }
        }
      }
    }

    NativeCrypto.EncryptMessagePara para = default(NativeCrypto.EncryptMessagePara);
    para.CbSize = (uint)System.Runtime.InteropServices.Marshal.SizeOf(typeof(NativeCrypto.EncryptMessagePara));
    // 65537 asks for PKCS#7 message encoding with X.509 certificate encoding.
    para.MsgEncodingType = Pkcs7AsnEncoding | X509AsnEncoding;
    para.Provider = provider;
    // The content algorithm is given by OID alone with empty parameters.
    para.ContentAlgorithm.ObjectId = algorithmOid;
    para.ContentAlgorithm.Parameters.Size = 0;
    para.ContentAlgorithm.Parameters.Data = System.IntPtr.Zero;
    para.Flags = 0;
    para.InnerContentType = 0;
    para.EncryptionAuxInfo = System.IntPtr.Zero;
    // The plaintext is copied to unmanaged memory so that the same pointer serves both the size
    // query and the encryption call.
    System.IntPtr input = System.Runtime.InteropServices.Marshal.AllocHGlobal(data.Length);
    System.Runtime.InteropServices.Marshal.Copy(data, 0, input, data.Length);
    uint inputLength = (uint)data.Length;
    uint outputLength = 0;
    // This is a size query: the output pointer is null, so only outputLength is filled. The call
    // below then encrypts into a buffer of that size.
    ok = CryptEncryptMessage(ref para, (uint)recipients.Length, recipients, input, inputLength, System.IntPtr.Zero, ref outputLength);
    if (!ok)
    {
      // The error code is captured before the frees and CryptReleaseContext can overwrite it.
      int sizeError = GetLastError();
      System.Runtime.InteropServices.Marshal.FreeHGlobal(input);
      CryptReleaseContext(provider, 0);
      throw new System.ComponentModel.Win32Exception(sizeError);
    }

    // outputLength from the size query sets the buffer size and is passed again as its capacity.
    System.IntPtr output = System.Runtime.InteropServices.Marshal.AllocHGlobal((int)outputLength);
    ok = CryptEncryptMessage(ref para, (uint)recipients.Length, recipients, input, inputLength, output, ref outputLength);
    // The input buffer and the provider are freed before the result is checked, so both are
    // released whether encryption succeeded or not; only output still needs freeing below.
    System.Runtime.InteropServices.Marshal.FreeHGlobal(input);
    CryptReleaseContext(provider, 0);
    if (!ok)
    {
      int encryptError = GetLastError();
      System.Runtime.InteropServices.Marshal.FreeHGlobal(output);
      throw new System.ComponentModel.Win32Exception(encryptError);
    }

    // After the second call outputLength holds the bytes actually written, which may be fewer than
    // the size query reported, so only that many are copied.
    byte[] result = new byte[outputLength];
    System.Runtime.InteropServices.Marshal.Copy(output, result, 0, (int)outputLength);
    System.Runtime.InteropServices.Marshal.FreeHGlobal(output);
    return result;
  }

  /// <summary>
  /// Builds a PKCS#7 signed message for data with the signer context certContext, also including
  /// the chain certificates. The signature is detached or embedded as requested, with an optional
  /// authenticated signing-time attribute. The method queries the size, then signs into a buffer of
  /// that size. Every unmanaged block allocated here is freed before it returns or throws.
  /// </summary>
  public static byte[] SignMessage(System.IntPtr certContext, Certificate[] chain, byte[] data, bool addSigningTime, bool detached,  SignatureHashAlgorithmType hashAlgorithm)
  {
    // A zero context is rejected before any allocation, so this exit has nothing to free.
    if (certContext == System.IntPtr.Zero)
    {
      throw new System.NullReferenceException("Invalid certificate context!");
    }

    NativeCrypto.SignMessagePara para = default(NativeCrypto.SignMessagePara);
    para.CbSize = (uint)System.Runtime.InteropServices.Marshal.SizeOf(typeof(NativeCrypto.SignMessagePara));
    para.MsgEncodingType = Pkcs7AsnEncoding | X509AsnEncoding;
    para.SigningCertificate = certContext;

    // Each hash algorithm type maps to its digest OID, and SHA1 or any unlisted value falls to the
    // default case.
    if (detached)
    {
      switch (hashAlgorithm)
      {
        case SignatureHashAlgorithmType.SHA256:
          para.HashAlgorithm.ObjectId = "2.16.840.1.101.3.4.2.1";
          break;
        case SignatureHashAlgorithmType.SHA384:
          para.HashAlgorithm.ObjectId = "2.16.840.1.101.3.4.2.2";
          break;
        case SignatureHashAlgorithmType.SHA512:
          para.HashAlgorithm.ObjectId = "2.16.840.1.101.3.4.2.3";
          break;
        case SignatureHashAlgorithmType.MD5:
          para.HashAlgorithm.ObjectId = "1.2.840.113549.2.5";
          break;
        case SignatureHashAlgorithmType.SHA1:
        default:
          para.HashAlgorithm.ObjectId = "1.3.14.3.2.26";
          break;
      }
    }
    else
    {
      para.HashAlgorithm.ObjectId = "1.2.840.113549.2.5";
      switch (hashAlgorithm)
      {
        case SignatureHashAlgorithmType.SHA256:
          para.HashAlgorithm.ObjectId = "2.16.840.1.101.3.4.2.1";
          break;
        case SignatureHashAlgorithmType.SHA384:
          para.HashAlgorithm.ObjectId = "2.16.840.1.101.3.4.2.2";
          break;
        case SignatureHashAlgorithmType.SHA512:
          para.HashAlgorithm.ObjectId = "2.16.840.1.101.3.4.2.3";
          break;
        case SignatureHashAlgorithmType.MD5:
          para.HashAlgorithm.ObjectId = "1.2.840.113549.2.5";
          break;
        case SignatureHashAlgorithmType.SHA1:
        default:
          para.HashAlgorithm.ObjectId = "1.3.14.3.2.26";
          break;
      }
    }

    para.HashAlgorithm.Parameters.Size = 0;
    para.HashAlgorithm.Parameters.Data = System.IntPtr.Zero;
    // The certificate array holds the signer first, then each chain handle in order, so a chain of
    // 2 gives CertCount 3.
    para.CertCount = (uint)(1 + chain.Length);
    // The array is sized for pointers, for example 3 × 8 = 24 bytes with a 2-certificate chain on
    // a 64-bit process.
    System.IntPtr certArray = System.Runtime.InteropServices.Marshal.AllocHGlobal((1 + chain.Length) * System.Runtime.InteropServices.Marshal.SizeOf(typeof(System.IntPtr)));
    System.Runtime.InteropServices.Marshal.WriteIntPtr(certArray, certContext);
    for (int i = 0; i < chain.Length; i++)
    {
      // Entry i of the chain goes at offset IntPtr.Size × (i + 1), so on 64-bit chain[0] lands at
      // 8 and chain[1] at 16, after the signer at 0.
      System.Runtime.InteropServices.Marshal.WriteIntPtr(certArray, System.IntPtr.Size * (i + 1), chain[i].Handle);
    }

    para.Certificates = certArray;
    para.AuthAttrCount = 0;
    para.AuthAttributes = System.IntPtr.Zero;
    para.UnauthAttrCount = 0;
    para.UnauthAttributes = System.IntPtr.Zero;
    System.IntPtr attrValuePtr = System.IntPtr.Zero;
    System.IntPtr attrPtr = System.IntPtr.Zero;
    System.IntPtr encodedTime = System.IntPtr.Zero;

    string signingTimeOid = "1.2.840.113549.1.9.5";
    // The ANSI OID string is used twice, as the structure type for CryptEncodeObject and as the
    // attribute's ObjectId. It is allocated whether or not a signing time is added, and it is
    // freed only after signing.
    System.IntPtr oidPtr = System.Runtime.InteropServices.Marshal.StringToHGlobalAnsi(signingTimeOid);

    if (addSigningTime)
    {
      // ToFileTime gives the UTC time in 100-nanosecond ticks since 1601. The 8 bytes written
      // below fill the two FileTime halves, low word first.
      long fileTime = System.DateTime.Now.ToFileTime();
      System.IntPtr fileTimePtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(8);
      System.Runtime.InteropServices.Marshal.WriteInt64(fileTimePtr, fileTime);
      uint encodedLength = 0;
      // A zero output pointer makes this call only report the encoded length.
      bool encoded = CryptEncodeObject(Pkcs7AsnEncoding | X509AsnEncoding, oidPtr, fileTimePtr, System.IntPtr.Zero, ref encodedLength);
      if (!encoded)
      {
        int encodeError = GetLastError();
        System.Runtime.InteropServices.Marshal.FreeHGlobal(fileTimePtr);
        System.Runtime.InteropServices.Marshal.FreeHGlobal(certArray);
        System.Runtime.InteropServices.Marshal.FreeHGlobal(oidPtr);
        throw new System.ComponentModel.Win32Exception(encodeError);
      }

      // The block holding the encoded time must stay allocated until signing is done, because the
      // attribute value points into it.
      encodedTime = System.Runtime.InteropServices.Marshal.AllocHGlobal((int)encodedLength + 1);
      encoded = CryptEncodeObject(Pkcs7AsnEncoding | X509AsnEncoding, oidPtr, fileTimePtr, encodedTime, ref encodedLength);
      // The raw file time is no longer needed once it has been encoded, so it is freed here and
      // not on the later paths.
      System.Runtime.InteropServices.Marshal.FreeHGlobal(fileTimePtr);
      // The signing time is the one authenticated attribute, set together with AuthAttributes.
      // Without a signing time the count stays 0 and the attribute pointer stays zero.
      para.AuthAttrCount = 1;
      NativeCrypto.AttributeValue attrValue = default(NativeCrypto.AttributeValue);
      // encodedLength now holds the length that the second encode call reports.
      attrValue.Size = (int)encodedLength;
      attrValue.Data = encodedTime;
      attrValuePtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(System.Runtime.InteropServices.Marshal.SizeOf(typeof(NativeCrypto.AttributeValue)));
      System.Runtime.InteropServices.Marshal.StructureToPtr(attrValue, attrValuePtr, true);
      // The attribute refers to the shared OID string and to the single value block allocated
      // above.
      NativeCrypto.Attribute attr = default(NativeCrypto.Attribute);
      attr.ObjectId = oidPtr;
      attr.ValueCount = 1;
      attr.Values = attrValuePtr;
      attrPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(System.Runtime.InteropServices.Marshal.SizeOf(typeof(NativeCrypto.Attribute)));
      System.Runtime.InteropServices.Marshal.StructureToPtr(attr, attrPtr, true);
      para.AuthAttributes = attrPtr;
    }

    para.InnerContentType = 0;
    para.CrlCount = 0;
    para.Flags = 0;
    para.HashAuxInfo = System.IntPtr.Zero;
    // The message content is copied to unmanaged memory, and its pointer and length are handed
    // over as one-element parallel arrays.
    System.IntPtr dataPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(data.Length);
    System.Runtime.InteropServices.Marshal.Copy(data, 0, dataPtr, data.Length);
    System.IntPtr[] dataPtrs = new System.IntPtr[1] { dataPtr };
    uint[] dataLengths = new uint[1] { (uint)data.Length };
    uint signedLength = 0;
    // A zero output pointer turns this first call into a size query that fills only signedLength.
    bool signed = CryptSignMessage(ref para, detached, 1, dataPtrs, dataLengths, System.IntPtr.Zero, ref signedLength);
    if (!signed)
    {
      // The error code is read first because the frees below could change the last-error value.
      // The three signing-time blocks are freed only when they were allocated, which is when
      // addSigningTime was true.
      int sizeError = GetLastError();
      System.Runtime.InteropServices.Marshal.FreeHGlobal(dataPtr);
      System.Runtime.InteropServices.Marshal.FreeHGlobal(certArray);
      System.Runtime.InteropServices.Marshal.FreeHGlobal(oidPtr);
      if (encodedTime != System.IntPtr.Zero)
      {
        System.Runtime.InteropServices.Marshal.FreeHGlobal(encodedTime);
        encodedTime = System.IntPtr.Zero;
      }

      if (attrValuePtr != System.IntPtr.Zero)
      {
        System.Runtime.InteropServices.Marshal.FreeHGlobal(attrValuePtr);
        attrValuePtr = System.IntPtr.Zero;
      }

      if (attrPtr != System.IntPtr.Zero)
      {
        System.Runtime.InteropServices.Marshal.FreeHGlobal(attrPtr);
        attrPtr = System.IntPtr.Zero;
      }

      throw new System.ComponentModel.Win32Exception(sizeError);
    }

    // The output buffer is sized from the query, and signedLength is passed again as its capacity.
    System.IntPtr signedPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal((int)signedLength);
    signed = CryptSignMessage(ref para, detached, 1, dataPtrs, dataLengths, signedPtr, ref signedLength);
    // All inputs are freed before the result is checked, so only signedPtr remains to be freed
    // below, on either outcome.
    System.Runtime.InteropServices.Marshal.FreeHGlobal(dataPtr);
    System.Runtime.InteropServices.Marshal.FreeHGlobal(certArray);
    System.Runtime.InteropServices.Marshal.FreeHGlobal(oidPtr);
    if (encodedTime != System.IntPtr.Zero)
    {
      System.Runtime.InteropServices.Marshal.FreeHGlobal(encodedTime);
      encodedTime = System.IntPtr.Zero;
    }

    if (attrValuePtr != System.IntPtr.Zero)
    {
      System.Runtime.InteropServices.Marshal.FreeHGlobal(attrValuePtr);
      attrValuePtr = System.IntPtr.Zero;
    }

    if (attrPtr != System.IntPtr.Zero)
    {
      System.Runtime.InteropServices.Marshal.FreeHGlobal(attrPtr);
      attrPtr = System.IntPtr.Zero;
    }

    if (!signed)
    {
      int signError = GetLastError();
      System.Runtime.InteropServices.Marshal.FreeHGlobal(signedPtr);
      throw new System.ComponentModel.Win32Exception(signError);
    }

    // signedLength now holds the actual size of the signed blob, so only that many bytes are
    // copied.
    byte[] result = new byte[signedLength];
    System.Runtime.InteropServices.Marshal.Copy(signedPtr, result, 0, (int)signedLength);
    System.Runtime.InteropServices.Marshal.FreeHGlobal(signedPtr);
    return result;
  }


  /// <summary>
  /// Returns the error that the most recent P/Invoke declared with SetLastError recorded. Callers
  /// must read it immediately after the failing call, before any other such call replaces it.
  /// </summary>
  public static int GetLastError()
  {
    return System.Runtime.InteropServices.Marshal.GetLastWin32Error();
  }
}
}
