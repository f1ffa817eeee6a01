' Models a user record as a TLV structure with tag 4096 (&H1000) whose children are eight scalar
' tags (4097 to 4104) plus a nested cFunction group, each held in TagDict under a string key.
' Initialize builds the default children. The constructors either fill them from a cUserPreSet or
' hand a byte slice to FromTlvBytes, taken from an array, a file stream or a memory stream at
' Info.Start. When SetBytesNotify is raised, the handler resets TagDict and replaces each child
' whose tag ID it recognises with one parsed from the data bytes. The typed properties read and
' write through TagDict, so they reflect whichever tag object currently sits under each key.
Imports ObleZa.Common.DAP.TlvBinary
Imports ObleZa.Common.DAP.TlvBinary.KsTlvBinBase

Namespace Client

    ''' <summary>
    ''' creates a new instance of a tag implementation
    ''' </summary>
    ''' <remarks>inherits from tlv base</remarks>
    <Serializable()> _
    Public Class cUser : Inherits KsTlvBinBase

        ''' <summary>
        ''' Sets the type to a TLV struct and creates a fresh TagDict, which discards any previously
        ''' parsed children. The constructors and the SetBytesNotify handler rely on this to start
        ''' from a full set of keys, and the property accessors look up these exact names.
        ''' </summary>
        Private Sub Initialize()

            mBytTypId = KsTlvBinDataTypes.TLVstruct
            TagID = 4096
            TagDict = New KsTagCollector

            ' Child tag IDs run from 4097 to 4104 (&H1001 to &H1008). The handler's Select Case
            ' uses the hex forms, so a change here must be mirrored there.
            TagDict.Add("ProgID", New KsTlvBinString(4097))
            TagDict.Add("ProgVers", New KsTlvBinString(4098))
            TagDict.Add("ClientID", New KsTlvBinString(4099))
            TagDict.Add("UserID", New KsTlvBinString(4100))
            TagDict.Add("InstanceID", New KsTlvBinString(4101))
            TagDict.Add("SessionID", New KsTlvBinString(4102))
            TagDict.Add("TimeStamp", New KsTlvBinDateTmx(4103))
            TagDict.Add("LanguageID", New KsTlvBinInt32(4104))

            ' The nested group takes its tag ID from cFunction itself. The handler matches it as
            ' &H1100.
            TagDict.Add("Function", New cFunction)

        End Sub

        Public Sub New()
            MyBase.New()
            Me.Initialize()
        End Sub

        ''' <summary>
        ''' Starts from the default children through Me.New, then copies each preset field through
        ''' the properties. Preset.TimeStamp is unwrapped with .Value before it is assigned.
        ''' </summary>
        Public Sub New(Preset As cUserPreSet)

            Me.New()

            Me.ClientID = Preset.ClientID
            Me.InstanceID = Preset.InstanceID
            Me.LanguageID = Preset.LanguageID
            Me.ProgID = Preset.ProgId
            Me.ProgVers = Preset.ProgVers
            Me.SessionID = Preset.SessionId
            Me.TimeStamp = Preset.TimeStamp.Value
            Me.UserID = Preset.UserID

        End Sub

        ''' <summary>
        ''' Passes the whole array to FromTlvBytes, whereas the Info overloads first cut the
        ''' element's bytes out of a larger source.
        ''' </summary>
        Public Sub New(ByRef Data() As Byte)
            Me.New()
            MyBase.FromTlvBytes(Data)
        End Sub

        Public Sub New(ByRef Data() As Byte, Info As KsTlvBinInfoEx)

            Me.New()

            ' Info.Start and Info.TotLength locate the whole element inside the larger buffer. For
            ' example, Start 10 and TotLength 25 copy Data(10) to Data(34) into a 25-byte array.
            ' ConstrainedCopy throws if that range runs past the end of Data.
            Dim bytData(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, bytData, 0, Info.TotLength)

            MyBase.FromTlvBytes(bytData)

        End Sub

        Public Sub New(ByRef DataStream As IO.FileStream, Info As KsTlvBinInfoEx)

            Me.New()

            Dim bytData(Info.TotLength - 1) As Byte

            ' Seeks to the element and requires a full read. A short read, such as 20 of 25 bytes,
            ' raises EndOfStreamException instead of parsing a truncated element.
            DataStream.Position = Info.Start
            If DataStream.Read(bytData, 0, Info.TotLength) < Info.TotLength Then Throw New IO.EndOfStreamException()

            MyBase.FromTlvBytes(bytData)

        End Sub

        Public Sub New(ByRef DataStream As IO.MemoryStream, Info As KsTlvBinInfoEx)

            Me.New()

            Dim bytData(Info.TotLength - 1) As Byte

            ' Works like the file stream overload. Afterwards the stream's position rests just
            ' past the bytes read.
            DataStream.Position = Info.Start
            If DataStream.Read(bytData, 0, Info.TotLength) < Info.TotLength Then Throw New IO.EndOfStreamException()

            MyBase.FromTlvBytes(bytData)

        End Sub

        ''' <summary>
        ''' Each scalar property reads or writes the value of the tag object stored under its key,
        ''' so after parsing it shows the objects the handler put in place.
        ''' </summary>
        Public Property ProgID As String
            Get
                Return TagDict.GetTag(Of KsTlvBinString)("ProgID").value
            End Get
            Set(Value As String)
                TagDict.GetTag(Of KsTlvBinString)("ProgID").value = Value
            End Set
        End Property

        Public Property ProgVers As String
            Get
                Return TagDict.GetTag(Of KsTlvBinString)("ProgVers").value
            End Get
            Set(Value As String)
                TagDict.GetTag(Of KsTlvBinString)("ProgVers").value = Value
            End Set
        End Property

        Public Property ClientID As String
            Get
                Return TagDict.GetTag(Of KsTlvBinString)("ClientID").value
            End Get
            Set(Value As String)
                TagDict.GetTag(Of KsTlvBinString)("ClientID").value = Value
            End Set
        End Property

        Public Property UserID As String
            Get
                Return TagDict.GetTag(Of KsTlvBinString)("UserID").value
            End Get
            Set(Value As String)
                TagDict.GetTag(Of KsTlvBinString)("UserID").value = Value
            End Set
        End Property

        Public Property InstanceID As String
            Get
                Return TagDict.GetTag(Of KsTlvBinString)("InstanceID").value
            End Get
            Set(Value As String)
                TagDict.GetTag(Of KsTlvBinString)("InstanceID").value = Value
            End Set
        End Property

        Public Property SessionID As String
            Get
                Return TagDict.GetTag(Of KsTlvBinString)("SessionID").value
            End Get
            Set(Value As String)
                TagDict.GetTag(Of KsTlvBinString)("SessionID").value = Value
            End Set
        End Property

        Public Property TimeStamp As Date
            Get
                Return TagDict.GetTag(Of KsTlvBinDateTmx)("TimeStamp").Value
            End Get
            Set(Value As Date)
                TagDict.GetTag(Of KsTlvBinDateTmx)("TimeStamp").Value = Value
            End Set
        End Property

        Public Property LanguageID As Int32
            Get
                Return TagDict.GetTag(Of KsTlvBinInt32)("LanguageID").Value
            End Get
            Set(Value As Int32)
                TagDict.GetTag(Of KsTlvBinInt32)("LanguageID").Value = Value
            End Set
        End Property

#Region "Group of Function"

        ''' <summary>
        ''' The setter swaps the whole group object under the key instead of copying its contents,
        ''' so the caller's instance becomes this user's child.
        ''' </summary>
        Public Property [Function] As cFunction
            Get
                Return TagDict.GetTag(Of cFunction)("Function")
            End Get
            Set(Value As cFunction)
                TagDict.Item("Function") = Value
            End Set
        End Property

#End Region


        ''' <summary>
        ''' Rebuilds the children from the raw bytes. It marks the event handled, resets TagDict to
        ''' defaults, then lets KsTlvBinNativeTypeFactory split the data into child element infos.
        ''' Any exception is caught and reported as e.ResultOk = False instead of being rethrown.
        ''' </summary>
        Private Sub cUser_SetBytesNotify(ByVal sender As Object, ByRef e As ObleZa.Common.DAP.TlvBinary.KsTlvBinBase.GetSetTlvHandlerEventArgs) Handles MyClass.SetBytesNotify

            Dim bytData() As Byte
            Dim colSubData As KsGenericCollection(Of KsTlvBinInfoEx)
            Dim blnAnalyseOk As Boolean
            Dim tpSubData As KsTlvBinNativeTypeFactory
            Dim Info As KsTlvBinInfoEx

            Try

                e.IsHandled = True

                ' Resetting first means tags absent from the data keep default objects rather than
                ' values from an earlier parse.
                Initialize()

                'get types class tlvtype structure details
                bytData = GetDataBytes()

                tpSubData = New KsTlvBinNativeTypeFactory(bytData)
                colSubData = tpSubData.AnalyseData(blnAnalyseOk)

                ' If the analysis reports failure, no child is replaced, but ResultOk is still set
                ' to True and the defaults from Initialize remain.
                If blnAnalyseOk Then

                    For Each infd As KsTlvBinInfoEx In colSubData

                        Info = infd

                        With Info
                            ' Each info is matched on its tag ID, and a new tag object is built
                            ' from bytData with that info. Unmatched IDs are ignored, and if an ID
                            ' repeats, the later element replaces the earlier one.
                            Select Case .TagID
                                Case &H1001
                                    TagDict.Item("ProgID") = New KsTlvBinString(bytData, Info)
                                Case &H1002
                                    TagDict.Item("ProgVers") = New KsTlvBinString(bytData, Info)
                                Case &H1003
                                    TagDict.Item("ClientID") = New KsTlvBinString(bytData, Info)
                                Case &H1004
                                    TagDict.Item("UserID") = New KsTlvBinString(bytData, Info)
                                Case &H1005
                                    TagDict.Item("InstanceID") = New KsTlvBinString(bytData, Info)
                                Case &H1006
                                    TagDict.Item("SessionID") = New KsTlvBinString(bytData, Info)
                                Case &H1007
                                    TagDict.Item("TimeStamp") = New KsTlvBinDateTmx(bytData, Info)
                                Case &H1008
                                    TagDict.Item("LanguageID") = New KsTlvBinInt32(bytData, Info)
                                Case &H1100
                                    ' &H1100 is 4352, the nested group's tag, which sits outside
                                    ' the 4097 to 4104 scalar range.
                                    TagDict.Item("Function") = New cFunction(bytData, Info)
                            End Select
                        End With

                    Next

                End If

                e.ResultOk = True

            Catch ex As Exception

                e.ResultOk = False

            End Try

        End Sub

    End Class

End Namespace
