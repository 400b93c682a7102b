/*
 * Builds CMS messages with the .NET Pkcs classes. EncryptMessage produces enveloped data addressed
 * to every certificate handle passed in, and SignMessage produces signed data under one signer
 * certificate plus an optional chain. Each method turns the caller's enum choice into an algorithm
 * OID string through one of the GetOId overloads, then returns the DER bytes from Encode(). No
 * state is kept between calls.
 */
using System;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Pkcs;
using System.Security.Cryptography;


namespace EASendMail
{
    internal class CmsHelper
    {
        /// <summary>
        /// Each handle in certs becomes one CmsRecipient, so the result carries one recipient entry
        /// per certificate, in array order. The content itself is encrypted once, under the OID
        /// chosen by GetOId(algType).
        /// </summary>
        public static byte[] EncryptMessage(IntPtr[] certs, byte[] content, EncryptionAlgorithmType algType)
        {
            ContentInfo contentInfo = new ContentInfo(content);
            CmsRecipientCollection recipientColl = new CmsRecipientCollection();
            for (int i = 0; i < certs.Length; i++)
            {
                X509Certificate2 cert = new X509Certificate2(certs[i]);
                CmsRecipient recipient = new CmsRecipient(cert);
                recipientColl.Add(recipient);
            }

            EnvelopedCms envelopedCms = new EnvelopedCms(contentInfo, new AlgorithmIdentifier(new Oid(GetOId(algType))));
            // For the three RAES_PKCS1_v15 values only, a document-name attribute with the value
            // "a" goes into the unprotected attributes before Encrypt. The OAEP and plain AES
            // values of the same key size get the same OID and no attribute.
            if (IsRaesPkcs1v15(algType))
            {
                envelopedCms.UnprotectedAttributes.Add(new Pkcs9DocumentName("a"));
            }

            envelopedCms.Encrypt(recipientColl);
            return envelopedCms.Encode();
        }

        /// <summary>
        /// When detached is true, the encoded SignedCms holds the signature without embedding the
        /// content bytes.
        /// </summary>
        public static byte[] SignMessage(IntPtr cert, Certificate[] chain, byte[] content, bool includeSigningTime, bool detached, SignatureHashAlgorithmType algorithm)
        {
            // sign
            ContentInfo contentInfo = new ContentInfo(content);
            SignedCms signed = new SignedCms(contentInfo, detached);
            CmsSigner signer = new CmsSigner();
            signer.Certificate = new X509Certificate2(cert);
            signer.DigestAlgorithm = new Oid(GetOId(algorithm));


            // add signer certs
            if (chain.Length > 0)
            {
                for (int j = 0; j < chain.Length; j++)
                {
                    // Chain entries become extra certificates, each rebuilt from its native
                    // handle. An empty array adds nothing, but chain itself must not be null.
                    signer.Certificates.Add(new X509Certificate2(chain[j].Handle));
                }
            }

            if (includeSigningTime)
            {
                // The parameterless Pkcs9SigningTime stamps the current time as a signed
                // attribute, so the signature covers it.
                Pkcs9SigningTime signingTime = new Pkcs9SigningTime();
                signer.SignedAttributes.Add(signingTime);
            }

            // The first attempt includes the whole chain. If ComputeSignature throws for any
            // reason, the extra certificates are cleared, the signer certificate is recreated from
            // the same handle, and signing is retried with the end certificate only. An exception
            // from the retry is not caught.
            try
            {
                signer.IncludeOption = X509IncludeOption.WholeChain;
                signed.ComputeSignature(signer);
            }
            catch
            {
                signer.Certificates.Clear();
                signer.Certificate = new X509Certificate2(cert);
                signer.IncludeOption = X509IncludeOption.EndCertOnly;
                signed.ComputeSignature(signer);
            }
            return signed.Encode();
        }

