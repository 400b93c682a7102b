using System;

namespace EASendMail
{
    /// <summary>
    /// Mail priorities of an email.
    /// </summary>
    public enum MailPriority
    {
        /// <summary>
        /// All recipient mail server default
        /// </summary>
        Normal,
        /// <summary>
        /// All recipient mail server priority high
        /// </summary>
        High,
        /// <summary>
        /// All recipient mail server priority low
        /// </summary>
        Low
    }

    /// <summary>
    /// Connection types to a SMTP server.
    /// </summary>
    public enum SmtpConnectType
    {
        /// <summary>
        /// Non-SSL
        /// </summary>
        ConnectNormal = 0,
        /// <summary>
        /// Auto detect mail server SSL type
        /// </summary>
        ConnectSSLAuto = 1,
        /// <summary>
        /// STARTTLS
        /// </summary>
        ConnectSTARTTLS = 2,
        /// <summary>
        /// SMTPS 465
        /// </summary>
        ConnectDirectSSL = 3,
        /// <summary>
        /// TryTLS
        /// </summary>
        ConnectTryTLS = 4
    }

    /// <summary>
    /// SMTP user authentication types.
    /// </summary>
    public enum SmtpAuthType
    {
        /// <summary>
        /// Auto detect user authentication type.
        /// </summary>
        AuthAuto = 0,
        /// <summary>
        /// AUTH LOGIN
        /// </summary>
        AuthLogin = 1,
        /// <summary>
        /// AUTH PLAIN
        /// </summary>
        AuthPlain = 2,
        /// <summary>
        /// AUTH CRAM-MD5
        /// </summary>
        AuthCRAM5 = 3,
        /// <summary>
        /// AUTH NTLM, if the login is in the format 'DOMAIN\USERNAME', NTLM authentication will be used. Alternatively, if Environment.UserDomainName is a valid value and is not equal to Environment.MachineName, NTLM will be used.
        /// </summary>
        AuthNTLM = 4,
        /// <summary>
        /// AUTH NTLM by Microsoft system account. If the login was recognized as the valid Microsoft account, [MSN] authentication will be used
        /// </summary>
        AuthMSN = 5,
        /// <summary>
        /// OAUTH AUTH
        /// </summary>
        XOAUTH2 = 6
        
    }

    /// <summary>
    /// Options for a delivery notification or receipt.
    /// </summary>
    [Flags()]
    public enum DeliveryNotificationOptions
    {
        /// <summary>
        /// No Delivery Notification(DSN) is set or returned.
        /// </summary>
        None = 0,
        /// <summary>
        /// Return DSN message on success, when mail is relayed if the server respects DSN.
        /// </summary>
        OnSuccess = 2,
        /// <summary>
        /// Return DSN message on failure, when mail is relayed if the server respects DSN.
        /// </summary>
        OnFailure = 4,
        /// <summary>
        /// Return DSN message if delayed, when mail is relayed if the server respects DSN.
        /// </summary>
        Delay = 8,
        /// <summary>
        /// Never return DSN, when mail is relayed if the server respects DSN.
        /// </summary>
        Never = 16
    }

    /// <summary>
    /// Header encoding types for raw message mode.
    /// </summary>
    public enum HeaderEncodingType
    {
        /// <summary>
        /// Automatically switch header encoding between utf-8 QuotedPrintable,
        /// utf-8 base64 and text, depending on the content of the header.
        /// </summary>
        EncodingAuto,

        /// <summary>
        /// Enforce header encoding as utf-8 QuotedPrintable. You should use
        /// this even the header does not contain high ascii characters.
        /// </summary>
        EncodingQuotedPrintable,

        /// <summary>
        /// Enforce header encoding as utf-8 base64. You should use
        /// this even the header does not contain high ascii characters.
        /// </summary>
        EncodingBase64,

