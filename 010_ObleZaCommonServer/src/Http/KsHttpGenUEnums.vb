' Lists HTTP methods and header fields as numbered constants, with alias names that share a value
' with an existing member, so callers may compare by either name.
Namespace Http
    Public Enum KsHttpMethods
        [Unknown]
        Connect
        Delete
        [Get]
        Head
        Options
        Post
        Put
        Trace
        ''' <summary>Other names of the methods above, as callers write them.</summary>
        METHODNONE = [Unknown]
        ''' <summary>
        ''' KsPOST equals Post (6) and KsPUT equals Put (7), so comparisons treat them as the same
        ''' member and ToString may print either name.
        ''' </summary>
        KsPOST = Post
        KsPUT = Put
        ''' <summary>
        ''' Methods of the two-way HTTP control (Http2w). They are no HTTP request-line methods,
        ''' so a parsed request never carries them.
        ''' </summary>
        Request = 20
        ''' <summary>
        ''' Counting goes on from Request, so DisconnW8 is 21 and PingMeth is 24, and values 9 to 19
        ''' belong to no member.
        ''' </summary>
        DisconnW8
        ReconnW8
        Disconnect
        PingMeth
    End Enum

    ''' <summary>
    ''' Unknown is -1, so an unset variable holds 0, which is GenCacheControl, not Unknown.
    ''' </summary>
    Public Enum KsHttpHeaderFields
        [Unknown] = -1
        GenCacheControl
        GenConnection
        GenDate
        GenPragma
        GenTrailer
        GenTransferEncoding
        GenUpgrade
        GenVia
        GenWarning
        ReqAccept
        ReqAcceptCharSet
        ReqAcceptEncoding
        ReqAcceptLanguage
        ReqAuthorization
        ReqExpect
        ReqFrom
        ReqHost
        ReqIfMatch
        ReqIfModifiedSince
        ReqIfNoneMatch
        ReqIfRange
        ReqIfUnmodifiedSince
        ReqMaxForwards
        ReqProxyAuthorization
        ReqRange
        ReqReferer
        ReqTE
        ReqUserAgent
        RspAcceptRanges
        RspAge
        RspETag
        RspLacation
        RspProxyAuthenticate
        RspRetryAfter
        RspServer
        RspVary
        RspWWWAuthenticate
        EntAllow
        EntContentEncoding
        EntContentLanguage
        EntContentLength
        EntContentLocation
        EntContentMD5
        EntContentRange
        EntContentType
        EntExpires
        EntLastModified
        GenKeepAlive
        ''' <summary>
        ''' The x-fields start at 100 and end with xTmxSessID at 109, apart from the standard fields
        ''' 0 to 47.
        ''' </summary>
        xAPIV = 100
        xTmxTpID
        xTmxTpNr
        xTmxTxId
        xTmxTimBID
        xTmxCtrlResp
        xTmxCtrlFctn
        xTmxUser
        xTmxClient
        xTmxSessID
        ''' <summary>Other names of the fields above, as callers write them.</summary>
        General_Authorization = ReqAuthorization
        ''' <summary>
        ''' A value such as 13 (ReqAuthorization) carries four names here, and ToString may return
        ''' any of them.
        ''' </summary>
        cAuthorization = ReqAuthorization
        kshfT_USERINFO = ReqAuthorization
        UserAgent = ReqUserAgent
        User_Agent = ReqUserAgent
        Receiver_UserAgent = ReqUserAgent
        HEADER_USERAGENT = ReqUserAgent
        kshfUserAgent = ReqUserAgent
        HEADER_SERVER = RspServer
        headerServer = RspServer
        cServer = RspServer
        XKeyHeader = RspServer
        cETag = RspETag
        kshfT_TASKID = RspETag
        KsAllow = EntAllow
        Entity_ContentRange = EntContentRange
        Entity_TransferEncoding = GenTransferEncoding
    End Enum
End Namespace
