Imports System.Text

Namespace Http

    Public Class KsHttpSpecials

        ''' <summary>Flag for commands from http client or from a gate, which shows that sorounding data are crypted.</summary>
        Public Const cDATACRYPTYES As String = "$$%1"

        ''' <summary>Flag for commands from http client or from a gate, which shows that sorounding data are not crypted.</summary>
        Public Const cDATACRYPTNO As String = "$$%0"

        ''' <summary>Flag for commands http commands from client or from a gate which shows that sorounding data can be crypted or not. CHK value must be one(0=No,1=Yes).</summary>
        Public Const cDATACRYPTCHKVAL As String = "&&CHK="

        ''' <summary>Flag for using a authorization for a http request.</summary>
        Public Const cKSHTTPAUTHMODE As String = "KsHttpAuth"

        'Header where the error message is.
        Public Const cKSPRGR_DT_ERRMSG As String = "xKsErrMsg"

        'Header where the description of a request file is.
        Public Const cKSPRGR_DT_PRGRREQ As String = "xKsProgressRequest"

        'Header where the description of a response file is.
        Public Const cKSPRGR_DT_PRGRRSP As String = "xKsProgressResponse"

        Public Const cKSERRMSG_UTF8 As String = "UTF8"

        Public Const cKSERRMSG_ASCI As String = "ASCII"

        Public Const cKSERRMSG_UNIC As String = "UNICODE16"

        Public Const cKSERRMSG_BINY As String = "BINARY"

        Public Const cKSERRMSG_NTEX As String = "EXCEPTION"

        Public Const cHTTP_CT_INNERREQ As String = "xKsInnerReq"

        Public Const cHTTP_CT_INNERRESP As String = "xKsInnerResp"

    End Class

    Public Class KsHttpHelpers


        ''' <summary>
        ''' The resource key is "Http" plus the code, e.g. 404 reads "Http404". A missing resource
        ''' manifest gives a fallback text and any other exception gives an empty string. A key
        ''' absent from the resources gives Nothing.
        ''' </summary>
        Public Shared Function GetHttpStatusMsg(ByVal ReturnCode As Integer) As String

            Try
                Return My.Resources.ResourceManager.GetString("Http" & ReturnCode.ToString)
            Catch rmrex As Resources.MissingManifestResourceException
                Return "No message available for statuscode """ & ReturnCode.ToString & """"
            Catch ex As Exception
                Return String.Empty
            End Try

        End Function

        ''' <summary>
        ''' Response is ByRef, so a Nothing argument is replaced by a new KsHttpResponse that the
        ''' caller then holds. The result is False only if setting the fields throws.
        ''' </summary>
        Public Shared Function SetHttpStatus(ByRef Response As KsHttpResponse, ByVal StatusCode As Integer) As Boolean

            Try
                SetHttpStatus = True
                If Response Is Nothing Then Response = New KsHttpResponse
                Response.StatusCode = StatusCode
                Response.StatusMsg = KsHttpHelpers.GetHttpStatusMsg(StatusCode)
            Catch ex As Exception
                SetHttpStatus = False
            End Try

        End Function

        ''' <summary>
        ''' The enum is passed as its integer value, so enum values must match the "Meth" resource
        ''' names.
        ''' </summary>
        Public Shared Function GetHttpMethod(ByVal MethEnum As KsHttpMethods) As String
            Return GetHttpMethod(CInt(MethEnum))
        End Function

        ''' <summary>
        ''' The resource key is "Meth" plus the number, and any exception returns an empty string.
        ''' </summary>
        Public Shared Function GetHttpMethod(ByVal MethNumber As Integer) As String

            Try
                Return My.Resources.ResourceManager.GetString("Meth" & MethNumber.ToString)
            Catch ex As Exception
                Return String.Empty
            End Try


        End Function

    End Class

End Namespace
