' Keeps an ordered list of top-level JSON nodes, filled by parsing text or by Add and written back
' out as one string. ParseString hands the text to KsJsnStrHlp.GetNextElement one node at a time
' and appends each node. MakeString serializes the nodes in list order and concatenates them.
' Parsing never clears the list, so repeated parses accumulate until Clear is called.
Imports System.Text

Public Class KsJsnParser
#Region "Privates"
    Private _JsnList As New List(Of IKsJsnConvert)
#End Region '
#Region "Public"
#Region "Methods"
    Public Sub Clear()
        Try
            _JsnList.Clear()
        Catch ex As Exception
        End Try
    End Sub
    Public ReadOnly Property ItemCount As Integer
        Get
            Return _JsnList.Count
        End Get
    End Property
    ''' <summary>
    ''' Accepts only KsJsnValue or KsJsnObject instances, including derived types; anything else,
    ''' including Nothing, returns False.
    ''' </summary>
    Public Function Add(ByVal Item As IKsJsnConvert) As Boolean
        Try
            If TypeOf (Item) Is KsJsnValue Then
                _JsnList.Add(Item)
                Return True
            ElseIf TypeOf (Item) Is KsJsnObject Then
                _JsnList.Add(Item)
                Return True
            End If

            Return False
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Returns True whether or not Item was present, because the result of List.Remove is ignored.
    ''' </summary>
    Public Function Remove(ByVal Item As IKsJsnConvert) As Boolean
        Try
            _JsnList.Remove(Item)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    Public Function Remove(ByVal Index As Integer) As Boolean
        Try
            _JsnList.RemoveAt(Index)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' An index out of range yields Nothing instead of throwing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As IKsJsnConvert
        Get
            Try
                Return _JsnList.Item(Index)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
    Public Function ParseString(ByVal JsnString As String) As Boolean
        Try
            Dim StrIndx As Integer = 0
            Dim NextIndx As Integer = -1
            Dim StrHlp As New KsJsnStrHlp()
            Dim JsnObj As IKsJsnConvert = Nothing

            ' Each call reads one node at StrIndx and sets NextIndx to where the next one begins.
            ' When no node can be read, only trailing whitespace counts as success: "{...}  " ends
            ' with True, while "{...} x" returns False. Nodes appended before a failure stay in
            ' the list.
            Do While StrIndx < JsnString.Length
                If Not StrHlp.GetNextElement(JsnString, StrIndx, JsnObj, NextIndx) Then
                    If JsnString.Substring(StrIndx).Trim().Length > 0 Then
                        Return False
                    End If
                    Exit Do
                End If
                If TypeOf (JsnObj) Is KsJsnArray Then
                    _JsnList.Add(JsnObj)
                ElseIf TypeOf (JsnObj) Is KsJsnElement Then
                    _JsnList.Add(JsnObj)
                ElseIf TypeOf (JsnObj) Is KsJsnObject Then
                    _JsnList.Add(JsnObj)
                ElseIf TypeOf (JsnObj) Is KsJsnValue Then
                    _JsnList.Add(JsnObj)

                Else
                    Return False
                End If

                StrIndx = NextIndx
            Loop

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    Public Function MakeString(ByRef Result As String, ByVal WithFormat As Boolean, ByVal Intent As Integer) As Boolean
        Try
            Result = String.Empty
            ' A negative indentation is clamped to 0 before it is set on each node.
            If Intent < 0 Then
                Intent = 0
            End If

            Dim StrBlder As New StringBuilder()
            Dim JsnElem As String = String.Empty
            For Each JsnObj As IKsJsnConvert In _JsnList
                JsnElem = String.Empty
                ' With formatting, every node is reset to level 0, so each top-level node starts
                ' unindented. A node whose ToJson fails is skipped without changing the True
                ' result, and nodes are joined with no separator.
                If WithFormat Then
                    JsnObj.Level = 0
                    JsnObj.Intent = Intent
                End If
                If JsnObj.ToJson(JsnElem, WithFormat) Then
                    StrBlder.Append(JsnElem)
                End If
            Next

            Result = StrBlder.ToString()
            Return True
        Catch ex As Exception
            Result = String.Empty
            Return False
        End Try
    End Function
#End Region '
#End Region
End Class