        /// <summary>
        /// Enforce no header encoding as plain text. You should use
        /// this even the header does not contain high ascii characters.
        /// </summary>
        EncodingNone
    }

    /// <summary>
    /// Transfer encoding types for email body and attachments.
    /// </summary>
    public enum TransferEncodingType
    {
        /// <summary>
        /// Set 7bit transfer encoding for body and attachments. it is only used for the ASCII encoding character set.
        /// </summary>
        Encoding7bit,
        /// <summary>
        /// Set 8bit transfer encoding for body and attachments, but it is automatically changed according to charset and the whole message content,
        /// RFC Standard format line max length is 2000 bytes. 
        /// </summary>
        Encoding8bit,
        /// <summary>
        /// Set quoted-printable encoding for body and attachments.
        /// </summary>
        EncodingQuotedPrintable,
        /// <summary>
        /// Set Base64 encoding for body and attchments.
        /// </summary>
        EncodingBase64,
        /// <summary>
        /// Set 8bit transfer encoding for body and attachments without any changes. This may cause problems in EAS delivery. You should only use this if you know the email body and attachments do not contain NULL bytes, such as a text or html body.
        /// RFC Standard format lin max length is 2000 bytes.
        /// </summary>
        Encoding8bitNoWrap
    }

    /// <summary>
    /// Email encoding handling mode for email style.
    /// </summary>
    public enum MailStyle
    {
        /// <summary>
        /// EASendMail default style.
        /// </summary>
        EASendMailStyle=0,
        /// <summary>
        /// Outlook Express style.
        /// </summary>
        OutlookExpressStyle=1,
        /// <summary>
        /// Outlook style.
        /// </summary>
        OutlookStyle=2
    }

    /// <summary>
    /// Quoted-Printable encoding type, the default value is EncodingText.
    /// </summary>
    public enum QuotedPrintableEncodingType
    {
        /// <summary>
        /// The encoded byte array will be formated to be suitable body encoding.
        /// </summary>
        EncodingText = 0,
        /// <summary>
        /// The encoded text is raw byte to byte encoding such as binary attachments.
        /// </summary>
        EncodingBinary = 1,
        /// <summary>
        /// The encoded text is suitable for email header encoding to make sure "=20" is kept as space since must space char is forbidden after encoding in header.
        /// </summary>
        EncodingHeader = 2
    }

    /// <summary>
    /// Options to process HTML body.
    /// </summary>
    [Flags()]
    public enum ImportHtmlBodyOptions
    {
        /// <summary>
        /// No ontions, default is to keep all absolute src attributes
        /// </summary>
        NoOptions = 0,
        /// <summary>
        /// Change absolute image path to local embedded image. e.g. &lt;img src="c:\images\demo.jpg"&gt; will be changed to &lt;img src="cid:demo.jpg"&gt;
        /// </summary>
        ImportLocalPictures = 1,
        /// <summary>
        /// Change absolute http image to local embedded image, e.g. &lt;img src="http://www.example.com/images/demo.jpg"&gt; will be changed to &lt;img src="cid:demo.jpg"&gt;
        /// </summary>
        ImportHttpPictures = 2,
        /// <summary>
        /// Import CSS from HTML.
        /// </summary>
        ImportCss = 4,
        /// <summary>
        /// Throw an exception if converting a local or HTTP picture fails.
        /// </summary>
        ErrorThrowException = 8
    }

    /// <summary>
    /// Options to process text body.
    /// </summary>
    [Flags()]
    public enum ImportTextBodyOptions
    {
        /// <summary>
        /// No options.
        /// </summary>
        NoOptions = 0,
        /// <summary>
        /// Convert HTML content to plain text.
        /// </summary>
        ConvertHtmlToText = 1
      
    }

