' Provides DEX/2 status and error text. SetDx2Status fills a response's Status and StatusMsg,
' taking the text from the resource table under "Dx2" plus the code. The GetErrMsgToLine overloads
' flatten messages and exceptions onto one line. Each method catches its own exceptions and
' returns a fallback value instead of throwing.
Namespace DEX2
    Public Class KsDx2Helpers

        Public Shared Function SetDx2Status(ByRef DxRsp As KsDx2Response, ByVal Status As Integer) As Boolean
            Try
                ' DxRsp is ByRef, so a Nothing argument is replaced by a new response that the
                ' caller then holds. False comes back only if an exception is raised while filling
                ' it.
                If DxRsp Is Nothing Then DxRsp = New KsDx2Response
                DxRsp.Status = Status
                DxRsp.StatusMsg = GetDx2StatusMsg(Status)
                Return (True)
            Catch ex As Exception
                Return (False)
            End Try
        End Function

        Public Shared Function GetDx2StatusMsg(ByVal StatusCode As Integer) As String
            Try
                ' Status 5 looks up the key "Dx25". A key absent from a present resource table
                ' gives Nothing, while a missing resource table lands in the first Catch.
                Return (My.Resources.Resources.ResourceManager.GetString("Dx2" & StatusCode.ToString))
            Catch ex As System.Resources.MissingManifestResourceException
                Return ("No message available for statuscode " & Chr(34) & StatusCode.ToString & Chr(34))
            Catch ex As Exception
                Return (String.Empty)
            End Try
        End Function

        Public Shared Function GetErrMsgToLine(ByVal [Message] As String) As String
            Dim TmpMsg As String = String.Empty
            Try
                ' CR characters are dropped and each LF becomes "<CrLf>", so "a", CR, LF, "b"
                ' becomes "a<CrLf>b". A Nothing message throws here and yields the fixed error
                ' text.
                TmpMsg = [Message].Replace(Chr(13), "")
                TmpMsg = TmpMsg.Replace(Chr(10), "<CrLf>")
            Catch ex As Exception
                TmpMsg = "MESSAGE CONVERSION ERROR! (1)"
            End Try
            Return (TmpMsg)
        End Function

        Public Shared Function GetErrMsgToLine(ByVal Excpt As Exception) As String
            Dim TmpMsg As String = String.Empty
            If Not Excpt Is Nothing Then
                Try
                    ' Produces "[TypeName] -> message" from the exception's type name and its
                    ' flattened message; a Nothing exception returns an empty string.
                    TmpMsg = GetErrMsgToLine("[" & Excpt.GetType.Name & "] -> " & GetErrMsgToLine(Excpt.Message))
                Catch ex As Exception
                    TmpMsg = "MESSAGE CONVERSION ERROR! (2)"
                End Try
            End If
            Return (TmpMsg)
        End Function

        Public Shared Function GetErrMsgToLine(ByVal Excpt As Exception, ByVal Source As String) As String
            Dim TmpMsg As String = String.Empty
            If Not Excpt Is Nothing Then
                Try
                    TmpMsg = GetErrMsgToLine("[" & Excpt.GetType.Name & "] -> " & GetErrMsgToLine(Excpt.Message))
                    If Not String.IsNullOrEmpty(Source) Then
                        ' A source "Parser" becomes "Parser: " before it is prefixed, and an empty
                        ' or Nothing source adds nothing.
                        If Not Source.EndsWith(": ") Then Source &= ": "
                    End If
                    TmpMsg = Source & TmpMsg
                Catch ex As Exception
                    TmpMsg = "MESSAGE CONVERSION ERROR! (2)"
                End Try
            End If
            Return (TmpMsg)
        End Function
    End Class
End Namespace
