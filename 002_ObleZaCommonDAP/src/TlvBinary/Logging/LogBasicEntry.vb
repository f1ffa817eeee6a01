' Log entries that keep their fields as numbered sub-tags in a tag dictionary and convert to and
' from a TLV binary form. LogBasic owns the common fields under tags 1 to 6. AppLogEntry adds
' function and stack text under tags 10 and 11, and AppLogExceptEntry adds the same two plus an
' Exception under tag 12. In the SetBytesNotify handler the base class reads tags 1 to 6, then
' raises StrctFormTlvEvt so the derived class reads its own tags from the same bytes, and the
' derived result decides success. ToString works the same way: the base builds a line and raises
' ToStringRequest so the derived class can add its part.
Option Explicit On
Option Strict On
Imports ObleZa.Common.DAP.TlvBinary


Namespace TlvBinary.Logging

    ''' <summary>
    ''' Abstract base for log entries; each property reads or writes a tag object held in TagDict,
    ''' so the dictionary is the only store of entry data apart from the Handled flag.
    ''' </summary>
    <Serializable()>
    Public MustInherit Class LogBasic

        Inherits KsTlvBinBase

#Region " Events "

        ''' <summary>
        ''' The args are passed ByRef, so a derived handler's changes to IsHandled, PartOfString or
        ''' TotalString are what ToString reads back after raising the event.
        ''' </summary>
        Protected Delegate Sub ToStringEventHandler(ByVal sender As Object, ByRef e As ToStringHandlerEventArgs)
        Protected Event ToStringRequest As ToStringEventHandler

        ''' <summary>
        ''' Same ByRef pattern for parsing: the derived handler sets ResultOk on the args, and the
        ''' base SetBytesNotify handler copies that value into its own result.
        ''' </summary>
        Protected Delegate Sub FromTlvEventHandler(ByVal sender As Object, ByRef e As GetSetTlvHandlerEventArgs)

        'HINT: Event to get the TLV format in place.
        Protected Event StrctFormTlvEvt As FromTlvEventHandler

#End Region


#Region " Attributes "

        ''' <summary>
        ''' NonSerialized, so Handled is not carried through binary serialization and comes back
        ''' False on a deserialized entry.
        ''' </summary>
        <NonSerialized()> Private mBooHandled As Boolean

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Order matters: MyBase.New runs first, then the type id is set, then TagDict is created
        ''' with the six base tags, which derived Initialize methods extend.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Call NewInit()
            Call Initilize()
        End Sub

#End Region

#Region " Subs "

        Private Sub NewInit()
            ' Der Eintrag ist ein Container benannter Unter-Tags (wie KsTlvNamedBinObjCont)
            mBytTypId = KsTlvBinDataTypes.ObjContNamed
        End Sub

        ''' <summary>
        ''' Builds a fresh tag dictionary with default values: the current time, the current user,
        ''' computer and assembly names, an empty message and a stored level of 5. Derived
        ''' constructors rely on these keys existing before they add their own or parse bytes.
        ''' </summary>
        Private Sub Initilize()
            Me.TagDict = New KsTagCollector

            With Me.TagDict
                ' The second argument to each tag constructor is its starting value, and the first
                ' is the numeric tag id matched against TagID when parsing bytes.
                .Add("Datum", New KsTlvBinDate(1, Date.Now))
                .Add("User", New KsTlvBinString(2, My.User.Name))
                .Add("Comp", New KsTlvBinString(3, My.Computer.Name))
                .Add("Msg", New KsTlvBinString(4))
                .Add("LogLevel", New KsTlvBinInt32(5, 5))
                .Add("ProgId", New KsTlvBinString(6, My.Application.Info.AssemblyName))
            End With
        End Sub


#End Region