    /// <summary>
    /// Options of use IPv6 network
    /// </summary>
    public enum IPv6PolicyOptions
    {
        /// <summary>
        /// Use default IPv6 network policy
        /// </summary>
        Default = 0,
        /// <summary>
        /// Prefer to use ipv6 network
        /// </summary>
        IPv6_Prefer = 1,
        /// <summary>
        /// Disable use ipv6 network
        /// </summary>
        IPv6_Disable = 2
    }

    /// <summary>
    /// Options of socks proxy protocols
    /// </summary>
    public enum SocksProxyProtocol
    {
        /// <summary>
        /// Socks 4 protocol
        /// </summary>
        Socks4 = 0, 

       /// <summary>
        /// Socks 5 protocol
        /// </summary>
        Socks5 = 1, 

        /// <summary>
        /// HTTP CONNECT proxy protocol
        /// </summary>
        Http = 2
    }

    /// <summary>
    /// Options of encryption algorithm
    /// </summary>
    public enum EncryptionAlgorithmType
    {

        /// <summary>
        /// ENCRYPTION_ALGORITHM_RC2
        /// </summary>
        ENCRYPTION_ALGORITHM_RC2 = 0,

        /// <summary>
        /// ENCRYPTION_ALGORITHM_RC4
        /// </summary>
        ENCRYPTION_ALGORITHM_RC4 = 1,

        /// <summary>
        /// ENCRYPTION_ALGORITHM_DES
        /// </summary>
        ENCRYPTION_ALGORITHM_DES = 2,

        /// <summary>
        /// ENCRYPTION_ALGORITHM_3DES
        /// </summary>
        ENCRYPTION_ALGORITHM_3DES = 3,

        /// <summary>
        /// ENCRYPTION_ALGORITHM_AES128
        /// </summary>
        ENCRYPTION_ALGORITHM_AES128 = 4,

        /// <summary>
        /// ENCRYPTION_ALGORITHM_AES192
        /// </summary>
        ENCRYPTION_ALGORITHM_AES192 = 5,

        /// <summary>
        /// ENCRYPTION_ALGORITHM_AES256
        /// </summary>
        ENCRYPTION_ALGORITHM_AES256 = 6,

        /// <summary>
        /// RAES_PKCS1_v15_128
        /// </summary>
        RAES_PKCS1_v15_128 = 7,

        /// <summary>
        /// RAES_PKCS1_v15_192
        /// </summary>
        RAES_PKCS1_v15_192 = 8,

        /// <summary>
        /// RAES_PKCS1_v15_256
        /// </summary>
        RAES_PKCS1_v15_256 = 9,

        /// <summary>
        /// RAES_OAEP_128
        /// </summary>
        RAES_OAEP_128 = 10,

        /// <summary>
        /// RAES_OAEP_192
        /// </summary>
        RAES_OAEP_192 = 11,

        /// <summary>
        /// RAES_OAEP_256
        /// </summary>
        RAES_OAEP_256 = 12

    }

    /// <summary>
    /// Options of signature hash algorithms
    /// </summary>
    public enum SignatureHashAlgorithmType
    {

        /// <summary>
        /// SHA1 algorithm
        /// </summary>
        SHA1 = 0,

        /// <summary>
        /// SHA256 algorithm
        /// </summary>
        SHA256 = 1,

        /// <summary>
        /// SHA384 algorithm
        /// </summary>
        SHA384 = 2,

        /// <summary>
        /// SHA512 algorithm
        /// </summary>
        SHA512 = 3,

        /// <summary>
        /// MD5 algorithm
        /// </summary>
        MD5 = 4
    }

    /// <summary>
    /// Support server protocols
    /// </summary>
    public enum ServerProtocol
    {
        /// <summary>
        /// SMTP protocol
        /// </summary>
        SMTP = 0,

        /// <summary>
        /// Microsoft Exchange EWS protocol
        /// </summary>
        ExchangeEWS = 1,

        /// <summary>
        /// Microsoft Exchange WebDav protocol
        /// </summary>
        ExchangeWebDav = 2
    }
}
