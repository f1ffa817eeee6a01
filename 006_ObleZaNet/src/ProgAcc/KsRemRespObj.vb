' Carries a server response: an error number and type, a message with source, title and command
' ID, settings for how a message box shows it, server details, and an optional attached data
' object. The object travels in two forms. FromData and ToData use a line-based text form whose
' string fields are Base64-encoded UTF-8. FromBytes and GetBytes use a binary form framed by a
' length prefix and a type marker; the HTTP methods carry that binary form as a payload.
' ShowMsgBox turns the received fields into a message box, applying defaults for anything left
' empty.
Imports System.Text
Imports System.IO
Imports ObleZa.Common20.BinData
Imports ObleZa.Net.Data.Http
Imports System.Windows.Forms

Namespace ProgAcc
  Public Class KsRemRespObj
    Implements IKsHttpDataSet, IKsBinSerial



#Region "variables"

    Public Const cMyType As String = "KsRemRespObj"

    ''' <summary>
    ''' Written right after the length prefix in the binary form; FromBytes rejects any stream whose
    ''' second Int32 differs from this value.
    ''' </summary>
    Private Const cBinSerType As Int32 = &H81000600

    Private Const cHttpContTyp1 As String = "xApplication/KsRemRespObj"
    Private Const cHttpContTyp2 As String = "xApplication/KsRemRespObjbin"

    ''' <summary>
    ''' Public aliases of the private content types; GetFromHttpObj accepts only the binary type
    ''' (cHttpContTyp2), never the text type.
    ''' </summary>
    Public Const cHttpType1 As String = cHttpContTyp1
    Public Const cHttpType2 As String = cHttpContTyp2

    ''' <summary>
    ''' Reads, writes and sizes the UTF-8 strings of the binary form, so GetPayLoadLen and GetBytes
    ''' must both size strings through it for the length prefix to match what is written.
    ''' </summary>
    Private _TxtHdl As New KsBinConvertHelper

    Private _ErrNr As Integer = 0
    Private _ErrType As String = String.Empty
    Private _Msg As String = String.Empty
    Private _Src As String = String.Empty
    Private _CmdID As String = String.Empty
    Private _Title As String = String.Empty
    Private _ShowDlg As Boolean = False
    Private _DlgStyle As MsgBoxStyle = MsgBoxStyle.OkOnly
    Private _IsError As Boolean = False
    Private _DataComplete As Boolean = False

    Private _ServerSW As String = String.Empty
    Private _ServerVs As String = String.Empty
    Private _ServerOS As String = String.Empty

    ''' <summary>
    ''' Stays Nothing until SetObjData, FromData, FromBytes or GetPayLoadLen creates it;
    ''' GetBytes(Stream) depends on GetPayLoadLen having created it first.
    ''' </summary>
    Private _DataObj As KsBinObject

#End Region

  

