' Wraps one piece of content with the target URL and HTTP-style method for a send queue, and
' tracks how many send attempts remain. It also logs each attempt and keeps whatever the remote
' side returned. The nested attempt class records one dated result code and message. Callers
' report each attempt through AddTry (a failure) or OkSend (a success). ToDataString and
' FromDataString turn the whole item, including every logged attempt, into a single Base64 string
' and back, so an item can be stored and restored between send runs.
Imports System.Text


Namespace CommonTransp
Public Class KSSimpleContentQueueItem

  Private Const cSTDMETH As String = "POST"
  ''' <summary>
  ''' Each new item gets a fresh GUID, but FromDataString overwrites it with the stored ID, so a
  ''' restored item keeps its identity.
  ''' </summary>
  Private _InstanceID As String = System.Guid.NewGuid.ToString
  Private _SCitem As KSSimpleContent
  Private _URL As String = String.Empty
  Private _Method As String = cSTDMETH
  ''' <summary>
  ''' Counts down: each AddTry overload subtracts one, and OkSend leaves it unchanged. For example,
  ''' starting at 3, two failed attempts leave 1. Nothing here stops it from going below zero.
  ''' </summary>
  Private _SendTrys As Integer = 1
  Private _SendOKFlag As Boolean = False
  Private _ReturnedData As String = String.Empty
  Private _ReturnedDataType As String = String.Empty
  Private _Tries As New Collection
  ''' <summary>
  ''' Used only for the outer serialization. Nested attempt records are already Base64, so they pass
  ''' through this ASCII encoder unchanged.
  ''' </summary>
  Private _Enc As New ASCIIEncoding

  ''' <summary>
  ''' A single logged send attempt. It has its own line-based, UTF-16, Base64 format, so it can be
  ''' embedded as one line in the parent's data string.
  ''' </summary>
  Public Class KSSmplCntntQItrying
    Private _Datum As DateTime
    Private _RetCode As Integer = 0
    Private _Msg As String = String.Empty
    Private _Enc As New UnicodeEncoding

    Public Sub New()
    End Sub

    Public Sub New(xRC As Integer, xMsg As String)
      ' Stamps the attempt with the local time at construction.
      Me.Date = Now
      Me.RetCode = xRC
      Me.Message = xMsg
    End Sub

    Public Sub New(xDte As DateTime, xRC As Integer, xMsg As String)
      Me.Date = xDte
      Me.RetCode = xRC
      Me.Message = xMsg
    End Sub

    ''' <summary>
    ''' Any decoding failure here is swallowed. The fields then keep their defaults (Date =
    ''' MinValue, RetCode = 0, empty message).
    ''' </summary>
    Public Sub New(DataLine As String)
      FromDataString(DataLine)
    End Sub

    Public Property [Date]() As DateTime
      Set(ByVal value As DateTime)
        _Datum = value
      End Set
      Get
        Return _Datum
      End Get
    End Property

    Public Property RetCode() As Integer
      Set(ByVal value As Integer)
        _RetCode = value
      End Set
      Get
        Return _RetCode
      End Get
    End Property

    Public Property Message() As String
      Set(ByVal value As String)
        _Msg = value
      End Set
      Get
        Return _Msg
      End Get
    End Property

    Public Function ToDataString() As String
      Try
        Dim mydata As New StringBuilder
        ' ToBinary packs ticks and DateTimeKind into one Int64, so FromBinary restores the same
        ' kind.
        mydata.AppendLine([Date].ToBinary.ToString)
        mydata.AppendLine(RetCode.ToString)
        ' CrLf pairs are swapped for a token so that the message stays on the third line and the
        ' reader does not split it.
        mydata.Append(Message.Replace(ControlChars.CrLf, "<$LF$>"))
        Return Convert.ToBase64String(_Enc.GetBytes(mydata.ToString))
      Catch ex As Exception
        Return String.Empty
      End Try
    End Function

    Public Function FromDataString(Data As String) As Boolean
      Try
        Dim res As Boolean = True
        ' Exit Function returns the Boolean default, so empty or null input yields False.
        If String.IsNullOrEmpty(Data) Then
          res = False
          Exit Function
        End If
        Dim sr As New System.IO.StringReader(_Enc.GetString(System.Convert.FromBase64String(Data)))
        Dim line As String = Nothing
        Dim i As Integer = 0
        Do
          line = sr.ReadLine
          ' Empty lines are skipped and not counted. An empty message therefore leaves Message as
          ' it was, not as an empty string.
          If Not String.IsNullOrEmpty(line) Then
            i += 1
            Select Case i - 1
              Case 0
                Me.Date = DateTime.FromBinary(Int64.Parse(line))
              Case 1
                Me.RetCode = Integer.Parse(line)
              Case 2
                Me.Message = line.Replace("<$LF$>", ControlChars.CrLf)
            End Select
          End If
        Loop Until line Is Nothing
        Return res
      Catch ex As Exception
        Return False
      End Try
    End Function

  End Class


  Public Sub New()
  End Sub

  Public Sub New(Cntnt As KSSimpleContent)
    _SCitem = Cntnt
  End Sub

  Public Sub New(xUrl As String, Cntnt As KSSimpleContent)
    Me.URL = xUrl
    _SCitem = Cntnt
  End Sub

  Public Sub New(xMthd As String, xUrl As String, Cntnt As KSSimpleContent)
    Me.Method = xMthd
    Me.URL = xUrl
    _SCitem = Cntnt
  End Sub

  Public Sub New(Tries As Integer, xMthd As String, xUrl As String, Cntnt As KSSimpleContent)
    Me.RemainTries = Tries
    Me.Method = xMthd
    Me.URL = xUrl
    _SCitem = Cntnt
  End Sub

  Public ReadOnly Property InstanceID() As String
    Get
      Return _InstanceID
    End Get
  End Property

  Public Property Content() As KSSimpleContent
    Get
      Return _SCitem
    End Get
    Set(ByVal value As KSSimpleContent)
      _SCitem = value
    End Set
  End Property

  Public Property RemainTries() As Integer
    Get
      Return _SendTrys
    End Get
    Set(ByVal value As Integer)
      _SendTrys = value
    End Set
  End Property

  ''' <summary>
  ''' Counts logged attempts, both failed and successful. RemainTries is the budget and is separate
  ''' from this count.
  ''' </summary>
  Public ReadOnly Property Tries() As Integer
    Get
      Return _Tries.Count
    End Get
  End Property

  ''' <summary>
  ''' Collection indexes start at 1. An out-of-range index or a wrong item type returns Nothing
  ''' instead of throwing.
  ''' </summary>
  Default Public ReadOnly Property TryItem(Index As Integer) As KSSmplCntntQItrying
    Get
      Try
        Return CType(_Tries.Item(Index), KSSmplCntntQItrying)
      Catch ex As Exception
        Return Nothing
      End Try
    End Get
  End Property

  Public ReadOnly Property SentSuccessfull() As Boolean
    Get
      Return _SendOKFlag
    End Get
  End Property

  Public Property URL() As String
    Get
      Return _URL
    End Get
    Set(ByVal value As String)
      ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so the
      ' stored URL is never Nothing.
      _URL = (String.Empty + value).Trim
    End Set
  End Property

  Public Property Method() As String
    Get
      Return _Method
    End Get
    Set(ByVal value As String)
      _Method = (String.Empty + value).Trim
      ' A blank or null method falls back to POST.
      If String.IsNullOrEmpty(_Method) Then _Method = cSTDMETH
    End Set
  End Property

  Public ReadOnly Property ReturnedData() As String
    Get
      Return _ReturnedData
    End Get
  End Property

  Public ReadOnly Property ReturnedDataType() As String
    Get
      Return _ReturnedDataType
    End Get
  End Property

  Public Sub AddTry(RetCode As Integer, Msg As String)
    Try
      _Tries.Add(New KSSmplCntntQItrying(RetCode, Msg))
      _SendTrys -= 1
      ' A later failed attempt clears a success flag that an earlier OkSend set.
      _SendOKFlag = False
    Catch ex As Exception
    End Try
  End Sub

  Public Sub AddTry(xDate As DateTime, RetCode As Integer, Msg As String)
    Try
      _Tries.Add(New KSSmplCntntQItrying(xDate, RetCode, Msg))
      _SendTrys -= 1
      _SendOKFlag = False
    Catch ex As Exception
    End Try
  End Sub

  Public Sub AddTry(RetCode As Integer, Msg As String, RespType As String, RespData As String)
    Try
      _Tries.Add(New KSSmplCntntQItrying(RetCode, Msg))
      _SendTrys -= 1
      ' Only the overloads that take response data overwrite the stored response. The shorter ones
      ' keep the previous response.
      _ReturnedDataType = (String.Empty + RespType).Trim
      _ReturnedData = (String.Empty + RespData).Trim
      _SendOKFlag = False
    Catch ex As Exception
    End Try
  End Sub

  Public Sub AddTry(xDate As DateTime, RetCode As Integer, Msg As String, RespType As String, RespData As String)
    Try
      _Tries.Add(New KSSmplCntntQItrying(xDate, RetCode, Msg))
      _SendTrys -= 1
      _ReturnedDataType = (String.Empty + RespType).Trim
      _ReturnedData = (String.Empty + RespData).Trim
      _SendOKFlag = False
    Catch ex As Exception
    End Try
  End Sub

  Public Sub OkSend(RetCode As Integer, Msg As String)
    Try
      _Tries.Add(New KSSmplCntntQItrying(RetCode, Msg))
      ' A success consumes no try from RemainTries.
      _SendOKFlag = True
    Catch ex As Exception
    End Try
  End Sub

  Public Sub OkSend(xDate As DateTime, RetCode As Integer, Msg As String)
    Try
      _Tries.Add(New KSSmplCntntQItrying(xDate, RetCode, Msg))
      _SendOKFlag = True
    Catch ex As Exception
    End Try
  End Sub

  Public Sub OkSend(RetCode As Integer, Msg As String, RespType As String, RespData As String)
    Try
      _Tries.Add(New KSSmplCntntQItrying(RetCode, Msg))
      _ReturnedDataType = (String.Empty + RespType).Trim
      _ReturnedData = (String.Empty + RespData).Trim
      _SendOKFlag = True
    Catch ex As Exception
    End Try
  End Sub

  Public Sub OkSend(xDate As DateTime, RetCode As Integer, Msg As String, RespType As String, RespData As String)
    Try
      _Tries.Add(New KSSmplCntntQItrying(xDate, RetCode, Msg))
      _ReturnedDataType = (String.Empty + RespType).Trim
      _ReturnedData = (String.Empty + RespData).Trim
      _SendOKFlag = True
    Catch ex As Exception
    End Try
  End Sub

  Public Function ToDataString() As String
    Try
      Dim mydata As New StringBuilder
      ' Line order here must match the Case numbers in FromDataString: ID, flag, tries, URL,
      ' method, content, response type, response data, then one line per attempt.
      mydata.AppendLine(_InstanceID)
      If _SendOKFlag Then
        mydata.AppendLine("1")
      Else
        mydata.AppendLine("0")
      End If
      mydata.AppendLine(_SendTrys.ToString)
      mydata.AppendLine(Me.URL)
      mydata.AppendLine(Me.Method)
      If Not _SCitem Is Nothing Then
        mydata.AppendLine(_SCitem.MakeDataClone)
      Else
        ' An empty line marks "no content", and the reader turns it back into Nothing.
        mydata.AppendLine("")
      End If
      mydata.AppendLine(_ReturnedDataType)
      ' The response data is written raw. A line break inside it would shift the following lines
      ' into the attempt section.
      mydata.AppendLine(_ReturnedData)
      For Each qit As KSSmplCntntQItrying In _Tries
        ' Each attempt is its own Base64 string, so it always takes exactly one line.
        mydata.AppendLine(qit.ToDataString)
      Next
      Return Convert.ToBase64String(_Enc.GetBytes(mydata.ToString))
    Catch ex As Exception
      Return String.Empty
    End Try
  End Function

  Public Function FromDataString(Data As String) As Boolean
    Try
      Dim res As Boolean = True
      If String.IsNullOrEmpty(Data) Then
        res = False
        Exit Function
      End If
      Dim sr As New System.IO.StringReader(_Enc.GetString(System.Convert.FromBase64String(Data)))
      Dim line As String = Nothing
      Dim i As Integer = 0
      ' Existing attempts are dropped before reading, so restoring replaces the log instead of
      ' appending to it.
      _Tries.Clear()
      Do
        line = sr.ReadLine
        ' Unlike the nested reader, this one counts empty lines, because empty URL, content or
        ' response fields must keep their positions.
        If Not line Is Nothing Then
          i += 1
          Select Case i - 1
            Case 0
              _InstanceID = line
            Case 1
              _SendOKFlag = line.Equals("1")
            Case 2
              Me.RemainTries = Integer.Parse(line)
            Case 3
              Me.URL = line
            Case 4
              Me.Method = line
            Case 5
              If line.Trim.Length > 0 Then
                _SCitem = New KSSimpleContent
                ' Only a content restore failure makes the result False. Attempt lines that fail
                ' to parse are silently skipped.
                res = _SCitem.FromDataClone(line)
              Else
                _SCitem = Nothing
              End If
            Case 6
              _ReturnedDataType = line
            Case 7
              _ReturnedData = line
            Case Else
              Dim mytry As New KSSmplCntntQItrying
              If mytry.FromDataString(line) Then
                _Tries.Add(mytry)
              End If
          End Select
        End If
      Loop Until line Is Nothing
      Return res
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function ShowTries() As String
    Try
      Dim mydata As New StringBuilder
      For Each qit As KSSmplCntntQItrying In _Tries
        ' Produces one human-readable line per attempt, with a fixed day/month/year timestamp
        ' format.
        mydata.AppendLine(qit.Date.ToString("dd/MM/yyyy HH:mm:ss.fff") + " --> " + qit.RetCode.ToString + " - " + qit.Message)
      Next
      Return mydata.ToString
    Catch ex As Exception
      Return String.Empty
    End Try
  End Function

End Class
End Namespace
