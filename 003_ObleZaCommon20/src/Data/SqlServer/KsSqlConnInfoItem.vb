' Holds one record of descriptive and timing data for a SQL Server connection: a program name, an
' instance ID, a context and a connection name, start and last-access times, three durations, and
' in-use, connected and disposed flags. The record converts to and from JSON through KsJsnObject
' and KsJsnObjHandler, using the key constants below. It also converts to and from a
' length-prefixed binary record through BinaryReader/BinaryWriter and a shared UTF-8 helper.
' ToString renders a fixed-width table row or its header for listings. The field order in GetBytes
' and FromBytes must stay identical, and GetPayLoadLen must agree with what GetBytes writes.
Imports System.IO
Imports ObleZa.Common.Json
Imports ObleZa.Common20.BinData

Namespace Data.SqlServer

Public Class KsSqlConnInfoItem
    Implements IKsJsnItem, IKsBinSerial

    ' ######################################################################################
    Private Const cBinSerType = -2147483136
    ''' <summary>
    ''' JSON key names used by both SetItemDataFromJsnObj and SetJsnObjFromItemData; changing one
    ''' makes JSON written earlier load without that field.
    ''' </summary>
    Private Const cNmeProgName = "ProgName"
    Private Const cNmeStartTime = "StartTime"
    Private Const cNmeLastCnnStart = "LastCnnStart"
    Private Const cNmeDuration = "Duration"
    Private Const cNmeCnnDurLast = "CnnDurLast"
    Private Const cNmeCnnDurTotal = "CnnDurTotal"
    Private Const cNmeLastAccess = "LastAccess"
    Private Const cNmeInstanceID = "InstanceID"
    Private Const cNmeContext = "Context"
    Private Const cNmeConnectionName = "ConnectionName"
    Private Const cNmeInUse = "InUse"
    Private Const cNmeIsConn = "IsConn"
    Private Const cNmeIsDisp = "IsDisp"

    ' ######################################################################################
    Private _ProgName As String = String.Empty
    ''' <summary>
    ''' StartTime, ConnStart and the three durations start at their type defaults until set or
    ''' loaded.
    ''' </summary>
    Private _StartTime As DateTime
    Private _LastCnnStart As DateTime
    Private _Duration As TimeSpan
    Private _CnnDurLast As TimeSpan
    Private _CnnDurTotal As TimeSpan
    ''' <summary>
    ''' Starts as the UTC creation time of the instance, so a fresh record already has a LastAccess
    ''' value.
    ''' </summary>
    Private _LastAccess As DateTime = DateTime.UtcNow
    Private _InstanceID As String = String.Empty
    Private _Context As String = String.Empty
    Private _ConnectionName As String = String.Empty
    Private _InUse As Boolean = False
    Private _IsConn As Boolean = False
    Private _IsDisp As Boolean = False

    ''' <summary>
    ''' One UTF-8 helper per instance, used for writing, reading and sizing the four string fields
    ''' so the three operations agree.
    ''' </summary>
    Private _TxtHdl As New KsBinConvertHelper

    ' ######################################################################################
    Public Property Context() As String
        Get
            Return (_Context)
        End Get
        Set(ByVal value As String)
            ' Prefixing String.Empty turns Nothing into an empty string before Trim, so the setter
            ' never stores Nothing; the same pattern is used by the other string setters.
            _Context = (String.Empty & value).Trim
        End Set
    End Property

    Public Property StartTime() As DateTime
        Get
            Return (_StartTime)
        End Get
        Set(ByVal value As DateTime)
            _StartTime = value
        End Set
    End Property

    Public Property Duration() As TimeSpan
        Get
            Return (_Duration)
        End Get
        Set(ByVal value As TimeSpan)
            _Duration = value
        End Set
    End Property

    Public Property ConnStart() As DateTime
        Get
            Return (_LastCnnStart)
        End Get
        Set(ByVal value As DateTime)
            _LastCnnStart = value
        End Set
    End Property

    Public Property ConnDurationActual() As TimeSpan
        Get
            Return (_CnnDurLast)
        End Get
        Set(ByVal value As TimeSpan)
            _CnnDurLast = value
        End Set
    End Property

    Public Property ConnDurationTotal() As TimeSpan
        Get
            Return (_CnnDurTotal)
        End Get
        Set(ByVal value As TimeSpan)
            _CnnDurTotal = value
        End Set
    End Property

    Public Property LastAccess() As DateTime
        Get
            Return (_LastAccess)
        End Get
        Set(ByVal value As DateTime)
            ' Values that are not Utc are converted with ToUniversalTime, which treats Unspecified
            ' as local time, so the field holds UTC whenever it is set through this property.
            If value.Kind = DateTimeKind.Utc Then
                _LastAccess = value
            Else
                _LastAccess = value.ToUniversalTime()
            End If
        End Set
    End Property

    Public Property ProgramName() As String
        Get
            Return (_ProgName)
        End Get
        Set(ByVal value As String)
            _ProgName = (String.Empty & value).Trim()
        End Set
    End Property

    Public Property ConnectionName() As String
        Get
            Return (_ConnectionName)
        End Get
        Set(ByVal value As String)
            _ConnectionName = (String.Empty & value).Trim()
        End Set
    End Property

    Public Property InstanceID() As String
        Get
            Return (_InstanceID)
        End Get
        Set(ByVal value As String)
            _InstanceID = (String.Empty & value).Trim()
        End Set
    End Property

    Public Property InUse() As Boolean
        Get
            Return (_InUse)
        End Get
        Set(ByVal value As Boolean)
            _InUse = value
        End Set
    End Property

    Public Property IsConnected() As Boolean
        Get
            Return (_IsConn)
        End Get
        Set(ByVal value As Boolean)
            _IsConn = value
        End Set
    End Property

    Public Property IsDispose() As Boolean
        Get
            Return (_IsDisp)
        End Get
        Set(ByVal value As Boolean)
            _IsDisp = value
        End Set
    End Property

    ' ######################################################################################
    Public Overrides Function ToString() As String
        ' An empty result only comes from the exception path of the overload, in which case the
        ' default type name is returned instead.
        Dim txt As String = ToString(False)

        If String.IsNullOrEmpty(txt) Then Return (MyBase.ToString)
        Return (txt)
    End Function

    ''' <summary>
    ''' Header and row use the same column widths, so printing ToString(True) followed by
    ''' ToString(False) for each item lines up. PadRight does not truncate, so an ID or name longer
    ''' than 40 characters pushes later columns right.
    ''' </summary>
    Public Overloads Function ToString(GetHeader As Boolean) As String
        Try
            Dim txt As String = String.Empty
            If GetHeader Then
                txt = " " & "ID".PadRight(40) & " | " _
        & "Start".PadRight(25) & " | " _
        & "Last Access".PadRight(25) & " | " _
        & "tot. accessdur.".PadLeft(20) & " | " _
        & "last accessdur.".PadLeft(20) & " | " _
        & "IsCnn" & " | " _
        & "IsDsp" & " | " _
        & "Name".PadRight(40) & vbCrLf _
        & " " & "-".PadRight(40, "-"c) & "-+-" _
        & "-".PadRight(25, "-"c) & "-+-" _
        & "-".PadRight(25, "-"c) & "-+-" _
        & "-".PadLeft(20, "-"c) & "-+-" _
        & "-".PadLeft(20, "-"c) & "-+" _
        & "-------" & "+" _
        & "-------" & "+-" _
        & "".PadRight(40, "-"c)
            Else
                ' The row shows InstanceID, the two timestamps, the total and last connection
                ' durations, the two flags and ConnectionName. ProgramName, Context, InUse,
                ' ConnStart and Duration are not shown.
                txt = " " & _InstanceID.PadRight(40) & " | " _
        & _StartTime.ToString("dd/MM/yy HH:mm:ss.fff").PadRight(25) & " | " _
        & _LastAccess.ToString("dd/MM/yy HH:mm:ss.fff").PadRight(25) & " | " _
        & _CnnDurTotal.TotalSeconds.ToString("#,##0.00").PadLeft(20) & " | " _
        & _CnnDurLast.TotalSeconds.ToString("#,##0.00").PadLeft(20) & " |   " _
        & KsStdHelper.BoolToString(_IsConn) & "   |   " _
        & KsStdHelper.BoolToString(_IsDisp) & "   | " _
        & _ConnectionName.PadRight(40)
            End If
            Return (txt)
        Catch ex As Exception
            ' Any formatting exception yields an empty string rather than propagating.
            Return (String.Empty)
        End Try
    End Function

    ' ######################################################################################
    Public Function FromJsonText(JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText
        Try
            Dim JsnObj As New KsJsnObject()

            ' Parses into a fresh KsJsnObject, then copies its values into this instance. A parse
            ' failure returns False and leaves the fields untouched.
            If JsnObj.FromJson(JsnText) Then
                Return (SetItemDataFromJsnObj(JsnObj))
            Else
                Return (False)
            End If

        Catch ex As Exception
            Return (False)
        End Try
    End Function

    Public Function SetItemDataFromJsnObj(JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
        Try
            Dim lRet As Boolean = True
            Dim Txt2Ret As String = String.Empty

            ' The implicit conversion requires the argument to be a KsJsnObject; any other
            ' IKsJsnConvert throws and the method returns False.
            Dim JsnObjSel As KsJsnObject = JsnObj
            Dim JsnHdl As New KsJsnObjHandler

            Dim True4Chk As New KsBoolFlag(True)
            True4Chk.TriggerTrue = False
            ' One variable is reused for all three duration reads; each TimeSpan is built from
            ' whatever it holds right after its own read call.
            Dim i64v As Int64 = 0

            With JsnHdl
                ' Values go straight into the backing fields, bypassing the property setters, so
                ' strings are not trimmed and LastAccess is not converted to UTC on load. All
                ' thirteen keys are attempted even if an earlier one fails.
                True4Chk.BoolVal = .GetValOfObjString(JsnObjSel, cNmeProgName, _ProgName)
                True4Chk.BoolVal = .GetValOfObjDate(JsnObjSel, cNmeStartTime, String.Empty, _StartTime)
                True4Chk.BoolVal = .GetValOfObjDate(JsnObjSel, cNmeLastCnnStart, String.Empty, _LastCnnStart)
                True4Chk.BoolVal = .GetValOfObjInt64(JsnObjSel, cNmeDuration, i64v)
                ' Durations are stored in JSON as Int64 tick counts, e.g. 1.5 seconds is 15000000
                ' ticks.
                _Duration = TimeSpan.FromTicks(i64v)
                True4Chk.BoolVal = .GetValOfObjInt64(JsnObjSel, cNmeCnnDurLast, i64v)
                _CnnDurLast = TimeSpan.FromTicks(i64v)
                True4Chk.BoolVal = .GetValOfObjInt64(JsnObjSel, cNmeCnnDurTotal, i64v)
                _CnnDurTotal = TimeSpan.FromTicks(i64v)
                True4Chk.BoolVal = .GetValOfObjDate(JsnObjSel, cNmeLastAccess, String.Empty, _LastAccess)
                True4Chk.BoolVal = .GetValOfObjString(JsnObjSel, cNmeInstanceID, _InstanceID)
                True4Chk.BoolVal = .GetValOfObjString(JsnObjSel, cNmeContext, _Context)
                True4Chk.BoolVal = .GetValOfObjString(JsnObjSel, cNmeConnectionName, _ConnectionName)
                True4Chk.BoolVal = .GetValOfObjBool(JsnObjSel, cNmeInUse, _InUse)
                True4Chk.BoolVal = .GetValOfObjBool(JsnObjSel, cNmeIsConn, _IsConn)
                True4Chk.BoolVal = .GetValOfObjBool(JsnObjSel, cNmeIsDisp, _IsDisp)
            End With

            ' The result is whatever True4Chk reports after all thirteen assignments. Fields
            ' already assigned stay changed when the result is False.
            Return (True4Chk.BoolVal)

        Catch ex As Exception
            Return (False)
        End Try
    End Function

    Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
        Try
            Dim lRet As Boolean = True
            Dim Txt2Ret As String = String.Empty

            ' A new object is always built, so any content of the object passed in is discarded
            ' rather than updated.
            Dim JsnObjSel As New KsJsnObject
            Dim JsnHdl As New KsJsnObjHandler

            Dim True4Chk As New KsBoolFlag(True)
            True4Chk.TriggerTrue = False

            With JsnHdl
                True4Chk.BoolVal = .SetValOfObjString(JsnObjSel, cNmeProgName, _ProgName)
                True4Chk.BoolVal = .SetValOfObjDate(JsnObjSel, cNmeStartTime, String.Empty, _StartTime)
                True4Chk.BoolVal = .SetValOfObjDate(JsnObjSel, cNmeLastCnnStart, String.Empty, _LastCnnStart)
                True4Chk.BoolVal = .SetValOfObjInt64(JsnObjSel, cNmeDuration, _Duration.Ticks)
                True4Chk.BoolVal = .SetValOfObjInt64(JsnObjSel, cNmeCnnDurLast, _CnnDurLast.Ticks)
                True4Chk.BoolVal = .SetValOfObjInt64(JsnObjSel, cNmeCnnDurTotal, _CnnDurTotal.Ticks)
                True4Chk.BoolVal = .SetValOfObjDate(JsnObjSel, cNmeLastAccess, String.Empty, _LastAccess)
                True4Chk.BoolVal = .SetValOfObjString(JsnObjSel, cNmeInstanceID, _InstanceID)
                True4Chk.BoolVal = .SetValOfObjString(JsnObjSel, cNmeContext, _Context)
                True4Chk.BoolVal = .SetValOfObjString(JsnObjSel, cNmeConnectionName, _ConnectionName)
                True4Chk.BoolVal = .SetValOfObjBool(JsnObjSel, cNmeInUse, _InUse)
                True4Chk.BoolVal = .SetValOfObjBool(JsnObjSel, cNmeIsConn, _IsConn)
                True4Chk.BoolVal = .SetValOfObjBool(JsnObjSel, cNmeIsDisp, _IsDisp)
            End With

            ' The caller's reference is replaced only on success; on failure it becomes Nothing,
            ' so callers must test the return value before using it.
            If True4Chk.BoolVal Then
                JsnObj = JsnObjSel
            Else
                JsnObj = Nothing
            End If

            Return (True4Chk.BoolVal)

        Catch ex As Exception
            Return (False)
        End Try
    End Function

    Public Function ToJsonText(ByRef JsnText As String, WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
        Try
            Dim JsnObj As IKsJsnConvert = Nothing
            ' Passes Nothing in and relies on SetJsnObjFromItemData to supply the object, then
            ' serializes it with or without indentation.
            If SetJsnObjFromItemData(JsnObj) Then
                Return (JsnObj.ToJson(JsnText, WithFormat))
            Else
                Return (False)
            End If

        Catch ex As Exception
            ' Clears the out text on exception. The non-exception False path leaves JsnText as the
            ' caller passed it.
            JsnText = String.Empty
            Return (False)
        End Try
    End Function

    ' ######################################################################################
    Public Function FromBytes(ByRef Buffer As Byte(), Offset As Integer) As Boolean Implements IKsBinSerial.FromBytes
        Try
            Dim lRet As Boolean = True
            ' The stored prefix counts the bytes after itself, so 4 is added to take the prefix
            ' too. E.g. a prefix of 70 gives a 74-byte window starting at Offset.
            Dim PldLen As Integer = BitConverter.ToInt32(Buffer, Offset) + 4

            ' The MemoryStream covers only that window, so position 0 is the prefix and reads
            ' cannot run past the record into the rest of the buffer.
            Dim strm As New IO.MemoryStream(Buffer, Offset, PldLen)
            strm.Position = 0

            lRet = FromBytes(CType(strm, IO.Stream))
            Return (lRet)

        Catch ex As Exception
            Return (False)
        End Try
    End Function

    Public Function FromBytes(ByRef Stream As System.IO.Stream) As Boolean Implements IKsBinSerial.FromBytes
        Try
            Dim lRet As Boolean = True
            Dim reader As New IO.BinaryReader(Stream)
            ' The stream overload expects the stream to be positioned at the length prefix, which
            ' it reads and steps over before the tag.
            Dim PldLen As Long = reader.ReadInt32()
            Dim MyPos As Long = Stream.Position
            Dim BinType As Integer = reader.ReadInt32()

            ' A mismatched tag returns False before any field is touched.
            If Not (BinType = cBinSerType) Then
                lRet = False
                Return (lRet)
            End If

            Dim lVal As Integer = 0

            With reader
                ' Strings, dates, durations and flags are read in exactly the order GetBytes
                ' writes them; reordering either side corrupts every later field.
                _ProgName = _TxtHdl.ReadStringUTF8(.BaseStream)
                ' FromBinary restores both ticks and DateTimeKind as stored by ToBinary.
                _StartTime = DateTime.FromBinary(.ReadInt64())
                _LastCnnStart = DateTime.FromBinary(.ReadInt64())
                _Duration = TimeSpan.FromTicks(.ReadInt64())
                _CnnDurLast = TimeSpan.FromTicks(.ReadInt64())
                _CnnDurTotal = TimeSpan.FromTicks(.ReadInt64())
                _LastAccess = DateTime.FromBinary(.ReadInt64())
                _InstanceID = _TxtHdl.ReadStringUTF8(.BaseStream)
                _Context = _TxtHdl.ReadStringUTF8(.BaseStream)
                _ConnectionName = _TxtHdl.ReadStringUTF8(.BaseStream)
                ' Any nonzero byte reads as True, matching the 255/0 bytes GetBytes writes.
                _InUse = Not (.ReadByte() = 0)
                _IsConn = Not (.ReadByte() = 0)
                _IsDisp = Not (.ReadByte() = 0)
            End With

            Return (lRet)

        Catch ex As Exception
            ' An exception mid-read, e.g. a truncated stream, returns False with the fields read
            ' so far already overwritten.
            Return (False)
        End Try
    End Function

    ' ######################################################################################
    Public Function GetBytes() As Byte() Implements IKsBinSerial.GetBytes
        Try
            Dim MS As New IO.MemoryStream()

            ' On failure an empty array is returned rather than Nothing, so callers can check
            ' Length.
            If GetBytes(CType(MS, IO.Stream)) Then
                Dim arr2ret() As Byte = MS.ToArray()
                MS.Dispose()
                Return (arr2ret)
            Else
                MS.Dispose()
                Return (New Byte() {})
            End If

        Catch ex As Exception
            Return (New Byte() {})
        End Try
    End Function

    Public Function GetBytes(ByRef Stream As System.IO.Stream) As Boolean Implements IKsBinSerial.GetBytes
        Try
            Dim lRet As Boolean = True
            Dim writer As New IO.BinaryWriter(Stream)
            ' The prefix written is GetTotalLen, i.e. the fixed 51 plus string sizes plus 4, which
            ' equals the bytes that follow it: 4 for the tag, 48 for six Int64 values, 3 flag
            ' bytes and the strings.
            Dim PldLen As Int32 = GetTotalLen()

            With writer
                .Write(PldLen)
                .Write(cBinSerType)

                Dim HasErr As Boolean = False

                ' Write failures from the string helper are collected, but writing continues, so a
                ' False result can still leave a full-length record in the stream.
                HasErr = HasErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _ProgName)
                .Write(_StartTime.ToBinary())
                .Write(_LastCnnStart.ToBinary())
                .Write(_Duration.Ticks())
                .Write(_CnnDurLast.Ticks())
                .Write(_CnnDurTotal.Ticks())
                .Write(_LastAccess.ToBinary())
                HasErr = HasErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _InstanceID)
                HasErr = HasErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _Context)
                HasErr = HasErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _ConnectionName)
                ' In Visual Basic CByte(True) is 255 and CByte(False) is 0, so each flag takes
                ' exactly one byte.
                .Write(CByte(_InUse))
                .Write(CByte(_IsConn))
                .Write(CByte(_IsDisp))

                ' The writer is not disposed, so the caller's stream stays open for further writes
                ' or ToArray.
                Return (Not HasErr)
            End With

        Catch ex As Exception
            Return (False)
        End Try
    End Function

    ' ######################################################################################
    Public Function GetPayLoadLen() As Integer Implements IKsBinSerial.GetPayLoadLen
        Try
            Dim iret As Integer = 0

            ' 51 covers the fixed-size fields excluding the type tag: six Int64 values (48 bytes)
            ' plus three flag bytes. The string sizes come from the same helper that writes them.
            iret = 51

            With _TxtHdl
                iret += (.GetSizeUTF8(_ProgName) _
                                + .GetSizeUTF8(_InstanceID) _
                                + .GetSizeUTF8(_Context) _
                                + .GetSizeUTF8(_ConnectionName))
            End With

            Return (iret)

        Catch ex As Exception
            Return (0)
        End Try
    End Function

    Public Function GetTotalLen() As Integer Implements IKsBinSerial.GetTotalLen
        ' Adds 4 bytes to the payload length. This result is what GetBytes writes as the length
        ' prefix, so the two must change together.
        Return (GetPayLoadLen() + 4)
    End Function

End Class

End Namespace
