' Holds one named set of connection pool figures (total, connected, in use, disposing) and moves
' it between three forms: a fixed-width text row for tables, a JSON object through the Ks JSON
' handler, and a length-prefixed binary record. The JSON and binary readers write straight into
' the backing fields, so the trimming and clamping done by the property setters applies only to
' values set through the properties. The binary writer and reader must keep the same field order.
' GetTotalLen must agree with what GetBytes writes, because FromBytes(Buffer, Offset) uses the
' leading length to cut the record out of a larger buffer.
Option Explicit On
Option Strict On
Option Infer Off

Imports System
Imports ObleZa.Common.Json
Imports ObleZa.Common20.BinData
Imports System.IO
Imports System.Text

Namespace Data.DB
Public Class KsDbConnPoolCounter
    Implements IKsJsnItem
    Implements IKsBinSerial
    ''' <summary>
    ''' Type tag written right after the length prefix; FromBytes rejects any record whose tag
    ''' differs.
    ''' </summary>
    Private Const cBinSerType As Integer = &H80000100

    Private Const cNmeName As String = "Name"
    Private Const cNmeTotal As String = "Total"
    Private Const cNmeConnect As String = "Connect"
    Private Const cNmeInUse As String = "InUse"
    Private Const cNmeDisp As String = "Dispose"


    Private _Name As String = String.Empty
    Private _Total As Integer = 0
    Private _Connect As Integer = 0
    Private _InUse As Integer = 0
    Private _Disp As Integer = 0

    ''' <summary>
    ''' Shared helper that writes, reads and sizes the UTF-8 name in the binary form.
    ''' </summary>
    Private _TxtHdl As New KsBinConvertHelper
    Public Sub New(ByVal xName As String)
        Name = xName
    End Sub
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into an empty string before trimming,
            ' so this setter never stores Nothing.
            _Name = (String.Empty & value).Trim
        End Set
    End Property
    Public Property Total() As Integer
        Get
            Return _Total
        End Get
        Set(ByVal value As Integer)
            ' Negative counts are stored as 0; the other three count setters do the same.
            If (value < 0) Then value = 0
            _Total = value
        End Set
    End Property
    Public Property Connected() As Integer
        Get
            Return _Connect
        End Get
        Set(ByVal value As Integer)
            If (value < 0) Then value = 0
            _Connect = value
        End Set
    End Property
    Public Property InUse() As Integer
        Get
            Return _InUse
        End Get
        Set(ByVal value As Integer)
            If (value < 0) Then value = 0
            _InUse = value
        End Set
    End Property
    Public Property Disposing() As Integer
        Get
            Return _Disp
        End Get
        Set(ByVal value As Integer)
            If (value < 0) Then value = 0
            _Disp = value
        End Set
    End Property
    Public Overrides Function ToString() As String
        ' Uses the data row, falling back to the base type name only when ToString(False) came
        ' back empty, which happens when it caught an exception.
        Dim b2 As String = Me.ToString(False)
        If (String.IsNullOrEmpty(b2)) Then Return MyBase.ToString()
        Return b2
    End Function
    Public Overloads Function ToString(ByVal GetHeader As Boolean) As String
        Try
            Dim b As String = String.Empty
            ' Header mode returns two lines, the column titles and a dash rule; each rule piece is
            ' one dash plus a padded run and each -+- matches a | separator, so every segment is
            ' as wide as the text above it.
            If (GetHeader) Then
                b &= " " & cNmeName.PadRight(40) _
                   & " | " & cNmeTotal.PadLeft(15) _
                   & " | " & "Connected".PadLeft(15) _
                   & " | " & "Using".PadLeft(15) _
                   & " | " & "Disposing".PadLeft(15) _
                   & ControlChars.CrLf & "-" & "-".PadRight(40, "-"c) _
                   & "-+-" & "-".PadLeft(15, "-"c) _
                   & "-+-" & "-".PadLeft(15, "-"c) _
                   & "-+-" & "-".PadLeft(15, "-"c) _
                   & "-+-" & "-".PadLeft(15, "-"c)

            Else
                Dim nme As String = _Name
                ' Empty names show as ./. so the name column is never blank; counts use #,##0, so
                ' in an English culture 12345 prints as 12,345 right-aligned in 15 characters, and
                ' names longer than 40 characters are not cut and push later columns right.
                If (String.IsNullOrEmpty(nme)) Then nme = "./."
                b &= " " & nme.PadRight(40) _
                   & " | " & _Total.ToString("#,##0").PadLeft(15) _
                   & " | " & _Connect.ToString("#,##0").PadLeft(15) _
                   & " | " & _InUse.ToString("#,##0").PadLeft(15) _
                   & " | " & _Disp.ToString("#,##0").PadLeft(15)

            End If
            Return b
        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Parses the text into a KsJsnObject and only then copies its values into this item, so a
    ''' parse failure leaves the fields untouched; any exception yields False.
    ''' </summary>
    Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText
        Try
            Dim jClcObj As New KsJsnObject
            If (jClcObj.FromJson(JsnText)) Then
                Return Me.SetItemDataFromJsnObj(jClcObj)
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function SetItemDataFromJsnObj(ByVal JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
        Try
            Dim Rslt As Boolean = True
            Dim ErrMsg As String = String.Empty
            ' A KsJsnConvert of some other type makes this cast throw, which the Catch returns as
            ' False.
            Dim xJson As KsJsnObject = CType(JsnObj, KsJsnObject)
            Dim ObjHdl As New KsJsnObjHandler
            Dim xRslt As KsBoolFlag = New KsBoolFlag(True)
            xRslt.TriggerTrue = False
            ' Reads the same five keys that SetJsnObjFromItemData writes, so the two methods
            ' round-trip; each value goes straight into a backing field.
            With (ObjHdl)
                xRslt.BoolVal = .GetValOfObjString(xJson, cNmeName, _Name)
                xRslt.BoolVal = .GetValOfObjInt32(xJson, cNmeTotal, _Total)
                xRslt.BoolVal = .GetValOfObjInt32(xJson, cNmeConnect, _Connect)
                xRslt.BoolVal = .GetValOfObjInt32(xJson, cNmeInUse, _InUse)
                xRslt.BoolVal = .GetValOfObjInt32(xJson, cNmeDisp, _Disp)

            End With
            Return xRslt.BoolVal

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds a fresh object instead of filling the caller's and hands it back through the ByRef
    ''' argument only when the flag ends true; otherwise the argument is set to Nothing.
    ''' </summary>
    Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
        Try
            Dim Rslt As Boolean = True
            Dim ErrMsg As String = String.Empty
            Dim xJson As New KsJsnObject
            Dim ObjHdl As New KsJsnObjHandler
            Dim xRslt As KsBoolFlag = New KsBoolFlag(True)
            xRslt.TriggerTrue = False
            With (ObjHdl)
                xRslt.BoolVal = .SetValOfObjString(xJson, cNmeName, _Name)
                xRslt.BoolVal = .SetValOfObjInt32(xJson, cNmeTotal, _Total)
                xRslt.BoolVal = .SetValOfObjInt32(xJson, cNmeConnect, _Connect)
                xRslt.BoolVal = .SetValOfObjInt32(xJson, cNmeInUse, _InUse)
                xRslt.BoolVal = .SetValOfObjInt32(xJson, cNmeDisp, _Disp)

            End With
            If (xRslt.BoolVal) Then
                JsnObj = xJson
            Else
                JsnObj = Nothing
            End If
            Return xRslt.BoolVal
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' When building the JSON object fails, JsnText is left as the caller passed it; only an
    ''' exception clears it.
    ''' </summary>
    Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
        Try
            Dim JsnObj As IKsJsnConvert = Nothing
            If (Me.SetJsnObjFromItemData(JsnObj)) Then
                Return JsnObj.ToJson(JsnText, WithFormat)

            End If
            Return False
        Catch ex As Exception
            JsnText = String.Empty
            Return False
        End Try

    End Function

    Public Function FromBytes(ByRef Buffer() As Byte, ByVal Offset As Integer) As Boolean Implements IKsBinSerial.FromBytes
        Try
            Dim Rslt As Boolean = True
            ' The first Int32 counts the bytes after itself, so adding 4 covers the whole record;
            ' a prefix of 30 at Offset gives a 34-byte window starting at Offset, which the stream
            ' reader sees from position 0, and a buffer too short for it throws and yields False.
            Dim L2Copy As Integer = BitConverter.ToInt32(Buffer, Offset) + 4
            Dim ms As New MemoryStream(Buffer, Offset, L2Copy)
            ms.Position = 0
            Dim mStream As Stream = ms
            Rslt = Me.FromBytes(mStream)
            Return Rslt
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads the layout GetBytes(Stream) writes: Int32 length, Int32 type tag, UTF-8 name, then
    ''' Total, Connected, InUse and Disposing as Int32, starting at the stream's current position.
    ''' </summary>
    Public Function FromBytes(ByRef Stream As Stream) As Boolean Implements IKsBinSerial.FromBytes
        Try
            Dim b As Boolean = True
            Dim binrd As New BinaryReader(Stream)
            Dim PayLoadLen As Long = binrd.ReadInt32
            Dim PayLoadStartPos As Long = Stream.Position
            Dim SerialType As Integer = binrd.ReadInt32
            ' A wrong tag returns False before any field changes, but a failure further on can
            ' leave the fields partly overwritten.
            If (SerialType <> cBinSerType) Then Return False
            Dim Indx As Integer = 0
            With (binrd)
                _Name = _TxtHdl.ReadStringUTF8(.BaseStream)
                ' Values go straight into the fields, so negative counts in the data are kept as
                ' read.
                _Total = .ReadInt32
                _Connect = .ReadInt32
                _InUse = .ReadInt32
                _Disp = .ReadInt32
            End With
            Return b
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes into a private memory stream and returns its bytes; on failure callers get an empty
    ''' array, not Nothing.
    ''' </summary>
    Public Function GetBytes() As Byte() Implements IKsBinSerial.GetBytes
        Try
            Dim ToRet As Byte()
            Dim MyStream As New MemoryStream
            Dim Strm As Stream = MyStream
            If (Me.GetBytes(Strm)) Then
                ToRet = MyStream.ToArray
            Else
                ToRet = New Byte() {}
            End If
            MyStream.Dispose()
            Return ToRet
        Catch ex As Exception
            Return New Byte() {}
        End Try

    End Function

    Public Function GetBytes(ByRef Stream As Stream) As Boolean Implements IKsBinSerial.GetBytes
        Try
            Dim Rslt As Boolean = True
            Dim binWrt As New BinaryWriter(Stream)
            ' The prefix is the length of the bytes that follow it, taken from GetTotalLen rather
            ' than measured, so GetPayLoadLen must match the name size the helper actually writes.
            Dim PayLoadLen As Integer = Me.GetTotalLen()
            With (binWrt)
                .Write(PayLoadLen)
                .Write(cBinSerType)

                Dim ErrCnt As Boolean = False
                ' Only the name write reports success; the four Int32 writes signal failure by
                ' throwing, which the Catch turns into False.
                ErrCnt = (ErrCnt Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _Name))
                .Write(_Total)
                .Write(_Connect)
                .Write(_InUse)
                .Write(_Disp)

                Rslt = Not ErrCnt
            End With
            Return Rslt
        Catch ex As Exception
            Return False
        End Try

    End Function


    Public Function GetPayLoadLen() As Integer Implements IKsBinSerial.GetPayLoadLen
        Try
            Dim RetVal As Integer = 0
            ' 16 bytes are the four Int32 counts and the name's size comes from the helper; a name
            ' sized 10 gives 26 here, GetTotalLen adds 4 to make the prefix 30, and the full
            ' record with its prefix is 34 bytes.
            RetVal = 16

            With (_TxtHdl)
                RetVal += .GetSizeUTF8(_Name) 'Str PayLoadLen
            End With

            Return RetVal
        Catch ex As Exception
            Return 0
        End Try

    End Function

    Public Function GetTotalLen() As Integer Implements IKsBinSerial.GetTotalLen
        ' The extra 4 is the type tag; the result excludes the 4-byte length prefix itself, which
        ' FromBytes(Buffer, Offset) adds back.
        Return GetPayLoadLen() + 4
    End Function
End Class
End Namespace