#Region " Properties "

        ''' <summary>
        ''' Every property below fetches its tag by key on each access, so a tag replaced during
        ''' parsing is picked up without any cached reference going stale.
        ''' </summary>
        Public Property [Date]() As Date
            Get
                Return Me.TagDict.GetTag(Of KsTlvBinDate)("Datum").Value
            End Get
            Set(ByVal value As Date)
                Me.TagDict.GetTag(Of KsTlvBinDate)("Datum").Value = value
            End Set
        End Property
        Public Property UserName() As String
            Get
                Return Me.TagDict.GetTag(Of KsTlvBinString)("User").Value
            End Get
            Set(ByVal value As String)
                Me.TagDict.GetTag(Of KsTlvBinString)("User").Value = value
            End Set
        End Property
        Public Property ComputerName() As String
            Get
                Return Me.TagDict.GetTag(Of KsTlvBinString)("Comp").Value
            End Get
            Set(ByVal value As String)
                Me.TagDict.GetTag(Of KsTlvBinString)("Comp").Value = value
            End Set
        End Property
        Public Property Message() As String
            Get
                Return Me.TagDict.GetTag(Of KsTlvBinString)("Msg").Value
            End Get
            Set(ByVal value As String)
                Me.TagDict.GetTag(Of KsTlvBinString)("Msg").Value = value
            End Set
        End Property
        Public Property ProgID() As String
            Get
                Return Me.TagDict.GetTag(Of KsTlvBinString)("ProgId").Value
            End Get
            Set(ByVal value As String)
                Me.TagDict.GetTag(Of KsTlvBinString)("ProgId").Value = value
            End Set
        End Property

        ''' <summary>
        ''' Casts the stored Int32 to the enum with no range check, so any integer read from bytes
        ''' comes back as an enum value even if it has no named member.
        ''' </summary>
        Public Property LogLevel() As KsLogLevel
            Get
                Return CType(Me.TagDict.GetTag(Of KsTlvBinInt32)("LogLevel").Value, KsLogLevel)
            End Get
            Set(ByVal value As KsLogLevel)
                Me.TagDict.GetTag(Of KsTlvBinInt32)("LogLevel").Value = CInt(value)
            End Set
        End Property
        ''' <summary>
        ''' Shares the same "LogLevel" tag as LogLevel, giving a second enum view of one stored
        ''' integer; writing either property changes what both return.
        ''' </summary>
        Public Property GenLogLevel() As KsGenLogLevel
            Get
                Return CType(Me.TagDict.GetTag(Of KsTlvBinInt32)("LogLevel").Value, KsGenLogLevel)
            End Get
            Set(ByVal value As KsGenLogLevel)
                Me.TagDict.GetTag(Of KsTlvBinInt32)("LogLevel").Value = CInt(value)
            End Set
        End Property
        ''' <summary>
        ''' Plain flag with no link to any tag, so it is never written to the TLV bytes.
        ''' </summary>
        Public Property Handled() As Boolean
            Get
                Return mBooHandled
            End Get
            Set(ByVal value As Boolean)
                mBooHandled = value
            End Set
        End Property
#End Region

#Region " Functions "

        ''' <summary>
        ''' Builds a fixed-layout line, then lets a derived handler decide the result through
        ''' ToStringRequest.
        ''' </summary>
        Public Overloads Overrides Function ToString() As String
            Dim TheEvent As New ToStringHandlerEventArgs
            Dim ToStringStr As String = ""

            ' The level is padded to two digits, so 3 prints as "03" and 12 as "12". ComputerName
            ' and Message are separated by " - ".
            ToStringStr = String.Concat(CType(LogLevel, Integer).ToString("00"), " -> ", [Date].ToString("dd/MM/yyyy HH:mm:ss.fff"), " ->> ", ProgID, " <<-  ", UserName, " - ", ComputerName, " - ", Message)

            ' Derived classes add their part here; the base line built above is only used if a
            ' handler sets IsHandled.
            RaiseEvent ToStringRequest(Me, TheEvent)

            ' Three outcomes: handled with a TotalString replaces the whole line; handled with an
            ' empty TotalString appends " ->" plus PartOfString to the base line; unhandled
            ' returns the base class ToString and the line built above is discarded.
            If TheEvent.IsHandled Then
                ' TotalString is never Nothing, because its setter concatenates with String.Empty
                ' and the field starts empty, so Length can be read without a null check.
                If TheEvent.TotalString.Length > 0 Then
                    Return TheEvent.TotalString
                Else
                    ' For an AppLogEntry with Function "Load" and empty CallStack the part is
                    ' "Load - ", so the line ends with "... - Msg ->Load - ".
                    ToStringStr &= " ->" & TheEvent.PartOfString
                    Return ToStringStr
                End If
            Else
                Return MyBase.ToString
            End If
        End Function

#End Region


#Region " EventHandler "

        ''' <summary>
        ''' Runs when the base class raises SetBytesNotify. It rebuilds tags 1 to 6 from the current
        ''' data bytes, then hands the same bytes to the derived class through StrctFormTlvEvt.
        ''' IsHandled is set before analysis, so the event counts as handled even when parsing
        ''' fails.
        ''' </summary>
        Private Sub LogBasic_SetBytesNotify(ByVal sender As Object, ByRef e As TlvBinary.KsTlvBinBase.GetSetTlvHandlerEventArgs) Handles Me.SetBytesNotify

            ' The factory is built from GetDataBytes, the bytes already held by this object, and
            ' AnalyseData splits them into per-tag info records.
            Dim BinTypeFac As New KsTlvBinNativeTypeFactory(Me.GetDataBytes)
            Dim InfoCol As KsGenericCollection(Of KsTlvBinInfoEx)
            Dim Info As KsTlvBinInfoEx
            Dim AnalyseOk As Boolean

            'DESC: as everytime it has to be handled cause it can not find out itw sub object and the process runs to the end

            e.IsHandled = True
            ' AnalyseOk is filled ByRef; when it comes back False the collection is not touched
            ' and the result is False.
            InfoCol = BinTypeFac.AnalyseData(AnalyseOk)

            If AnalyseOk Then
                Try
                    For Each Info In InfoCol
                        With Info
                            ' Each recognised tag replaces the whole tag object in TagDict rather
                            ' than copying a value into the existing one. Tags 10 to 12 fall
                            ' through here and are read later by the derived handler from the same
                            ' bytes.
                            Select Case .TagID

                                Case 1
                                    Me.TagDict.Item("Datum") = BinTypeFac.GetRefTypeTag(Of KsTlvBinDate)(Info)

                                Case 2
                                    Me.TagDict.Item("User") = BinTypeFac.GetRefTypeTag(Of KsTlvBinString)(Info)

                                Case 3
                                    Me.TagDict.Item("Comp") = BinTypeFac.GetRefTypeTag(Of KsTlvBinString)(Info)

                                Case 4
                                    Me.TagDict.Item("Msg") = BinTypeFac.GetRefTypeTag(Of KsTlvBinString)(Info)

                                Case 5
                                    Me.TagDict.Item("LogLevel") = BinTypeFac.GetRefTypeTag(Of KsTlvBinInt32)(Info)

                                Case 6
                                    Me.TagDict.Item("ProgId") = BinTypeFac.GetRefTypeTag(Of KsTlvBinString)(Info)

                                Case Else
                                    'ERR: ignore it, because not every baseclass entry must have a sub object.

                            End Select
                        End With
                    Next


                    ' A separate args object, so the derived handler cannot change this handler's
                    ' IsHandled flag and only its ResultOk is used.
                    Dim TheTlvArgs As New KsTlvBinBase.GetSetTlvHandlerEventArgs

                    ' The derived handler analyses the data bytes a second time for its own tags,
                    ' so base and derived parsing both read the same buffer.
                    RaiseEvent StrctFormTlvEvt(Me, TheTlvArgs)

                    ' The overall result is the derived handler's result, so base tags that parsed
                    ' correctly still give False if the derived part fails.
                    e.ResultOk = TheTlvArgs.ResultOk
                Catch ex As Exception
                    ' Any exception from a tag conversion or from the derived handler ends up
                    ' here. Tags already replaced stay replaced, so the entry can be partly
                    ' updated when ResultOk is False.
                    e.ResultOk = False
                End Try
            Else
                e.ResultOk = False
            End If
        End Sub

#End Region

#Region " Class ( Event - Arguments ) "

        ''' <summary>
        ''' Carries data between ToString and a derived ToStringRequest handler; both string setters
        ''' turn Nothing into an empty string.
        ''' </summary>
        <Serializable()> _
        Protected Class ToStringHandlerEventArgs

            Inherits EventArgs

#Region " Attributes "

            ''' <summary>
            ''' The three fields start as empty strings and False, so args that no handler touched
            ''' come back unhandled, with nothing to append.
            ''' </summary>
            Private mStrData As String = String.Empty
            Private mStrTotal As String = String.Empty
            Private mBooIsHandled As Boolean = False
#End Region

#Region " Constructors "
            Public Sub New()
                MyBase.New()
            End Sub

            Public Sub New(ByVal Data As String)
                MyBase.New()
                Me.PartOfString = Data
            End Sub

#End Region

#Region "Properties"

            Public Property PartOfString() As String
                Get
                    Return (Me.mStrData)
                End Get
                Set(ByVal Value As String)
                    ' Concatenating with String.Empty makes a Nothing value become "" while
                    ' leaving other strings unchanged.
                    Me.mStrData = String.Empty & Value
                End Set
            End Property
            Public Property TotalString() As String
                Get
                    Return (Me.mStrTotal)
                End Get
                Set(ByVal Value As String)
                    Me.mStrTotal = String.Empty & Value
                End Set
            End Property
            Public Property IsHandled() As Boolean
                Get
                    Return (Me.mBooIsHandled)
                End Get
                Set(ByVal Value As Boolean)
                    Me.mBooIsHandled = Value
                End Set
            End Property
#End Region

        End Class

#End Region

    End Class


#Region " Non-MS Compiler"
    ''' <summary>
    ''' Application log entry with two extra string tags, 10 for function and 11 for call stack,
    ''' under the item tag id.
    ''' </summary>
    <Serializable()> _
    Public Class AppLogEntry
        Inherits LogBasic


#Region " Constructors "

        ''' <summary>
        ''' Each constructor runs Initialize after MyBase.New because Initialize adds keys to the
        ''' TagDict the base constructor created.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Call Me.Initialize()
        End Sub

        Public Sub New(ByVal Message As String)
            MyBase.New()
            Call Me.Initialize()
            Me.Message = Message
            Me.Function = Me.Function
        End Sub
        ''' <summary>
        ''' LogLevel is assigned last and overwrites the default stored level of 5 from the base
        ''' dictionary.
        ''' </summary>
        Public Sub New(ByVal LogLevel As KsLogLevel, ByVal Message As String)
            MyBase.New()
            Call Me.Initialize()
            Me.Message = Message
            Me.Function = Me.Function
            Me.LogLevel = LogLevel
        End Sub

        Public Sub New(ByVal Message As String, ByVal [Function] As String)
            MyBase.New()
            Call Me.Initialize()
            Me.Message = Message
            Me.Function = [Function]
        End Sub
        Public Sub New(ByVal LogLevel As KsLogLevel, ByVal Message As String, ByVal [Function] As String)
            MyBase.New()
            Call Me.Initialize()
            Me.Message = Message
            Me.Function = [Function]
            Me.LogLevel = LogLevel
        End Sub

        Public Sub New(ByVal Message As String, ByVal [Function] As String, ByVal Stack As String)
            MyBase.New()
            Call Me.Initialize()
            Me.Message = Message
            Me.Function = [Function]
            Me.CallStack = Stack
        End Sub
        Public Sub New(ByVal LogLevel As KsLogLevel, ByVal Message As String, ByVal [Function] As String, ByVal Stack As String)
            MyBase.New()
            Call Me.Initialize()
            Me.Message = Message
            Me.Function = [Function]
            Me.CallStack = Stack
            Me.LogLevel = LogLevel
        End Sub

        ''' <summary>
        ''' Initialize runs before FromTlvBytes so the Function and Stack entries exist before the
        ''' parse handlers assign to them.
        ''' </summary>
        Public Sub New(ByVal Data() As Byte)
            MyBase.New()
            Call Me.Initialize()

            Me.FromTlvBytes(Data)
        End Sub
        ''' <summary>
        ''' Takes one entry out of a larger buffer: Info.Start is the offset of the entry and
        ''' Info.TotLength its full size. For Start 40 and TotLength 25 bytes 40 to 64 are copied.
        ''' </summary>
        Public Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            MyBase.New()
            Call Me.Initialize()

            ' Sized to exactly TotLength bytes, because the upper bound is TotLength - 1; a
            ' TotLength of 0 gives an empty array.
            Dim TmpByte(0 To Info.TotLength - 1) As Byte

            ' ConstrainedCopy throws if the range runs past the end of Data and leaves the target
            ' unchanged on failure, so a bad Info never parses a half-filled buffer.
            Array.ConstrainedCopy(Data, Info.Start, TmpByte, 0, Info.TotLength)
            Me.FromTlvBytes(TmpByte)
        End Sub
        ''' <summary>
        ''' Reads one entry directly from a file at Info.Start. The stream position is moved and
        ''' left just after the bytes read, so callers that walk the stream must reposition
        ''' themselves.
        ''' </summary>
        Public Sub New(ByRef DataStream As IO.FileStream, ByVal Info As KsTlvBinInfoEx)
            MyBase.New()
            Call Me.Initialize()

            Dim TmpByte(0 To Info.TotLength - 1) As Byte

            DataStream.Position = CLng(Info.Start)
            ' A read that returns fewer than TotLength bytes throws EndOfStreamException instead
            ' of parsing a truncated entry.
            If DataStream.Read(TmpByte, 0, Info.TotLength) < Info.TotLength Then Throw New IO.EndOfStreamException()

            Me.FromTlvBytes(TmpByte)
        End Sub
        ''' <summary>
        ''' Same positioned read as the FileStream constructor, applied to an in-memory buffer.
        ''' </summary>
        Public Sub New(ByRef DataStream As IO.MemoryStream, ByVal Info As KsTlvBinInfoEx)
            MyBase.New()
            Call Me.Initialize()

            Dim TmpByte(0 To Info.TotLength - 1) As Byte

            DataStream.Position = CLng(Info.Start)
            If DataStream.Read(TmpByte, 0, Info.TotLength) < Info.TotLength Then Throw New IO.EndOfStreamException()

            Me.FromTlvBytes(TmpByte)
        End Sub
