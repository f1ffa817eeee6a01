' Holds one timed step of a process run and converts it to and from three forms. It stores begin
' and end timestamps, a process name, a description, a machine, a program, a result text and a
' numeric result code. The binary form writes a length prefix, a type tag, both timestamps, the
' code and five UTF-8 strings through KsBinConvertHelper; reading checks the tag and that the
' bytes consumed match the prefix. The text form is one "Name:value" line per field, optionally
' wrapped whole in base64. The JSON form goes through KsJsnObject and KsJsnObjHandler with the
' same labels; property setters normalize timestamps to UTC and trim strings, while the binary
' reader assigns fields directly.
Imports System.Text

Imports ObleZa.Common20.BinData
Imports ObleZa.Common20.Data
Imports ObleZa.Common.Json

Namespace Transport

#Region "   Classes / Constant Definitions"    '   =================================

#Region "       Class ... Transport/Handling"
    Public Class KsTrnspHandlingItem

#Region "           Class ... Constant / Name Definitions"

        Implements IKsBinSerial
        Implements IKsSerialString
        Implements IKsJsnConvert
        Implements IKsJsnItem

        ''' <summary>
        ''' The pattern is 4+2+2+2+2+2+7 = 21 digits, and the seven fraction digits keep full tick
        ''' precision, so text round trips keep sub-second ticks; the text and JSON forms both pass
        ''' it.
        ''' </summary>
        Private cFmtDate As String = "yyyyMMddHHmmssfffffff"
        ''' <summary>
        ''' Tag written right after the length prefix; FromBytes rejects any record whose tag
        ''' differs, before touching any field.
        ''' </summary>
        Private Const cBinSerType As Int32 = &H8000400
        ''' <summary>
        ''' Labels shared by the text and JSON forms; renaming one means existing data with the old
        ''' label is no longer read into that field.
        ''' </summary>
        Private Const cNmeBegin As String = "Begin"
        Private Const cNmeEnd As String = "End"
        Private Const cNmeProcess As String = "Process"
        Private Const cNmeDescrpt As String = "Descrpt"
        Private Const cNmeMachine As String = "Machine"
        Private Const cNmeProgram As String = "Program"
        Private Const cNmeResult As String = "Result"
        Private Const cNmeResCode As String = "ResCode"

#End Region

#Region "           Class ... Private Fields"

        ''' <summary>
        ''' Back the IKsJsnConvert Level and Intent properties, whose setters keep them at zero or
        ''' above.
        ''' </summary>
        Private _Level As Integer
        Private _Intent As Integer
        Private _Begin As DateTime
        Private _End As DateTime
        Private _Process As String = String.Empty
        Private _Descrpt As String = String.Empty
        Private _Machine As String = String.Empty
        Private _Program As String = String.Empty
        Private _Result As String = String.Empty
        Private _ResCode As Int32 = 0

#End Region

#Region "           Class ... Private Declarations"

        ''' <summary>
        ''' Used for the base64 wrapping of Description and of the whole text form.
        ''' </summary>
        Private _Enc As New UTF8Encoding
        Private _CI As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        ''' <summary>
        ''' String encode, decode and size methods of this helper must agree with each other for the
        ''' length check in FromBytes to pass.
        ''' </summary>
        Private _THlp As New KsBinConvertHelper

#End Region