#Region "constructor"
    Public Sub New()

    End Sub

    Public Sub New(ByVal Msg As String, ByVal xTitle As String)
      Message = Msg
      Title = xTitle
    End Sub

    Public Sub New(ByVal Msg As String, ByVal xTitle As String, ByVal Src As String)
      Message = Msg
      Title = xTitle
      Source = Src
    End Sub

    Public Sub New(ByVal Style As MsgBoxStyle, ByVal Msg As String, ByVal xTitle As String)
      Message = Msg
      Title = xTitle
      DialogStyle = Style
    End Sub

    Public Sub New(ByVal Style As MsgBoxStyle, ByVal Msg As String, ByVal xTitle As String, ByVal Src As String)
      Message = Msg
      Title = xTitle
      Source = Src
      DialogStyle = Style
    End Sub

    Public Sub New(ByVal ErrNr As Integer, ByVal ErrType As String, ByVal Style As MsgBoxStyle, ByVal Msg As String, ByVal xTitle As String, ByVal Src As String)
      ErrorNr = ErrNr
      ErrorType = ErrType
      Message = Msg
      Title = xTitle
      Source = Src
      DialogStyle = Style
    End Sub

    ''' <summary>
    ''' When the exception is Nothing, every field keeps its default, so the result reads as error
    ''' number 0, which ShowMsgBox treats as a plain server message.
    ''' </summary>
    Public Sub New(ByVal Excpt As Exception)
      If (Excpt IsNot Nothing) Then
        ' -1 marks an exception-built response for callers that pass no number of their own;
        ' IsError and ShowDialog are not set by any constructor.
        ErrorNr = -1
        ErrorType = Excpt.GetType.Name
        Message = Excpt.Message
        Source = Excpt.Source
      End If
    End Sub

    Public Sub New(ByVal Excpt As Exception, ByVal ErrNr As Integer)
      If (Excpt IsNot Nothing) Then
        ErrorNr = ErrNr
        ErrorType = Excpt.GetType.Name
        Message = Excpt.Message
        Source = Excpt.Source
      End If
    End Sub

    Public Sub New(ByVal Excpt As Exception, ByVal xTitle As String)
      If (Excpt IsNot Nothing) Then
        ErrorNr = -1
        ErrorType = Excpt.GetType.Name
        Message = Excpt.Message
        Source = Excpt.Source
        Title = xTitle
      End If
    End Sub
    Public Sub New(ByVal Excpt As Exception, ByVal ErrNr As Integer, ByVal xTitle As String)
      If (Excpt IsNot Nothing) Then
        ErrorNr = ErrNr
        ErrorType = Excpt.GetType.Name
        Message = Excpt.Message
        Source = Excpt.Source
        Title = xTitle
      End If
    End Sub