#End Region

#Region "Subs"
        ''' <summary>
        ''' Sets the tag id that marks this entry as an application log item and appends tags 10 and
        ''' 11 after the six base tags.
        ''' </summary>
        Private Sub Initialize()
            Me.TagID = KsTlvBinBasics.KsTagIdLogItem
            Me.TagDict.Add("Function", New KsTlvBinString(10))
            Me.TagDict.Add("Stack", New KsTlvBinString(11))
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Brackets are needed because Function is a reserved word in Visual Basic.
        ''' </summary>
        Public Property [Function]() As String
            Get
                Return Me.TagDict.GetTag(Of KsTlvBinString)("Function").Value
            End Get
            Set(ByVal value As String)
                Me.TagDict.GetTag(Of KsTlvBinString)("Function").Value = value
            End Set
        End Property
        Public Property CallStack() As String
            Get
                Return Me.TagDict.GetTag(Of KsTlvBinString)("Stack").Value
            End Get
            Set(ByVal value As String)
                Me.TagDict.GetTag(Of KsTlvBinString)("Stack").Value = value
            End Set
        End Property
#End Region

#Region "Event Handler - Base"

        ''' <summary>
        ''' Runs after the base handler has read tags 1 to 6. It analyses the same bytes again and
        ''' takes only tags 10 and 11; every other id is skipped with no Case Else.
        ''' </summary>
        Private Sub AppLogEntry_StrctFormTlvEvt(ByVal sender As Object, ByRef e As GetSetTlvHandlerEventArgs) Handles Me.StrctFormTlvEvt
            Dim BinTypeFac As New KsTlvBinNativeTypeFactory(Me.GetDataBytes)
            Dim InfoCol As KsGenericCollection(Of KsTlvBinInfoEx)
            Dim Info As KsTlvBinInfoEx
            Dim AnalyseOk As Boolean

            'DESC: as everytime it has to be handled cause it can not find out itw sub object and the process runs to the end

            e.IsHandled = True
            InfoCol = BinTypeFac.AnalyseData(AnalyseOk)

            If AnalyseOk Then
                Try
                    For Each Info In InfoCol
                        With Info
                            Select Case .TagID
                                Case 10
                                    Me.TagDict.Item("Function") = BinTypeFac.GetRefTypeTag(Of KsTlvBinString)(Info)
                                Case 11
                                    Me.TagDict.Item("Stack") = BinTypeFac.GetRefTypeTag(Of KsTlvBinString)(Info)
                            End Select
                        End With
                    Next

                    ' True once the loop finishes, even if neither tag 10 nor 11 was present, in
                    ' which case the defaults from Initialize stay in place.
                    e.ResultOk = True
                Catch ex As Exception
                    e.ResultOk = False
                End Try
            Else
                e.ResultOk = False
            End If
        End Sub
#End Region

#Region "Event Handler - ToString"

        ''' <summary>
        ''' Leaves TotalString empty, so ToString keeps its base line and appends " -&gt;" plus this
        ''' part.
        ''' </summary>
        Private Sub AppLogEntry_ToStringRequest(ByVal sender As Object, ByRef e As ToStringHandlerEventArgs) Handles Me.ToStringRequest
            Dim PartString As String = ""

            ' The separator stays when CallStack is empty, so Function "Load" gives "Load - ".
            PartString = String.Concat(Me.Function, " - ", CallStack)

            e.IsHandled = True
            e.PartOfString = PartString
        End Sub

#End Region

    End Class


    ''' <summary>
    ''' Exception log entry that also stores an Exception object under tag 12, under the exception
    ''' tag id.
    ''' </summary>
    <Serializable()> _
    Public Class AppLogExceptEntry
        Inherits LogBasic


#Region " Constructors "

        ''' <summary>
        ''' Constructors without a level argument set KsLogLevel.Errors right after Initialize,
        ''' replacing the base default of 5.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Call Me.Initialize()
            Me.LogLevel = KsLogLevel.Errors
        End Sub
        Public Sub New(ByVal Msg As String)
            MyBase.New()
            Call Me.Initialize()
            Me.LogLevel = KsLogLevel.Errors
            Me.Message = Msg
        End Sub
        ''' <summary>
        ''' Constructors that take a level skip the Errors default and use the given value.
        ''' </summary>
        Public Sub New(ByVal LogLvl As KsLogLevel, ByVal Msg As String)
            MyBase.New()
            Call Me.Initialize()
            Me.Message = Msg
            Me.LogLevel = LogLvl
        End Sub

        Public Sub New(ByVal Msg As String, ByVal Except As Exception)
            MyBase.New()
            Call Me.Initialize()
            Me.LogLevel = KsLogLevel.Errors
            Me.Message = Msg
            Me.Exception = Except
        End Sub


        Public Sub New(ByVal LogLvl As KsLogLevel, ByVal Msg As String, ByVal Except As Exception)
            MyBase.New()
            Call Me.Initialize()
            Me.Message = Msg
            Me.Exception = Except
            Me.LogLevel = LogLvl
        End Sub

        Public Sub New(ByVal Msg As String, ByVal Except As Exception, ByVal Funct As String)
            MyBase.New()
            Call Me.Initialize()
            Me.LogLevel = KsLogLevel.Errors
            Me.Message = Msg
            Me.Exception = Except
            Me.Function = Funct
        End Sub
        Public Sub New(ByVal LogLvl As KsLogLevel, ByVal Msg As String, ByVal Except As Exception, ByVal Funct As String)
            MyBase.New()
            Call Me.Initialize()
            Me.Message = Msg
            Me.Exception = Except
            Me.Function = Funct

            Me.LogLevel = LogLvl
        End Sub
        Public Sub New(ByVal Msg As String, ByVal Except As Exception, ByVal Funct As String, ByVal ExtCallStack As String)
            MyBase.New()
            Call Me.Initialize()
            Me.LogLevel = KsLogLevel.Errors
            Me.Message = Msg
            Me.Exception = Except
            Me.Function = Funct
            Me.ExternalCallStack = ExtCallStack
        End Sub
        Public Sub New(ByVal LogLvl As KsLogLevel, ByVal Msg As String, ByVal Except As Exception, ByVal Funct As String, ByVal ExtCallStack As String)
            MyBase.New()
            Call Me.Initialize()
            Me.Message = Msg
            Me.Exception = Except
            Me.Function = Funct
            Me.ExternalCallStack = ExtCallStack

            Me.LogLevel = LogLvl
        End Sub

        ''' <summary>
        ''' Same byte-loading constructors as AppLogEntry. Initialize adds tags 10 to 12 before
        ''' FromTlvBytes so the parse handler can replace them.
        ''' </summary>
        Public Sub New(ByVal Data() As Byte)
            MyBase.New()
            Call Me.Initialize()

            Me.FromTlvBytes(Data)
        End Sub
        ''' <summary>
        ''' Copies Info.TotLength bytes from Info.Start into a new buffer; an out-of-range Info
        ''' makes ConstrainedCopy throw before any parsing.
        ''' </summary>
        Public Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            MyBase.New()
            Call Me.Initialize()

            Dim TmpByte(0 To Info.TotLength - 1) As Byte

            Array.ConstrainedCopy(Data, Info.Start, TmpByte, 0, Info.TotLength)
            Me.FromTlvBytes(TmpByte)
        End Sub
        ''' <summary>
        ''' A short read throws EndOfStreamException, and the stream is left positioned after the
        ''' bytes it did read.
        ''' </summary>
        Public Sub New(ByRef DataStream As IO.FileStream, ByVal Info As KsTlvBinInfoEx)
            MyBase.New()
            Call Me.Initialize()

            Dim TmpByte(0 To Info.TotLength - 1) As Byte

            DataStream.Position = CLng(Info.Start)
            If DataStream.Read(TmpByte, 0, Info.TotLength) < Info.TotLength Then Throw New IO.EndOfStreamException()

            Me.FromTlvBytes(TmpByte)
        End Sub
        Public Sub New(ByRef DataStream As IO.MemoryStream, ByVal Info As KsTlvBinInfoEx)
            MyBase.New()
            Call Me.Initialize()

            Dim TmpByte(0 To Info.TotLength - 1) As Byte

            DataStream.Position = CLng(Info.Start)
            If DataStream.Read(TmpByte, 0, Info.TotLength) < Info.TotLength Then Throw New IO.EndOfStreamException()

            Me.FromTlvBytes(TmpByte)
        End Sub
#End Region

#Region "Subs"
        ''' <summary>
        ''' Sets the exception tag id and adds the three extra tags; the Function and Stack keys
        ''' match those used by AppLogEntry.
        ''' </summary>
        Private Sub Initialize()
            Me.TagID = KsTlvBinBasics.KsTagIdLogException

            Me.TagDict.Add("Function", New KsTlvBinString(10))
            Me.TagDict.Add("Stack", New KsTlvBinString(11))
            ' Tag 12 holds a named object container typed to Exception, unlike the plain string
            ' tags 10 and 11.
            Me.TagDict.Add("Except", New KsTlvNamedBinObjCont(Of Exception)(12))
        End Sub

#End Region

#Region "Properties"
        Public Property [Function]() As String
            Get
                Return Me.TagDict.GetTag(Of KsTlvBinString)("Function").Value
            End Get
            Set(ByVal value As String)
                Me.TagDict.GetTag(Of KsTlvBinString)("Function").Value = value
            End Set
        End Property
        ''' <summary>
        ''' Returns whatever the container holds, which can be Nothing; the ToString handler checks
        ''' for that case.
        ''' </summary>
        Public Property Exception() As Exception
            Get
                Return Me.TagDict.GetTag(Of KsTlvNamedBinObjCont(Of Exception))("Except").Value
            End Get
            Set(ByVal value As Exception)
                Me.TagDict.GetTag(Of KsTlvNamedBinObjCont(Of Exception))("Except").Value = value
            End Set
        End Property
        ''' <summary>
        ''' Backed by the same "Stack" key and tag 11 that AppLogEntry exposes as CallStack.
        ''' </summary>
        Public Property ExternalCallStack() As String
            Get
                Return Me.TagDict.GetTag(Of KsTlvBinString)("Stack").Value
            End Get
            Set(ByVal value As String)
                Me.TagDict.GetTag(Of KsTlvBinString)("Stack").Value = value
            End Set
        End Property
