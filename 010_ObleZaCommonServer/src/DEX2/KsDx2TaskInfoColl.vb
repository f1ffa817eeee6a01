' Keeps KsDx2TaskInfo objects in a Visual Basic Collection keyed by TaskID and serializes the
' whole set as one task line per entry. Each member catches the errors the Collection throws, so
' failures show up as False or Nothing instead of exceptions.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Text
Namespace DEX2
Public Class KsDx2TaskInfoColl
  Private _DataColl As New Collection

  ''' <summary>
  ''' adds an tasksinfo 
  ''' </summary>
  Public Function Add(ByVal TskInf As KsDx2TaskInfo) As Boolean
    Try
      ' A second task with the same TaskID makes Collection.Add throw, since keys compare
      ' case-insensitively. This then returns False and keeps the first entry.
      _DataColl.Add(TskInf, TskInf.TaskID)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function Add(ByVal InfoDataString As String) As Boolean
    Try
      ' A line that cannot be decoded makes the constructor throw, which becomes False here.
      Dim TskInf As New KsDx2TaskInfo(InfoDataString)
      _DataColl.Add(TskInf, TskInf.TaskID)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function Remove(ByVal TskInf As KsDx2TaskInfo) As Boolean
    Try
      _DataColl.Remove(TskInf.TaskID)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function Remove(ByVal TaskID As String) As Boolean
    Try
      _DataColl.Remove(TaskID)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function Contains(ByVal TaskID As String) As Boolean
    Try
      Return _DataColl.Contains(TaskID)
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Sub Clear()
    Try
      _DataColl.Clear()
    Catch ex As Exception
      'Nothing
    End Try
  End Sub

  Public ReadOnly Property Count() As Integer
    Get
      Return _DataColl.Count
    End Get
  End Property

  Public Default ReadOnly Property Item(ByVal TskId As String) As KsDx2TaskInfo
    Get
      Try
        Return DirectCast(_DataColl(TskId), KsDx2TaskInfo)
      Catch ex As Exception
        Return Nothing
      End Try
    End Get
  End Property

  Public Default ReadOnly Property Item(ByVal Index As Integer) As KsDx2TaskInfo
    Get
      Try
        ' Collection indexes start at 1, so Item(1) is the first task added; an out-of-range index
        ' returns Nothing.
        Return DirectCast(_DataColl(Index), KsDx2TaskInfo)
      Catch ex As Exception
        Return Nothing
      End Try
    End Get
  End Property

  Public Function ToDataString(ByRef ResData As String) As Boolean
    Try
      Dim SB As New StringBuilder
      With SB
        Dim tmpStr As String = String.Empty
        Dim tmpTskI As KsDx2TaskInfo
        For Each tmpTskI In _DataColl
          ' Tasks that fail to serialize are left out, so the result may hold fewer lines than
          ' Count.
          If tmpTskI.ToDataString(tmpStr) Then
            .AppendLine(tmpStr)
          Else
            tmpStr = String.Empty
          End If
        Next
        ResData = .ToString()
      End With
      Return True
    Catch ex As Exception
      ResData = String.Empty
      Return False
    End Try
  End Function
  Public Function FromDataString(ByVal Data As String) As Boolean
    Try
      _DataColl.Clear()
      Dim SR As New IO.StringReader(Data)
      Dim line As String = Nothing
      Do
        line = SR.ReadLine
        If String.IsNullOrEmpty(line) Then
          'don't do anything
        Else
          ' Add drops bad or duplicate lines without notice, and the method still returns True.
          Me.Add(line)
        End If
      Loop While Not line Is Nothing
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function
End Class
End Namespace
