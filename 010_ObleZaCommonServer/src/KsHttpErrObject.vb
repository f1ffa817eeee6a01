Imports System.Text
Imports ObleZa.Common.Server.Http

''' <summary>
''' Error object a progress server sends instead of data: content type "xKsErrMsg", body
''' "&lt;coding&gt;:&lt;Base64 data&gt;", the coding one of KsHttpSpecials.cKSERRMSG_* (UTF8, ASCII,
''' UNICODE16, BINARY, EXCEPTION). It comes as the body of an HTTP response or as the data of a
''' progress response.
''' </summary>
Public Class KsHttpErrObject

    Private _Coding As String = KsHttpSpecials.cKSERRMSG_UTF8
    Private _Data As Byte() = New Byte() {}

    ''' <summary>Reads the error object from an error response or from a progress response.</summary>
    Public Function FromHttpData(ByVal Response As KsHttpResponse) As Boolean
        Try
            If Response Is Nothing Then Return False
            Dim Body As String
            If Response.ContentType.ToLower.Equals(KsHttpSpecials.cKSPRGR_DT_ERRMSG.ToLower) Then
                Body = Response.ContentUTF8
            Else
                Dim Prgr As New KsPrgrResponse
                If Not Prgr.DecodeFromResponse(Response) Then Return False
                Body = New UTF8Encoding().GetString(Prgr.ReadData)
            End If
            Dim Pos As Integer = Body.IndexOf(":"c)
            If Pos < 1 Then Return False
            _Coding = Body.Substring(0, Pos).Trim.ToUpper
            _Data = Convert.FromBase64String(Body.Substring(Pos + 1).Trim)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function ToBody() As Byte()
        Return New UTF8Encoding().GetBytes(_Coding & ":" & Convert.ToBase64String(_Data))
    End Function

    ''' <summary>Puts the error object as data of type "xKsErrMsg" into a progress object.</summary>
    Public Sub ToPrgrData(ByVal Target As KsPrgrResponse)
        Target.DataType = KsHttpSpecials.cKSPRGR_DT_ERRMSG
        Target.ProgressState = KsPrgrStates.ReadyError
        Target.WriteData(ToBody)
    End Sub

    Public Sub ToPrgrData(ByVal Target As KsPrgrRequest)
        Target.DataType = KsHttpSpecials.cKSPRGR_DT_ERRMSG
        Target.WriteData(ToBody)
    End Sub

    Public Sub ToPrgrData(ByVal Target As KsPrgrCtrlEntry)
        Target.DataType = KsHttpSpecials.cKSPRGR_DT_ERRMSG
        Target.TaskState = KsPrgrStates.ReadyError
        Target.Data = ToBody()
    End Sub

    ''' <summary>The error text; binary error data as Base64.</summary>
    Public Overrides Function ToString() As String
        Select Case _Coding
            Case KsHttpSpecials.cKSERRMSG_ASCI : Return New ASCIIEncoding().GetString(_Data)
            Case KsHttpSpecials.cKSERRMSG_UNIC : Return New UnicodeEncoding().GetString(_Data)
            Case KsHttpSpecials.cKSERRMSG_BINY : Return Convert.ToBase64String(_Data)
            Case Else : Return New UTF8Encoding().GetString(_Data)
        End Select
    End Function

End Class
