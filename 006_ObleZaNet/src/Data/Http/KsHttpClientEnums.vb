' Defines numeric codes for HTTP request methods and HTTP header fields, with each enum keeping
' its own Unknown value for anything not listed.
Imports System

Namespace Data.Http


    ''' <summary>
    ''' Definiert die bekannten HTTP-methoden.
    ''' </summary>
    Public Enum KsHttpMethods

        ''' <summary>
        ''' Unknown is 0, so a variable of this type that was never assigned reads as Unknown, not
        ''' as a real method.
        ''' </summary>
        Unknown = 0
        Connect = 1
        Delete = 2
        [Get] = 3
        Head = 4
        Options = 5
        Post = 6
        Put = 7
        Trace = 8
        Patch = 9
        Link = 10
        Unlink = 11

    End Enum

    ''' <summary>
    ''' Definiert die bekannten HTTP-Header-Felder.
    ''' </summary>
    Public Enum KsHttpHeaderFields

        ''' <summary>
        ''' Unknown sits at -1 so the listed fields fill the unbroken range 0 to 59; a 0 here means
        ''' CacheControl, not an unset field.
        ''' </summary>
        Unknown = -1
        CacheControl = 0
        Connection = 1
        [Date] = 2
        Pragma = 3
        Trailer = 4
        TransferEncoding = 5
        Upgrade = 6
        Via = 7
        Warning = 8
        Accept = 9
        AcceptCharSet = 10
        AcceptEncoding = 11
        AcceptLanguage = 12
        Authorization = 13
        Expect = 14
        From = 15
        Host = 16
        IfMatch = 17
        IfModifiedSince = 18
        IfNoneMatch = 19
        IfRange = 20
        IfUnmodifiedSince = 21
        MaxForwards = 22
        ProxyAuthorization = 23
        Range = 24
        Referer = 25
        TE = 26
        UserAgent = 27
        AcceptRanges = 28
        Age = 29
        ETag = 30
        Lacation = 31
        ProxyAuthenticate = 32
        RetryAfter = 33
        Server = 34
        Vary = 35
        WWWAuthenticate = 36
        Allow = 37
        ContentEncoding = 38
        ContentLanguage = 39
        ContentLength = 40
        ContentLocation = 41
        ContentMD5 = 42
        ContentRange = 43
        ContentType = 44
        Expires = 45
        LastModified = 46
        HTTP2settings = 47
        DNT = 48
        KeepAlive = 49
        Alternates = 50
        ContentVersion = 51
        DerivedFrom = 52
        AccessCtrlAllowOrigin = 53
        AccessCtrlAllowMethods = 54
        AccessCtrlAllowHaeders = 55
        AccessCtrlMaxAge = 56
        AccessCtrlReqstOrigin = 57
        AccessCtrlReqstMethods = 58
        ''' <summary>
        ''' At 59 this is the highest value, so a field added after it continues at 60 to keep the
        ''' range without gaps.
        ''' </summary>
        AccessCtrlReqstHaeders = 59

    End Enum

End Namespace
