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
    End Enum

    Public Enum KsHttpHeaderFields
        ''' <summary>
        ''' Unknown is -1, so GenCacheControl is 0 and an unassigned variable holds GenCacheControl,
        ''' not Unknown.
        ''' </summary>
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
        ''' Custom fields are fixed from 100, ending with xTmxSessID at 109. Standard fields end at
        ''' GenKeepAlive = 47, and new ones after it must stay at or below 99 to avoid duplicate
        ''' values.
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
    End Enum
End Namespace