#Region "           Class ... Constructor Overloads"

        Public Sub New()
        End Sub

        ''' <summary>
        ''' End is set equal to Begin, so a step made this way has zero duration until End is
        ''' assigned; every constructor assigns through the properties, so the UTC and trim rules
        ''' apply to its arguments.
        ''' </summary>
        Public Sub New(ByVal xBegin As DateTime, ByVal xProcess As String)
            Me.Begin = xBegin
            Me.End = xBegin
            Me.Process = xProcess
        End Sub

        Public Sub New(ByVal xBegin As DateTime, ByVal xEnd As DateTime, ByVal xProcess As String)
            Me.Begin = xBegin
            Me.End = xEnd
            Me.Process = xProcess
        End Sub

        Public Sub New(ByVal xBegin As DateTime, ByVal xEnd As DateTime, ByVal xProcess As String, ByVal xDescrpt As String)
            Me.Begin = xBegin
            Me.End = xEnd
            Me.Process = xProcess
            Me.Description = xDescrpt
        End Sub

        Public Sub New(ByVal xBegin As DateTime, ByVal xEnd As DateTime, ByVal xProcess As String, ByVal xDescrpt As String,
                       ByVal xResult As String)
            Me.Begin = xBegin
            Me.End = xEnd
            Me.Process = xProcess
            Me.Description = xDescrpt
            Me.Result = xResult
        End Sub

        ''' <summary>
        ''' Differs from the previous overload only by the type of the fifth argument: a String goes
        ''' to Result, an Int32 to ResultCode, e.g. New(b, e, "p", "d", 3) picks this one.
        ''' </summary>
        Public Sub New(ByVal xBegin As DateTime, ByVal xEnd As DateTime, ByVal xProcess As String, ByVal xDescrpt As String,
                       ByVal xRetCode As Int32)
            Me.Begin = xBegin
            Me.End = xEnd
            Me.Process = xProcess
            Me.Description = xDescrpt
            Me.ResultCode = xRetCode
        End Sub

        Public Sub New(ByVal xBegin As DateTime, ByVal xEnd As DateTime, ByVal xProcess As String, ByVal xDescrpt As String,
                       ByVal xResult As String, ByVal xRetCode As Int32)
            Me.Begin = xBegin
            Me.End = xEnd
            Me.Process = xProcess
            Me.Description = xDescrpt
            Me.Result = xResult
            Me.ResultCode = xRetCode
        End Sub

        Public Sub New(ByVal xBegin As DateTime, ByVal xEnd As DateTime, ByVal xProcess As String, ByVal xDescrpt As String,
                       ByVal xMachine As String, ByVal xProgram As String, ByVal xResult As String, ByVal xRetCode As Int32)
            Me.Begin = xBegin
            Me.End = xEnd
            Me.Process = xProcess
            Me.Description = xDescrpt
            Me.MachineName = xMachine
            Me.Program = xProgram
            Me.Result = xResult
            Me.ResultCode = xRetCode
        End Sub

#End Region

#Region "           Class ... Properties mapping from private declarations"

        Public Property Begin As DateTime
            Get
                Return Me._Begin
            End Get
            Set(ByVal value As DateTime)
                ' A Local value is converted, e.g. Local 10:00 at UTC+2 becomes 08:00 UTC. An
                ' Unspecified value is relabeled as UTC with unchanged ticks, so 10:00 stays
                ' 10:00. A Utc value passes unchanged, so anything set here is stored with Kind
                ' Utc.
                Select Case value.Kind
                    Case DateTimeKind.Local
                        value = value.ToUniversalTime()
                    Case DateTimeKind.Unspecified
                        value = New DateTime(value.Ticks, DateTimeKind.Utc)
                End Select
                Me._Begin = value
            End Set
        End Property

        Public Property [End] As DateTime
            Get
                Return Me._End
            End Get
            Set(ByVal value As DateTime)
                ' Same normalization as Begin, so Begin and End compare in the same time base.
                Select Case value.Kind
                    Case DateTimeKind.Local
                        value = value.ToUniversalTime()
                    Case DateTimeKind.Unspecified
                        value = New DateTime(value.Ticks, DateTimeKind.Utc)
                End Select
                Me._End = value
            End Set
        End Property

        Public Property Process As String
            Get
                Return Me._Process
            End Get
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into "" before Trim, so the string
                ' properties never hold Nothing; e.g. "  Load " becomes "Load".
                Me._Process = (String.Empty & value).Trim
            End Set
        End Property

        Public Property Description As String
            Get
                Return Me._Descrpt
            End Get
            Set(ByVal value As String)
                Me._Descrpt = (String.Empty & value).Trim
            End Set
        End Property

        Public Property MachineName As String
            Get
                Return Me._Machine
            End Get
            Set(ByVal value As String)
                Me._Machine = (String.Empty & value).Trim
            End Set
        End Property

        Public Property Program As String
            Get
                Return Me._Program
            End Get
            Set(ByVal value As String)
                Me._Program = (String.Empty & value).Trim
            End Set
        End Property

        Public Property Result As String
            Get
                Return Me._Result
            End Get
            Set(ByVal value As String)
                Me._Result = (String.Empty & value).Trim
            End Set
        End Property

        Public Property ResultCode As Int32
            Get
                Return Me._ResCode
            End Get
            Set(ByVal value As Int32)
                ' No normalization: any Int32, negatives included, is kept.
                Me._ResCode = value
            End Set
        End Property

#End Region

#Region "           Class ... Implement IKsBinSerial"

        Public Function FromBytes(ByRef Buffer() As Byte, ByVal Offset As Int32) As Boolean _
                   Implements IKsBinSerial.FromBytes

            Try
                Dim IsOk As Boolean = False

                ' The prefix counts the bytes after itself, so 4 is added to make the window cover
                ' the prefix too; e.g. prefix 54 at Offset 10 gives a 58-byte window over bytes 10
                ' to 67. A buffer shorter than that makes the constructor throw, and the method
                ' returns False.
                Dim xLen As Int32 = BitConverter.ToInt32(Buffer, Offset) + 4
                Dim xStream As New IO.MemoryStream(Buffer, Offset, xLen)

                ' Position 0 of this window is at Offset, so the stream overload begins by reading
                ' the prefix again.
                xStream.Position = 0
                IsOk = Me.FromBytes(CType(xStream, IO.Stream))

                Return IsOk

            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function FromBytes(ByRef Stream As IO.Stream) As Boolean _
                   Implements IKsBinSerial.FromBytes

            Try
                Dim IsOk As Boolean = False

                Dim tRead As New IO.BinaryReader(Stream)
                Dim xLen As Int32 = tRead.ReadInt32
                ' Reading Position on a stream that doesn't support it throws, which ends in False
                ' through the catch.
                Dim xPos As Int64 = Stream.Position
                Dim xSerType As Int32 = tRead.ReadInt32

                If xSerType <> cBinSerType Then
                    Return False
                End If

                With tRead
                    ' FromBinary restores the Kind that ToBinary encoded; fields are set directly,
                    ' bypassing the setters' UTC and trim rules, and the string order here must
                    ' stay Process, Descrpt, Program, Machine, Result as in GetBytes.
                    Me._Begin = DateTime.FromBinary(.ReadInt64)
                    Me._End = DateTime.FromBinary(.ReadInt64)
                    Me._ResCode = .ReadInt32

                    Me._Process = Me._THlp.ReadStringUTF8(.BaseStream)
                    Me._Descrpt = Me._THlp.ReadStringUTF8(.BaseStream)
                    Me._Program = Me._THlp.ReadStringUTF8(.BaseStream)
                    Me._Machine = Me._THlp.ReadStringUTF8(.BaseStream)
                    Me._Result = Me._THlp.ReadStringUTF8(.BaseStream)
                End With

                ' True only when the bytes consumed after the prefix equal the prefix value;
                ' fields already read stay assigned even when this is False.
                IsOk = (Stream.Position = xPos + xLen)

                Return IsOk

            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function GetBytes() As Byte() _
                   Implements IKsBinSerial.GetBytes

            Dim xBytes() As Byte

            Try
                Dim xStream As New IO.MemoryStream

                ' On failure or exception the caller gets an empty array, never Nothing.
                If Me.GetBytes(CType(xStream, IO.Stream)) Then
                    xBytes = xStream.ToArray
                Else
                    xBytes = New Byte() {}
                End If
                xStream.Dispose()
                Return xBytes

            Catch ex As Exception
                Return New Byte() {}
            End Try
        End Function

        Public Function GetBytes(ByRef Stream As System.IO.Stream) As Boolean _
                   Implements IKsBinSerial.GetBytes

            Try
                Dim IsOk As Boolean = True
                ' The writer isn't disposed, which would close the caller's stream; Flush pushes
                ' buffered bytes out before returning.
                Dim tWrite As New IO.BinaryWriter(Stream)
                Dim tBinHlp As New KsBinConvertHelper
                ' Computed before writing so the prefix can come first; its value equals the tag
                ' plus payload bytes written after it.
                Dim xLen As Int32 = Me.GetTotalLen

                With tWrite
                    .Write(xLen)
                    .Write(cBinSerType)
                    .Write(Me._Begin.ToBinary)
                    .Write(Me._End.ToBinary)
                    .Write(Me._ResCode)

                    .Write(Me._THlp.GetBytesUTF8(Me._Process))
                    .Write(Me._THlp.GetBytesUTF8(Me._Descrpt))
                    .Write(Me._THlp.GetBytesUTF8(Me._Program))
                    .Write(Me._THlp.GetBytesUTF8(Me._Machine))
                    .Write(Me._THlp.GetBytesUTF8(Me._Result))
                End With
                tWrite.Flush()

                Return IsOk

            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function GetPayLoadLen() As Int32 _
                   Implements IKsBinSerial.GetPayLoadLen

            Try
                Dim xPayLoad As Int32 = 0

                ' Two Int64 timestamps of 8 bytes each plus the Int32 code make 20; strings are
                ' summed in a different order than written, which doesn't change the total.
                xPayLoad += 20     ' Datetime x2, ResCode
                xPayLoad += Me._THlp.GetSizeUTF8(Me._Process)
                xPayLoad += Me._THlp.GetSizeUTF8(Me._Descrpt)
                xPayLoad += Me._THlp.GetSizeUTF8(Me._Machine)
                xPayLoad += Me._THlp.GetSizeUTF8(Me._Program)
                xPayLoad += Me._THlp.GetSizeUTF8(Me._Result)
                Return xPayLoad

            Catch ex As Exception
                Return 0
            End Try
        End Function

        Public Function GetTotalLen() As Int32 _
                   Implements IKsBinSerial.GetTotalLen

            ' The added 4 matches the Int32 type tag, so the result is the byte count following
            ' the length prefix and is the value written as that prefix; e.g. payload 50 gives 54,
            ' and the full record is 58 bytes.
            Return Me.GetPayLoadLen + 4
        End Function

#End Region

#Region "           Class ... Implement IKsSerialString"

        Public Function FromSerialString(ByVal SerialData As String) As Boolean _
                   Implements IKsSerialString.FromSerialString
            Return Me.FromSerialString(SerialData, False)
        End Function

        Public Function FromSerialString(ByVal SerialData As String, ByVal AsBase64 As Boolean) As Boolean _
                   Implements IKsSerialString.FromSerialString
            Try
                Dim IsOk As Boolean = True

                If AsBase64 Then
                    ' Invalid base64 throws here and returns False before any field changes.
                    SerialData = Me._Enc.GetString(Convert.FromBase64String(SerialData))
                End If

                Dim tRead As New IO.StringReader(SerialData)
                Dim xLine As String = Nothing

                ' Runs until ReadLine returns Nothing; empty lines and unknown labels are skipped,
                ' and fields with no line keep their current values.
                Do
                    xLine = tRead.ReadLine
                    If Not String.IsNullOrEmpty(xLine) Then
                        ' Labels match case-insensitively including the colon, the first matching
                        ' case wins, and the value is everything after the colon, e.g. "rescode:
                        ' 7" sets the code to 7.
                        Select Case True
                            Case xLine.ToUpper.StartsWith(cNmeBegin.ToUpper & ":")
                                ' ParseExact yields Kind Unspecified, which the setter labels UTC
                                ' without shifting, so a stored UTC value survives a round trip. A
                                ' malformed value throws and returns False, while lines already
                                ' handled stay applied.
                                Me.Begin = DateTime.ParseExact(xLine.Substring(cNmeBegin.Length + 1).Trim, cFmtDate, Me._CI)

                            Case xLine.ToUpper.StartsWith(cNmeEnd.ToUpper & ":")
                                Me.End = DateTime.ParseExact(xLine.Substring(cNmeEnd.Length + 1).Trim, cFmtDate, Me._CI)

                            Case xLine.ToUpper.StartsWith(cNmeResCode.ToUpper & ":")
                                ' Set on the field directly; a non-numeric value throws and the
                                ' method returns False.
                                Me._ResCode = Int32.Parse(xLine.Substring(cNmeResCode.Length + 1).Trim)

                            Case xLine.ToUpper.StartsWith(cNmeProcess.ToUpper & ":")
                                ' Text after the colon is passed as is; the setter trims it.
                                Me.Process = xLine.Substring(cNmeProcess.Length + 1)

                            Case xLine.ToUpper.StartsWith(cNmeDescrpt.ToUpper & ":")
                                ' Description alone is base64 of UTF-8, so it may contain line
                                ' breaks that would otherwise split this line-based format.
                                Me.Description = Me._Enc.GetString(Convert.FromBase64String(xLine.Substring(cNmeDescrpt.Length + 1)))

                            Case xLine.ToUpper.StartsWith(cNmeMachine.ToUpper & ":")
                                Me.MachineName = xLine.Substring(cNmeMachine.Length + 1)

                            Case xLine.ToUpper.StartsWith(cNmeProgram.ToUpper & ":")
                                Me.Program = xLine.Substring(cNmeProgram.Length + 1)

                            Case xLine.ToUpper.StartsWith(cNmeResult.ToUpper & ":")
                                Me.Result = xLine.Substring(cNmeResult.Length + 1)
                        End Select
                    End If
                Loop While xLine IsNot Nothing

                Return IsOk

            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function ToSerialString() As String _
                   Implements IKsSerialString.ToSerialString

            Try
                Dim xSerialData As New Text.StringBuilder()

                ' Written order differs from the binary order, but the reader doesn't depend on
                ' line order.
                xSerialData.AppendLine(cNmeBegin & ":" & Me._Begin.ToString(cFmtDate, Me._CI))
                xSerialData.AppendLine(cNmeEnd & ":" & Me._End.ToString(cFmtDate, Me._CI))
                xSerialData.AppendLine(cNmeResCode & ":" & Me._ResCode.ToString)
                ' Process, Machine, Program and Result are written raw; when read back, each value
                ' ends at the first line break.
                xSerialData.AppendLine(cNmeProcess & ":" & Me._Process)
                xSerialData.AppendLine(cNmeDescrpt & ":" & Convert.ToBase64String(Me._Enc.GetBytes(Me._Descrpt)))
                xSerialData.AppendLine(cNmeMachine & ":" & Me._Machine)
                xSerialData.AppendLine(cNmeProgram & ":" & Me._Program)
                xSerialData.AppendLine(cNmeResult & ":" & Me._Result)

                Return xSerialData.ToString

            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        Public Function ToSerialString(ByVal AsBase64 As Boolean,
                                       ByRef IsOk As Boolean) As String _
                   Implements IKsSerialString.ToSerialString

            Try
                IsOk = True

                Dim xSerialData As String = Me.ToSerialString

                ' The text is empty only when ToSerialString hit its catch, since a normal result
                ' always holds the eight labels; empty therefore signals failure.
                If String.IsNullOrEmpty(xSerialData) Then
                    IsOk = False
                    Return String.Empty
                End If

                If AsBase64 Then
                    ' Base64 of the UTF-8 bytes, which FromSerialString with AsBase64 True
                    ' reverses.
                    Return Convert.ToBase64String(New UTF8Encoding().GetBytes(xSerialData))
                End If

                Return xSerialData

            Catch ex As Exception
                IsOk = False
                Return String.Empty
            End Try
        End Function

#End Region

#Region "           Class ... Implement IKsJsnConvert"

        Public Function FromJson(ByVal JsnTxt As String) As Boolean _
                   Implements IKsJsnConvert.FromJson

            Return False

        End Function

        Public Function FromJson(ByVal Stream As IO.Stream) As Boolean _
                   Implements IKsJsnConvert.FromJson

            Return False

        End Function

        Public Property Intent As Integer _
                   Implements IKsJsnConvert.Intent
            Get
                Return Me._Intent
            End Get
            Set(ByVal value As Integer)
                ' Negative values are clamped, e.g. -3 is stored as 0.
                If value < 0 Then value = 0
                Me._Intent = value
            End Set
        End Property

        Public Property Level As Integer _
                   Implements IKsJsnConvert.Level
            Get
                Return Me._Level
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                Me._Level = value
            End Set
        End Property

        Public Function ToJson(ByRef JsnTxt As String,
                               ByVal WithFormat As Boolean) As Boolean _
                   Implements IKsJsnConvert.ToJson

            Return Me.ToJsonText(JsnTxt, WithFormat)
        End Function

        Public Function ToJson(ByVal Stream As System.IO.Stream) As Boolean _
                   Implements IKsJsnConvert.ToJson

            Return False
        End Function

#End Region

#Region "           Class ... Implement IKsJsnItem"

        Public Function FromJsonText(ByVal JsnText As String) As Boolean _
                   Implements IKsJsnItem.FromJsonText
            Try
                ' The text is parsed into a fresh object first; if parsing fails, no field is
                ' changed.
                Dim JsnObj As New KsJsnObject

                If JsnObj.FromJson(JsnText) Then
                    Return Me.SetItemDataFromJsnObj(JsnObj)
                Else
                    Return False
                End If

            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function SetItemDataFromJsnObj(ByVal JsnObj As IKsJsnConvert) As Boolean _
                   Implements IKsJsnItem.SetItemDataFromJsnObj
            Try
                Dim IsOk As Boolean = True
                ' Implicit conversion from the interface; an argument that isn't a KsJsnObject
                ' throws InvalidCastException, and the method returns False.
                Dim tObj As KsJsnObject = JsnObj
                Dim tJsnHdl As New KsJsnObjHandler(False)
                Dim IsOkF As New KsBoolFlag(True)

                IsOkF.TriggerTrue = False

                With tJsnHdl
                    ' Each field is looked up by the same label and date pattern as the text form.
                    ' The targets are properties, so if the handler takes them ByRef, VB writes
                    ' back through the setters and the trim and UTC rules apply. The method
                    ' returns the final BoolVal of IsOkF.
                    IsOkF.BoolVal = .GetValOfObjDate(tObj, cNmeBegin, cFmtDate, Me.Begin)
                    IsOkF.BoolVal = .GetValOfObjDate(tObj, cNmeEnd, cFmtDate, Me.End)
                    IsOkF.BoolVal = .GetValOfObjInt32(tObj, cNmeResCode, Me.ResultCode)

                    IsOkF.BoolVal = .GetValOfObjString(tObj, cNmeProcess, Me.Process)
                    IsOkF.BoolVal = .GetValOfObjString(tObj, cNmeDescrpt, Me.Description)
                    IsOkF.BoolVal = .GetValOfObjString(tObj, cNmeMachine, Me.MachineName)
                    IsOkF.BoolVal = .GetValOfObjString(tObj, cNmeProgram, Me.Program)
                    IsOkF.BoolVal = .GetValOfObjString(tObj, cNmeResult, Me.Result)

                End With
                If IsOkF.BoolVal Then
                    JsnObj = tObj
                Else
                    JsnObj = Nothing
                End If

                Return IsOkF.BoolVal

            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean _
                   Implements IKsJsnItem.SetJsnObjFromItemData
            Try
                Dim IsOk As Boolean = True
                ' A fresh object is built on every call, so nothing from an earlier result carries
                ' over.
                Dim tObj As New KsJsnObject
                Dim tJsnHdl As New KsJsnObjHandler(False)
                Dim IsOkF As New KsBoolFlag(True)

                IsOkF.TriggerTrue = False

                With tJsnHdl
                    IsOkF.BoolVal = .SetValOfObjDate(tObj, cNmeBegin, cFmtDate, Me.Begin)
                    IsOkF.BoolVal = .SetValOfObjDate(tObj, cNmeEnd, cFmtDate, Me.End)
                    IsOkF.BoolVal = .SetValOfObjInt32(tObj, cNmeResCode, Me.ResultCode)

                    IsOkF.BoolVal = .SetValOfObjString(tObj, cNmeProcess, Me.Process)
                    IsOkF.BoolVal = .SetValOfObjString(tObj, cNmeDescrpt, Me.Description)
                    IsOkF.BoolVal = .SetValOfObjString(tObj, cNmeMachine, Me.MachineName)
                    IsOkF.BoolVal = .SetValOfObjString(tObj, cNmeProgram, Me.Program)
                    IsOkF.BoolVal = .SetValOfObjString(tObj, cNmeResult, Me.Result)

                End With
                ' On success the new object goes back through JsnObj; on failure or exception
                ' JsnObj becomes Nothing, so callers must check the result before using it.
                If IsOkF.BoolVal Then
                    JsnObj = tObj
                Else
                    JsnObj = Nothing
                End If

                Return IsOkF.BoolVal

            Catch ex As Exception
                JsnObj = Nothing
                Return False
            End Try
        End Function

        Public Function ToJsonText(ByRef JsnText As String,
                                   ByVal WithFormat As Boolean) As Boolean _
                   Implements IKsJsnItem.ToJsonText
            Try
                Dim xJsnObj As IKsJsnConvert = Nothing

                ' Builds a KsJsnObject from the current fields and lets it produce the text; if
                ' building fails, JsnText keeps whatever was passed in, while an exception clears
                ' it.
                If Me.SetJsnObjFromItemData(xJsnObj) Then
                    Return xJsnObj.ToJson(JsnText, WithFormat)
                End If

                Return False

            Catch ex As Exception
                JsnText = String.Empty
                Return False
            End Try
        End Function

#End Region

    End Class
#End Region

#End Region     '   =================================
End Namespace
