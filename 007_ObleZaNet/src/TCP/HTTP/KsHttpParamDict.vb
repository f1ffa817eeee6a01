' Holds KsHttpParameter objects keyed by their upper-cased names. It can be filled from an
' '&'-separated parameter string, which may be Base64-encoded UTF-8, or from line-separated header
' text, and can be written back in either form. Each parse first clears the dictionary. Parse and
' write methods report problems through a Boolean result or flag instead of throwing.
Imports System.IO
Imports ObleZa.Net.TCP.HTTP

Namespace TCP.HTTP
Public Class KsHttpParamDict
    Inherits Dictionary(Of String, KsHttpParameter)

    Private _AddToMsgEntity As Boolean = False

#Region "Member"

    Public Property AddToMsgEntity() As Boolean
        Get
            Return _AddToMsgEntity
        End Get
        Set(ByVal value As Boolean)
            _AddToMsgEntity = value
        End Set
    End Property

#End Region
#Region "Methoden"

    Public Function FromParamString(ByVal Data As String, _
                                    ByVal IsBase64 As Boolean) As Boolean
        Dim IsOk As Boolean
        Dim Params() As String
        Dim Param As KsHttpParameter
        Dim tmp As String

        Try
            IsOk = True
            ' Clearing happens before the input is checked, so a failed parse leaves the
            ' dictionary empty or holding only the entries added before the failure.
            Me.Clear()
            If String.IsNullOrEmpty(Data) Then
                IsOk = False
                Exit Try
            End If

            If IsBase64 Then
                ' Invalid Base64 throws here, and the Catch below turns that into a False result.
                Data = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(Data))
            End If

            Params = Data.Split("&"c)
            Param = Nothing
            For Each tmp In Params
                Param = New KsHttpParameter()
                If Param.FromParamString(tmp, False) Then
                    ' Upper-casing the key makes "a=1&A=2" a duplicate, so Add throws, the parse
                    ' returns False, and the first entry stays in the dictionary.
                    Me.Add(Param.Name.ToUpper, Param)
                Else
                    IsOk = False
                    Exit Try
                End If
            Next

        Catch ex As Exception
            IsOk = False
        End Try
        Return IsOk
    End Function

    Public Function FromHaederString(ByVal Data As String) As Boolean
        Dim IsOk As Boolean
        Dim line As String
        Dim tRd As StringReader
        Dim Param As KsHttpParameter

        Try
            IsOk = True
            Me.Clear()
            If String.IsNullOrEmpty(Data) Then
                IsOk = False
                Exit Try
            End If

            tRd = New StringReader(Data)
            line = Nothing
            Param = Nothing
            ' One extra pass reads Nothing after the last line, and that Nothing is handed to
            ' FromHaederString before the loop condition stops the loop.
            Do
                line = tRd.ReadLine
                Param = New KsHttpParameter()
                ' A line rejected here is skipped and the parse stays successful, unlike
                ' FromParamString, which fails on the first bad part.
                If Param.FromHaederString(line) Then
                    Me.Add(Param.Name.ToUpper, Param)
                End If
            Loop While Not line Is Nothing

        Catch ex As Exception
            IsOk = False
        End Try
        Return IsOk
    End Function

    Public Overloads Function ToParamString() As String
        ' The False literal is passed ByRef, so the status is written to a temporary and lost.
        Return Me.ToParamString(False)
    End Function

    Public Overloads Function ToParamString(ByRef IsOk As Boolean) As String
        Dim tRes As String

        Try
            ToParamString = String.Empty
            IsOk = True
            tRes = String.Empty
            Dim ParamIsOk As Boolean = False
            Dim tParStr As String = String.Empty
            For Each param As KsHttpParameter In Me.Values
                tParStr = param.ToParamString(ParamIsOk)
                If ParamIsOk Then
                    tRes = tRes & tParStr & "&"
                Else
                    IsOk = False
                    ' A single parameter that fails to serialize discards everything and yields an
                    ' empty string.
                    Return String.Empty
                End If
            Next
            ' Removes the separator left after the last parameter, so "a=1&b=2&" becomes
            ' "a=1&b=2". An empty dictionary gives "".
            If tRes.EndsWith("&") Then
                tRes = tRes.Substring(0, tRes.Length - 1)
            End If
        Catch ex As Exception
            IsOk = False
            tRes = String.Empty
        End Try
        Return tRes
    End Function

    Public Overloads Function ToHeaderString() As String
        Return Me.ToHeaderString(False)
    End Function

    Public Overloads Function ToHeaderString(ByRef IsOk As Boolean) As String
        Dim tRes As String

        Try
            ToHeaderString = String.Empty
            IsOk = True
            tRes = String.Empty
            Dim ParamIsOk As Boolean = False
            Dim tParStr As String = String.Empty
            For Each param As KsHttpParameter In Me.Values
                tParStr = param.ToHeaderString(ParamIsOk)
                If ParamIsOk Then
                    tRes = tRes & tParStr & vbCrLf
                Else
                    IsOk = False
                    Return String.Empty
                End If
            Next
            ' Same trimming as ToParamString, but with CRLF as the separator between header lines.
            If tRes.EndsWith(vbCrLf) Then
                tRes = tRes.Substring(0, tRes.Length - vbCrLf.Length)
            End If
        Catch ex As Exception
            IsOk = False
            tRes = String.Empty
        End Try
        Return tRes
    End Function

#End Region
End Class

End Namespace