#End Region

#Region "Event Handler - Base"
        ''' <summary>
        ''' Mirrors the AppLogEntry handler and adds tag 12. The result is True whenever analysis
        ''' succeeds and no tag conversion throws.
        ''' </summary>
        Private Sub AppLogExceptEntry_StrctFormTlvEvt(ByVal sender As Object, ByRef e As GetSetTlvHandlerEventArgs) Handles Me.StrctFormTlvEvt
            Dim BinTypeFac As New KsTlvBinNativeTypeFactory(Me.GetDataBytes)
            Dim InfoCol As KsGenericCollection(Of KsTlvBinInfoEx)
            Dim Info As KsTlvBinInfoEx
            Dim AnalyseOk As Boolean

            e.IsHandled = True
            InfoCol = BinTypeFac.AnalyseData(AnalyseOk)

            If AnalyseOk Then
                Try
                    For Each Info In InfoCol
                        With Info
                            Select Case .TagID

                                Case 10
                                    Me.TagDict.Item("Function") = BinTypeFac.GetRefTypeTag(Of KsTlvBinString)(Info)
                                Case 11
                                    Me.TagDict.Item("Stack") = BinTypeFac.GetRefTypeTag(Of KsTlvBinString)(Info)
                                ' The container is built from the full data bytes and the Info
                                ' position, not through the factory's GetRefTypeTag like tags 10
                                ' and 11.
                                Case 12
                                    Me.TagDict.Item("Except") = New KsTlvNamedBinObjCont(Of Exception)(Me.GetDataBytes, Info)
                            End Select
                        End With
                    Next

                    e.ResultOk = True
                Catch ex As Exception
                    e.ResultOk = False
                End Try
            Else
                e.ResultOk = False
            End If
        End Sub
#End Region

#Region "Event Handler - ToString"
        ''' <summary>
        ''' Fills only PartOfString, so ToString appends " -&gt;" plus this text to the base line.
        ''' </summary>
        Private Sub AppLogExceptEntry_ToStringRequest(ByVal sender As Object, ByRef e As ToStringHandlerEventArgs) Handles Me.ToStringRequest
            Dim PartString As String = ""

            ' The empty-exception branch keeps the same three-slot layout: Function "Save" and
            ' stack "X" give "Save -  - X", and an exception message "Denied" gives "Save - Denied
            ' - X".
            If Me.Exception Is Nothing Then
                PartString = Me.Function & " -  - " & Me.ExternalCallStack
            Else
                PartString = String.Concat(Me.Function, " - ", Me.Exception.Message, " - ", Me.ExternalCallStack)
            End If

            e.IsHandled = True
            e.PartOfString = PartString
        End Sub

#End Region

    End Class

#End Region

End Namespace