        /// <summary>
        /// Unlisted values, including casts of undefined numbers, fall back to the same OID string
        /// as SHA1.
        /// </summary>
        private static string GetOId(SignatureHashAlgorithmType algorithm)
        {
            string strOid = "1.3.14.3.2.26"; // default to sha1
            switch (algorithm)
            {
                case SignatureHashAlgorithmType.SHA256:
                    strOid = "2.16.840.1.101.3.4.2.1";
                    break;
                case SignatureHashAlgorithmType.SHA384:
                    strOid = "2.16.840.1.101.3.4.2.2";
                    break;
                case SignatureHashAlgorithmType.SHA512:
                    strOid = "2.16.840.1.101.3.4.2.3";
                    break;
                case SignatureHashAlgorithmType.MD5:
                    strOid = "1.2.840.113549.2.5";
                    break;
                case SignatureHashAlgorithmType.SHA1:
                    strOid = "1.3.14.3.2.26";
                    break;
                default:
                    strOid = "1.3.14.3.2.26";
                    break;
            }
            return strOid;
        }

        /// <summary>
        /// Starts from the RC2 OID, so any value without a case returns it. Every RAES value shares
        /// the OID of the AES entry with the same key size.
        /// </summary>
        private static string GetOId(EncryptionAlgorithmType algType)
        {
            string strOId = "1.2.840.113549.3.2"; // RC2CBC
            switch (algType)
            {
                case EncryptionAlgorithmType.ENCRYPTION_ALGORITHM_RC2:
                    strOId = "1.2.840.113549.3.2";
                    break;
                case EncryptionAlgorithmType.ENCRYPTION_ALGORITHM_RC4:
                    strOId = "1.2.840.113549.3.4";
                    break;
                case EncryptionAlgorithmType.ENCRYPTION_ALGORITHM_DES:
                    strOId = "1.3.14.3.2.7";
                    break;
                case EncryptionAlgorithmType.ENCRYPTION_ALGORITHM_3DES:
                    strOId = "1.2.840.113549.3.7";
                    break;
                case EncryptionAlgorithmType.ENCRYPTION_ALGORITHM_AES128:
                    strOId = "2.16.840.1.101.3.4.1.2";
                    break;
                case EncryptionAlgorithmType.ENCRYPTION_ALGORITHM_AES192:
                    strOId = "2.16.840.1.101.3.4.1.22";
                    break;
                case EncryptionAlgorithmType.ENCRYPTION_ALGORITHM_AES256:
                    strOId = "2.16.840.1.101.3.4.1.42";
                    break;
                case EncryptionAlgorithmType.RAES_PKCS1_v15_128:
                    strOId = "2.16.840.1.101.3.4.1.2";
                    break;
                case EncryptionAlgorithmType.RAES_PKCS1_v15_192:
                    strOId = "2.16.840.1.101.3.4.1.22";
                    break;
                case EncryptionAlgorithmType.RAES_PKCS1_v15_256:
                    strOId = "2.16.840.1.101.3.4.1.42";
                    break;
                case EncryptionAlgorithmType.RAES_OAEP_128:
                    strOId = "2.16.840.1.101.3.4.1.2";
                    break;
                case EncryptionAlgorithmType.RAES_OAEP_192:
                    strOId = "2.16.840.1.101.3.4.1.22";
                    break;
                case EncryptionAlgorithmType.RAES_OAEP_256:
                    strOId = "2.16.840.1.101.3.4.1.42";
                    break;
            }
            return strOId;
        }

        private static bool IsRaesPkcs1v15(EncryptionAlgorithmType algType)
        {
            if (algType == EncryptionAlgorithmType.RAES_OAEP_128 || algType == EncryptionAlgorithmType.RAES_OAEP_192 || algType == EncryptionAlgorithmType.RAES_OAEP_256)
                return false;

            if (algType == EncryptionAlgorithmType.RAES_PKCS1_v15_128 || algType == EncryptionAlgorithmType.RAES_PKCS1_v15_192 || algType == EncryptionAlgorithmType.RAES_PKCS1_v15_256)
                return true;

            return false;
        }
    }
}