#End Region

    Public Property ErrorNr() As Integer
      Get
        Return _ErrNr
      End Get
      Set(ByVal value As Integer)
        _ErrNr = value
      End Set
    End Property

    Public Property ErrorType() As String
      Get
        Return _ErrType
      End Get
      Set(ByVal value As String)
        ' Prefixing String.Empty turns a Nothing value into "" before Trim, so these setters never
        ' store Nothing; the same pattern is used by the other string setters.
        _ErrType = (String.Empty + value).Trim
      End Set
    End Property

    Public Property Message() As String
      Get
        Return _Msg
      End Get
      Set(ByVal value As String)
        _Msg = (String.Empty + value).Trim
      End Set
    End Property

    Public Property Source() As String
      Get
        Return _Src
      End Get
      Set(ByVal value As String)
        _Src = (String.Empty + value).Trim
      End Set
    End Property

    Public Property CommandID() As String
      Get
        Return _CmdID
      End Get
      Set(ByVal value As String)
        ' Lowercased but not trimmed, unlike the other string properties; FromData and FromBytes
        ' bypass this setter and keep the case as received.
        _CmdID = (String.Empty + value).ToLower
      End Set
    End Property

    Public Property Title() As String
      Get
        Return _Title
      End Get
      Set(ByVal value As String)
        _Title = (String.Empty + value).Trim
      End Set
    End Property

    Public Property ShowDialog() As Boolean
      Get
        Return _ShowDlg
      End Get
      Set(ByVal value As Boolean)
        _ShowDlg = value
      End Set
    End Property

    Public Property DialogStyle() As MsgBoxStyle
      Get
        Return _DlgStyle
      End Get
      Set(ByVal value As MsgBoxStyle)
        _DlgStyle = value
      End Set
    End Property

    Public Property IsError() As Boolean
      Get
        Return _IsError
      End Get
      Set(ByVal value As Boolean)
        _IsError = value
      End Set
    End Property

    Public Property DataComplete() As Boolean
      Get
        Return _DataComplete
      End Get
      Set(ByVal value As Boolean)
        _DataComplete = value
      End Set
    End Property

    Public Property ServerSoftware() As String
      Get
        Return _ServerSW
      End Get
      Set(ByVal value As String)
        _ServerSW = (String.Empty + value).Trim
      End Set
    End Property

    Public Property ServerOpSys() As String
      Get
        Return _ServerOS
      End Get
      Set(ByVal value As String)
        _ServerOS = (String.Empty + value).Trim
      End Set
    End Property

    Public Property ServerVersion() As String
      Get
        Return _ServerVs
      End Get
      Set(ByVal value As String)
        _ServerVs = (String.Empty + value).Trim
      End Set
    End Property

    ''' <summary>
    ''' Always discards any previous data object and wraps the value in a fresh one; the result is
    ''' AddObject's result, or False if it throws.
    ''' </summary>
    Public Function SetObjData(ByVal ObjDta As Object) As Boolean
      Try
        SetObjData = True

        If (_DataObj IsNot Nothing) Then _DataObj = Nothing

        _DataObj = New KsBinObject
        SetObjData = _DataObj.AddObject(ObjDta)

      Catch ex As Exception
        SetObjData = False
      End Try
    End Function

    ''' <summary>
    ''' No attached object is not a failure: it returns True with ObjDta = Nothing and ObjType
    ''' empty, so callers must test ObjDta rather than the return value.
    ''' </summary>
    Public Function GetObjData(ByRef ObjDta As Object, ByRef ObjType As String) As Boolean
      Try
        GetObjData = True

        If (_DataObj Is Nothing) Then
          ObjDta = Nothing
          ObjType = String.Empty
          Return True
        End If

        ObjType = _DataObj.ValueTypeInfoLong
        ObjDta = _DataObj.ObjVal

      Catch ex As Exception
        GetObjData = False
      End Try
    End Function
    ''' <summary>
    ''' Shows nothing and returns Ignore unless ShowDialog is True, which no constructor sets, so
    ''' callers must set it or receive it through FromData or FromBytes.
    ''' </summary>
    Public Function ShowMsgBox() As MsgBoxResult
      If (ShowDialog) Then

        Dim xTitle As String = Title
        Dim xType As String = _ErrType
        Dim txt As String = _Msg
        Dim xStyle As MsgBoxStyle = _DlgStyle
        Dim Src As String = _Src
        Dim xMsg As String = String.Empty

        If (String.IsNullOrEmpty(txt)) Then txt = "No message"
        If (String.IsNullOrEmpty(Src)) Then Src = "Source not set"

        ' Any nonzero error number takes the error layout. For example, ErrNr 5 with empty type
        ' and title gives the title "ERROR 5, type: unknown" and Critical style.
        If (_ErrNr <> 0) Then
          If (String.IsNullOrEmpty(xType)) Then xType = "unknown"
          If (String.IsNullOrEmpty(xTitle)) Then xTitle = "ERROR " + _ErrNr.ToString + ", type: " + xType
          ' OkOnly is the zero style, so the Critical icon is added only when no other style flag
          ' was requested; the Information branch below follows the same rule.
          If (xStyle = MsgBoxStyle.OkOnly) Then xStyle = MsgBoxStyle.Critical

          xMsg = "Source: " + Src + vbCrLf + vbCrLf + "Message:" + vbCrLf + "================" + vbCrLf + txt
        Else
          If (String.IsNullOrEmpty(xTitle)) Then xTitle = "Servermessage"
          If (xStyle = MsgBoxStyle.OkOnly) Then xStyle = MsgBoxStyle.Information
          ' Uses the raw _Src rather than Src, so "Source not set" appears only in the error
          ' layout; an empty source just omits that paragraph here.
          If (Not String.IsNullOrEmpty(_Src)) Then xMsg = _Src + vbCrLf + vbCrLf
          xMsg += txt
        End If

        Return MsgBox(xMsg, xStyle, xTitle)
      End If

      Return MsgBoxResult.Ignore
    End Function

    Public Function FromData(ByVal Buffer() As Byte) As Boolean
      Try
        ' Both byte overloads decode the buffer as UTF-8 and delegate to the string overload; a
        ' decoding exception yields False.
        Return FromData(New UTF8Encoding().GetString(Buffer))
      Catch ex As Exception
        Return False
      End Try
    End Function

    Public Function FromData(ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Boolean
      Try
        Return FromData(New UTF8Encoding().GetString(Buffer, Offset, Count))
      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Fields are matched by line position in the order ToData writes them. Missing trailing lines
    ''' leave those fields unchanged, and lines after the fourteenth are ignored. An invalid Base64
    ''' line throws and returns False, with the earlier fields already overwritten.
    ''' </summary>
    Public Function FromData(ByVal Data As String) As Boolean

      Try
        FromData = True

        Dim sr As New IO.StringReader(Data)
        Dim line As String = Nothing
        Dim lidx As Integer = 0
        Dim utf8 As New UTF8Encoding

        Do
          line = sr.ReadLine
          If (line IsNot Nothing) Then
            ' Values are stored directly into the fields, skipping the trimming and lowercasing
            ' done by the property setters.
            Select Case lidx

              Case 0 'Errorcode
                ' A non-numeric first line gives error number 0, which ShowMsgBox treats as a
                ' non-error message.
                If Not Integer.TryParse(line, _ErrNr) Then _ErrNr = 0

              Case 1 'Errortype
                _ErrType = utf8.GetString(Convert.FromBase64String(line))

              Case 2 'Source
                _Src = utf8.GetString(Convert.FromBase64String(line))

              Case 3 'CommandID
                _CmdID = utf8.GetString(Convert.FromBase64String(line))

              Case 4 'Message
                _Msg = utf8.GetString(Convert.FromBase64String(line))

              Case 5 'Title
                _Title = utf8.GetString(Convert.FromBase64String(line))

              Case 6 'ServerSW
                _ServerSW = utf8.GetString(Convert.FromBase64String(line))

              Case 7 'ServerOS
                _ServerOS = utf8.GetString(Convert.FromBase64String(line))

              Case 8 'ServerVs
                _ServerVs = utf8.GetString(Convert.FromBase64String(line))

              Case 9 'DlgStyle
                Try
                  ' A missing or non-numeric style line falls back to OkOnly. Any parsed integer
                  ' is accepted, even if it combines no defined styles.
                  _DlgStyle = CType(Integer.Parse(line.Trim), MsgBoxStyle)
                Catch ex As Exception
                  _DlgStyle = MsgBoxStyle.OkOnly
                End Try

              Case 10 'ShowDlg
                ' Only the exact text "1" (after trimming) means True; "true", "-1" or "2" read as
                ' False, matching the "1"/"0" that ToData writes.
                _ShowDlg = line.Trim.Equals("1")

              Case 11 'IsError
                _IsError = line.Trim.Equals("1")

              Case 12 'IsCompl
                _DataComplete = line.Trim.Equals("1")

              Case 13 'DataObj

                _DataObj = New KsBinObject
                ' An empty last line still leaves a fresh, empty data object, so after a complete
                ' parse _DataObj is never Nothing.
                If (Not String.IsNullOrEmpty(line)) Then _DataObj.FromBytes(Convert.FromBase64String(line), 0)

            End Select
          End If

          lidx += 1
        Loop While line IsNot Nothing

      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Writes the fourteen lines FromData expects, in the same order; on any exception it returns
    ''' an empty string rather than partial text.
    ''' </summary>
    Public Function ToData() As String
      Try
        Dim line As String = _ErrNr.ToString + vbCrLf
        Dim utf8 As New UTF8Encoding

        line += Convert.ToBase64String(utf8.GetBytes(_ErrType)) + vbCrLf
        line += Convert.ToBase64String(utf8.GetBytes(_Src)) + vbCrLf
        line += Convert.ToBase64String(utf8.GetBytes(_CmdID)) + vbCrLf
        line += Convert.ToBase64String(utf8.GetBytes(_Msg)) + vbCrLf
        line += Convert.ToBase64String(utf8.GetBytes(_Title)) + vbCrLf
        line += Convert.ToBase64String(utf8.GetBytes(_ServerSW)) + vbCrLf
        line += Convert.ToBase64String(utf8.GetBytes(_ServerOS)) + vbCrLf
        line += Convert.ToBase64String(utf8.GetBytes(_ServerVs)) + vbCrLf

        line += CInt(_DlgStyle).ToString + vbCrLf
        If (_ShowDlg) Then
          line += "1" + vbCrLf
        Else
          line += "0" + vbCrLf
        End If

        If (_IsError) Then
          line += "1" + vbCrLf
        Else
          line += "0" + vbCrLf
        End If

        If (_DataComplete) Then
          line += "1" + vbCrLf
        Else
          line += "0" + vbCrLf
        End If

        Dim buf() As Byte = Nothing
        ' No object, or an object holding no value, is written as an empty final line. Otherwise
        ' the Base64 bytes form the last line with no trailing line break, which ReadLine still
        ' returns as a line.
        If (_DataObj Is Nothing) Then
          line += vbCrLf
        Else
          If (_DataObj.ObjVal Is Nothing) Then
            line += vbCrLf
          Else
            buf = _DataObj.GetBytes
            line += Convert.ToBase64String(buf)
          End If
        End If

        Return line

      Catch ex As Exception
        Return String.Empty
      End Try
    End Function

    Public Function GetFromHttpObj(ByRef HttpBase As KsHttpMessageBase) As Boolean Implements IKsHttpDataSet.GetFromHttpObj
      Try
        If (HttpBase Is Nothing) Then Return False

        With HttpBase
          ' The content-type comparison ignores case; any other type, including the text type,
          ' makes this return False without reading the payload.
          If Not .ContentType.ToLower.Equals(cHttpContTyp2.ToLower) Then Return False

          ' The upper bound is ContentLenI32 - 1, so the array holds exactly ContentLenI32 bytes
          ' and a zero length gives an empty array.
          Dim buf(.ContentLenI32 - 1) As Byte
          .GetPayLoad(buf)

          Return Me.FromBytes(buf, 0)
        End With

      Catch ex As Exception
        Return False
      End Try
    End Function

    Public Function SetToHttpObj(ByRef HttpBase As KsHttpMessageBase) As Boolean Implements IKsHttpDataSet.SetToHttpObj
      Try
        If (HttpBase Is Nothing) Then Return False
        With HttpBase
          ' ContentLenI32 and ContentType are changed only after AddPayLoad succeeds, so a failed
          ' add leaves the message's headers as they were.
          Dim buf() As Byte = GetBytes()
          If (.AddPayLoad(buf, True)) Then
            .ContentLenI32 = buf.Length
            .ContentType = cHttpContTyp2

            Return True
          End If

          Return False
        End With

      Catch ex As Exception
        Return False
      End Try
    End Function

#Region "binary serialisation"

    Public Function FromBytes(ByRef Buffer() As Byte, ByVal Offset As Integer) As Boolean Implements IKsBinSerial.FromBytes
      Try
        FromBytes = True
        ' The stream window starts at Offset and spans the Int32 prefix value plus 4 bytes for the
        ' prefix itself. Setting Position to 0 places the reader at Offset within Buffer.
        Dim mStream As New IO.MemoryStream(Buffer, Offset, BitConverter.ToInt32(Buffer, Offset) + 4)
        mStream.Position = 0
        FromBytes = FromBytes(CType(mStream, System.IO.Stream))
      Catch ex As Exception
        Return False
      End Try
    End Function

    Public Function FromBytes(ByRef Stream As System.IO.Stream) As Boolean Implements IKsBinSerial.FromBytes

      Try
        Dim rd As New BinaryReader(Stream)

        ' The prefix is read only to advance past it; its value is not checked against the bytes
        ' that follow.
        Dim xlen As Int64 = rd.ReadInt32
        Dim spos As Long = Stream.Position
        Dim bint As Integer = rd.ReadInt32
        Dim xver As Integer = 0

        If bint <> cBinSerType Then Return False

        With rd
          ' Field order here must mirror GetBytes(Stream) exactly: three Int32 values, three flag
          ' bytes, eight strings, then the data object.
          _ErrNr = .ReadInt32
          _DlgStyle = CType(.ReadInt32, MsgBoxStyle)
          ' Any nonzero byte reads as True, which covers the 255 that CByte(True) produces in
          ' GetBytes.
          _ShowDlg = Not (.ReadByte = 0)
          _IsError = Not (.ReadByte = 0)
          _DataComplete = Not (.ReadByte = 0)
          _ErrType = _TxtHdl.ReadStringUTF8(.BaseStream)
          _Msg = _TxtHdl.ReadStringUTF8(.BaseStream)
          _Src = _TxtHdl.ReadStringUTF8(.BaseStream)
          _Title = _TxtHdl.ReadStringUTF8(.BaseStream)
          _CmdID = _TxtHdl.ReadStringUTF8(.BaseStream)
          _ServerSW = _TxtHdl.ReadStringUTF8(.BaseStream)
          _ServerOS = _TxtHdl.ReadStringUTF8(.BaseStream)
          _ServerVs = _TxtHdl.ReadStringUTF8(.BaseStream)

          _DataObj = New KsBinObject()
          ' The overall result is the data object's own parse result, so a response whose fixed
          ' fields read correctly can still report False.
          Return _DataObj.FromBytes(.BaseStream)
        End With

      Catch ex As Exception
        Return False
      End Try
    End Function

    Public Function GetBytes() As Byte() Implements IKsBinSerial.GetBytes

      Try

        ' Partial output from a failed write is discarded; callers receive an empty array instead
        ' of a truncated record.
        Dim tStream As New System.IO.MemoryStream

        If (GetBytes(CType(tStream, System.IO.Stream))) Then
          GetBytes = tStream.ToArray
        Else
          GetBytes = New Byte() {}
        End If

        tStream.Dispose()

      Catch ex As Exception
        Return New Byte() {}
      End Try
    End Function

    Public Function GetBytes(ByRef Stream As System.IO.Stream) As Boolean Implements IKsBinSerial.GetBytes

      Try
        GetBytes = True
        Dim stWr As New IO.BinaryWriter(Stream)
        ' GetTotalLen runs before anything is written and creates _DataObj when it is Nothing,
        ' which is why the _DataObj.GetBytes call below cannot hit a null object.
        Dim xlen As Integer = GetTotalLen()

        With stWr
          .Write(xlen)
          .Write(cBinSerType)
          .Write(_ErrNr)
          .Write(CType(_DlgStyle, Integer))
          ' VB converts True to byte 255 and False to 0; FromBytes only tests for zero.
          .Write(CByte(_ShowDlg))
          .Write(CByte(_IsError))
          .Write(CByte(_DataComplete))

          Dim hasErr As Boolean = False

          ' Each string write is attempted even after an earlier failure. The flag only records
          ' whether any of them failed, so the stream may hold a partial record when False is
          ' returned.
          hasErr = hasErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _ErrType)
          hasErr = hasErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _Msg)
          hasErr = hasErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _Src)
          hasErr = hasErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _Title)
          hasErr = hasErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _CmdID)
          hasErr = hasErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _ServerSW)
          hasErr = hasErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _ServerOS)
          hasErr = hasErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _ServerVs)
          hasErr = hasErr Or Not _DataObj.GetBytes(.BaseStream)
          Return Not hasErr
        End With

      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Counts the body after the length prefix: a fixed 11, plus each string's encoded size as the
    ''' helper reports it, plus the data object's total length and 4 more. Any exception yields 0.
    ''' </summary>
    Public Function GetPayLoadLen() As Integer Implements IKsBinSerial.GetPayLoadLen
      Try

        Dim pLen As Integer = 0
        pLen = 11

        With _TxtHdl
          pLen += .GetSizeUTF8(_ErrType) + .GetSizeUTF8(_Msg) + .GetSizeUTF8(_Src) _
            + .GetSizeUTF8(_Title) + .GetSizeUTF8(_CmdID) + .GetSizeUTF8(_ServerSW) _
            + .GetSizeUTF8(_ServerOS) + .GetSizeUTF8(_ServerVs)
        End With

        ' Reading the size also creates an empty data object if none exists, so this call changes
        ' state and makes later serialisation always write a data section.
        If (_DataObj Is Nothing) Then _DataObj = New KsBinObject
        pLen += _DataObj.GetTotalLen + 4

        Return pLen
      Catch ex As Exception
        Return 0
      End Try

    End Function

    ''' <summary>
    ''' Adds 4 for the Int32 length prefix; GetBytes(Stream) writes this value as that prefix.
    ''' </summary>
    Public Function GetTotalLen() As Integer Implements IKsBinSerial.GetTotalLen
      Return GetPayLoadLen() + 4
    End Function
#End Region


  End Class


End Namespace
