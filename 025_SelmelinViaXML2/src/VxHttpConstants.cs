/*
 * Defines the integer enums used by the ViaXML2 wrappers: error codes, call mode, RPC protocol
 * bits, compression choice and text encoding. Each value is written in hex and cast to int. The
 * cast is unchecked because codes with the top bit set do not fit in a positive int and must wrap
 * to negative values.
 */
using System;

namespace Selmelin.ViaXML2
{
    /// <summary>
    /// The unchecked cast is required because 0x80041000 (2147749888) exceeds int.MaxValue and
    /// would not compile as a checked constant. It wraps to -2147217408, and every member here is
    /// negative in the same way. Codes come in blocks sharing the second-to-last hex digit
    /// (0x...00x, 0x...01x, 0x...02x, 0x...03x, 0x...04x, 0x...05x), and some values inside the
    /// blocks, such as 0x80041009 to 0x8004100F, are left out.
    /// </summary>
    public enum VxErrorConstants
    {
        NoLicenseKey                = unchecked((int) 0x80041000),
        InvalidLicenseKey           = unchecked((int) 0x80041001),
        ExpiredLicenseKey           = unchecked((int) 0x80041002),
        Winsock                     = unchecked((int) 0x80041003),
        Timeout                     = unchecked((int) 0x80041004),
        XML                         = unchecked((int) 0x80041005),
        CreateWindow                = unchecked((int) 0x80041006),
        CreateThread                = unchecked((int) 0x80041007),
        NoEventSinks                = unchecked((int) 0x80041008),
        InvalidEncoding             = unchecked((int) 0x80041010),
        CreateFile                  = unchecked((int) 0x80041011),
        OpenFile                    = unchecked((int) 0x80041012),
        ReadFile                    = unchecked((int) 0x80041013),
        WriteFile                   = unchecked((int) 0x80041014),
        Compression                 = unchecked((int) 0x80041015),
        SubmitInProgress            = unchecked((int) 0x80041020),
        MissingMethod               = unchecked((int) 0x80041021),
        MissingURL                  = unchecked((int) 0x80041022),
        MalformedURL                = unchecked((int) 0x80041023),
        InvalidProtocol             = unchecked((int) 0x80041024),
        MissingProxyPort            = unchecked((int) 0x80041025),
        AlreadyActive               = unchecked((int) 0x80041026),
        CertificateNotFound         = unchecked((int) 0x80041027),
        InvalidRPCProtocol          = unchecked((int) 0x80041030),
        DataConversion              = unchecked((int) 0x80041031),
        UnsupportedType             = unchecked((int) 0x80041032),
        MissingMethodName           = unchecked((int) 0x80041033),
        MissingMethodURI            = unchecked((int) 0x80041034),
        MissingParameterName        = unchecked((int) 0x80041035),
        MissingFaultCode            = unchecked((int) 0x80041036),
        MissingFaultString          = unchecked((int) 0x80041037),
        UnknownRPCProtocol          = unchecked((int) 0x80041038),
        MissingSOAPEnvelope         = unchecked((int) 0x80041039),
        MissingSOAPBody             = unchecked((int) 0x8004103A),
        MissingSOAPRoot             = unchecked((int) 0x8004103B),
        MaximumParseDepth           = unchecked((int) 0x8004103C),
        DuplicateMethod             = unchecked((int) 0x80041040),
        MaximumMethods              = unchecked((int) 0x80041041),
        UnknownMethod               = unchecked((int) 0x80041042),
        MissingParameter            = unchecked((int) 0x80041043),
        RequestNotPosted            = unchecked((int) 0x80041044),
        NoEventInterface            = unchecked((int) 0x80041050),
        MaximumEventSinks           = unchecked((int) 0x80041051),
    }
    /// <summary>
    /// Synchronous is 0, so it is the value of an uninitialised field of this type.
    /// </summary>
    public enum VxModeConstants
    {
        Synchronous                 = unchecked((int) 0x00000000),
        Asynchronous                = unchecked((int) 0x00000001),
    }
    /// <summary>
    /// Every member except Unknown is a distinct bit, so values can be combined: SOAP | RPCEncoded
    /// | Schema2001 gives 0x26. VxRpcServer tests a single bit with (protocol &amp; SOAP) != 0.
    /// Unknown is 0, meaning no bits are set.
    /// </summary>
    [Flags]
    public enum VxProtocolConstants
    {
        Unknown                     = unchecked((int) 0x00000000),
        XMLRPC                      = unchecked((int) 0x00000001),
        SOAP                        = unchecked((int) 0x00000002),
        RPCEncoded                  = unchecked((int) 0x00000004),
        DocLiteral                  = unchecked((int) 0x00000008),
        Schema1999                  = unchecked((int) 0x00000010),
        Schema2001                  = unchecked((int) 0x00000020),
    }
    /// <summary>
    /// The enum has no Flags attribute; the members are separate choices and not bits meant for
    /// combining.
    /// </summary>
    public enum VxCompressionConstants
    {
        None                        = unchecked((int) 0x00000000),
        Deflate                     = unchecked((int) 0x00000001),
        Gzip                        = unchecked((int) 0x00000002),
    }
    /// <summary>
    /// Values run 0 to 3 in sequence and are not bits, so only one encoding applies at a time.
    /// Unknown (0) is the default.
    /// </summary>
    public enum VxEncodingConstants
    {
        Unknown                     = unchecked((int) 0x00000000),
        ANSI                        = unchecked((int) 0x00000001),
        UTF8                        = unchecked((int) 0x00000002),
        UTF16                       = unchecked((int) 0x00000003),
    }
}
