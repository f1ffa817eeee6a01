' Models server self-description packets as nested tag-length-value records: server info (program
' name, version, date, vendor texts, runtime and loaded components), a list of server commands,
' and lists of application parameter and right definitions. Each container holds one child TLV
' object per field. It builds its own payload by joining the children's ToTLV output, then lets
' the base class wrap that string under the container's tag. Decoding runs the other way: FromTLV
' lets the base class unwrap the payload, then a private DecodeData walks it record by record and
' hands each record to the child whose tag matches. The list types delegate both directions to a
' DapTlvCollection of entry containers, so encoding and decoding recurse down through entries to
' their child fields.
Imports System.Text
Imports ObleZa.Common.DAP.GeneralExceptions
Imports ObleZa.Common.DAP.TLV

Namespace Server
''' <exclude />
Public Class DAP_SICContEnum
    Inherits TLV.DAP_BASE_TVL
    ''' <summary>
    ''' Holds the decoded components. Value, FromTLV and ToTLV all translate to or from this
    ''' collection, and Components hands it out by reference so callers edit it in place.
    ''' </summary>
    Private mColRCs As New DAPSICompInfoCollection()

    ''' <summary>
    ''' The tag is set here rather than passed to a base constructor, and the data type marks the
    ''' payload as ASCII text.
    ''' </summary>
    Public Sub New()
        DataType = DapTlvDataTypes.AsciiString
        TAGdec = 302
    End Sub

    ''' <summary>
    ''' Resets both the base byte payload and the component collection so the two cannot disagree
    ''' after a clear.
    ''' </summary>
    Public Overrides Sub Clear()
        MyBase.Clear()
        mColRCs.Clear()
    End Sub

    ''' <summary>
    ''' The getter encodes the collection afresh each time. The setter treats Nothing and an empty
    ''' string alike as a request to clear, so DecodeData never receives an empty string; any other
    ''' text is decoded straight into the collection without touching the base bytes.
    ''' </summary>
    Public Property Value() As String
        Get
            Return mColRCs.EncodeData
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                Clear()
            ElseIf value.Length = 0 Then
                Clear()
            Else
                mColRCs.DecodeData(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The base class unwraps the record first, then its byte payload is read as ASCII and decoded
    ''' into the collection. The Boolean from the base is returned unchanged, and the decode step
    ''' runs whatever that result was.
    ''' </summary>
    Public Overrides Function FromTLV(ByVal Data As String) As Boolean
        FromTLV = MyBase.FromTLV(Data)
        mColRCs.DecodeData(New ASCIIEncoding().GetString(MyBase.Value))
    End Function

    ''' <summary>
    ''' Copies the encoded collection into the base byte payload as ASCII before wrapping, so edits
    ''' made through Components since the last call are included.
    ''' </summary>
    Public Overrides Function ToTLV() As String
        MyBase.Value = New ASCIIEncoding().GetBytes(mColRCs.EncodeData)
        Return MyBase.ToTLV
    End Function

    Public ReadOnly Property Components() As DAPSICompInfoCollection
        Get
            Return mColRCs
        End Get
    End Property
End Class


''' <summary>
''' Top-level server info record, tag 0x1FD. Nine scalar fields and the component list each live in
''' their own child TLV object with a fixed tag, and the record's payload is just those children's
''' encodings joined together.
''' </summary>
Public Class DAP_ServerInfo
    Inherits TLV.DAPTLVAsciiText

    ''' <summary>
    ''' Child tags 0x100 to 0x108 identify the scalar fields inside the payload. DecodeData matches
    ''' on these same constants, so changing one changes the wire format in both directions.
    ''' </summary>
    Private Const SI_ProgName As Integer = &H100
    Private Const SI_ProgVers As Integer = &H101
    Private Const SI_ProgStand As Integer = &H102
    Private Const SI_ProgManuf As Integer = &H103
    Private Const SI_CopyRight As Integer = &H104
    Private Const SI_TradeMark As Integer = &H105
    Private Const SI_OpSys As Integer = &H106
    Private Const SI_Runtime As Integer = &H107
    Private Const SI_Descript As Integer = &H108

    ''' <summary>
    ''' 0x12E equals the decimal 302 that DAP_SICContEnum assigns itself, so this constant must stay
    ''' in step with that class.
    ''' </summary>
    Private Const SI_CompEnum As Integer = &H12E

    Private Const SI_ServerInfo As Integer = &H1FD


    ''' <summary>
    ''' One child per field. The text fields use the Base64 Unicode type, the version a long version
    ''' type and the stand date a date type, so each field's wire form is decided by its child
    ''' class.
    ''' </summary>
    Private mClsProgName As New TLV.DAPTLVBase64Unicode(SI_ProgName)
    Private mClsProgVers As New TLV.DAPTLVAsciiVersionLong(SI_ProgVers)
    Private mclsProgStand As New TLV.DAPTLVAsciiDate(SI_ProgStand)
    Private mclsProgManuf As New TLV.DAPTLVBase64Unicode(SI_ProgManuf)
    Private mclsCopyRight As New TLV.DAPTLVBase64Unicode(SI_CopyRight)
    Private mclsTradeMark As New TLV.DAPTLVBase64Unicode(SI_TradeMark)
    Private mclsOpSys As New TLV.DAPTLVBase64Unicode(SI_OpSys)
    Private mclsRuntime As New TLV.DAPTLVBase64Unicode(SI_Runtime)
    Private mClsDescripton As New TLV.DAPTLVBase64Unicode(SI_Descript)

    ''' <summary>
    ''' Component list child; DecodeData routes tag 0x12E here and SetValues appends it last.
    ''' </summary>
    Private mclsCompInfo As New DAP_SICContEnum

    Public Sub New()
        MyBase.New(SI_ServerInfo)
    End Sub

    ''' <summary>
    ''' Shadows the base tag members with read-only versions. Code holding the object through a
    ''' base-type reference still reaches the base members, because Shadows does not take part in
    ''' overriding.
    ''' </summary>
    Public Shadows ReadOnly Property TAGdec() As Integer
        Get
            Return MyBase.TAGdec
        End Get
    End Property
    Public Shadows ReadOnly Property TAGhex() As String
        Get
            Return MyBase.TAGhex
        End Get
    End Property

    ''' <summary>
    ''' The payload is rebuilt from the children only here, so ToTLV is the point where property
    ''' changes become part of the output.
    ''' </summary>
    Public Overrides Function ToTLV() As String
        SetValues()
        Return MyBase.ToTLV
    End Function

    ''' <summary>
    ''' After the base unwraps the record, the payload string is split back into the child fields;
    ''' an unknown or unreadable child record makes DecodeData throw out of this call.
    ''' </summary>
    Public Overrides Function FromTLV(ByVal Data As String) As Boolean
        FromTLV = MyBase.FromTLV(Data)
        DecodeData(MyBase.Value)
    End Function

    ''' <summary>
    ''' Resets only the date child, leaving every other field and the component list as they are.
    ''' </summary>
    Public Sub ClearDate()
        mclsProgStand.Clear()
    End Sub

    ''' <summary>
    ''' Passes straight to the base payload string. Reading does not rebuild it from the children
    ''' and writing does not decode into them; only ToTLV and FromTLV do that.
    ''' </summary>
    Public Shadows Property Value() As String
        Get
            Return MyBase.Value
        End Get
        Set(ByVal value As String)
            MyBase.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Each getter turns any exception from its child into an empty string, so unset or undecodable
    ''' fields read as blank. The setters call Trim on the argument, so a Nothing argument raises
    ''' NullReferenceException.
    ''' </summary>
    Public Property ProgName() As String
        Get
            Try
                Return mClsProgName.Value
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            mClsProgName.Value = "" & value.Trim
        End Set
    End Property
    Public Property ProgVersStr() As String
        Get
            Try
                Return mClsProgVers.VersionString
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            mClsProgVers.VersionString = "" & value.Trim
        End Set
    End Property
    ''' <summary>
    ''' On any failure the getter returns CDate(Nothing), which is the default Date value (midnight,
    ''' 1 January of year 1), not an error.
    ''' </summary>
    Public Property ProgStand() As Date
        Get
            Try
                Return mclsProgStand.Value
            Catch ex As Exception
                Return CDate(Nothing)
            End Try
        End Get
        Set(ByVal value As Date)
            mclsProgStand.Value = value
        End Set
    End Property
    Public Property Manufactorer() As String
        Get
            Try
                Return mclsProgManuf.Value
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            mclsProgManuf.Value = "" & value.Trim
        End Set
    End Property
    ''' <summary>
    ''' Unlike the neighbouring setters, this one stores the value untrimmed.
    ''' </summary>
    Public Property CopyRight() As String
        Get
            Try
                Return mclsCopyRight.Value
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            mclsCopyRight.Value = value
        End Set
    End Property
    Public Property TradeMark() As String
        Get
            Try
                Return mclsTradeMark.Value
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            mclsTradeMark.Value = "" & value.Trim
        End Set
    End Property
    Public Property OperatingSystem() As String
        Get
            Try
                Return mclsOpSys.Value
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            mclsOpSys.Value = value.Trim
        End Set
    End Property
    Public Property RuntimeEnv() As String
        Get
            Try
                Return mclsRuntime.Value
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            mclsRuntime.Value = "" & value.Trim
        End Set
    End Property
    Public Property Description() As String
        Get
            Try
                Return mClsDescripton.Value
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            mClsDescripton.Value = "" & value.Trim
        End Set
    End Property

    ''' <summary>
    ''' Hands out the component collection held inside mclsCompInfo, so changes made through it are
    ''' picked up by the next ToTLV.
    ''' </summary>
    Public ReadOnly Property LoadedComponents() As DAPSICompInfoCollection
        Get
            Return mclsCompInfo.Components
        End Get
    End Property

    ''' <summary>
    ''' Children are emitted in a fixed order, name through description and then the component list.
    ''' DecodeData does not depend on that order because it dispatches on each record's tag.
    ''' </summary>
    Private Sub SetValues()
        Dim S As String

        S = mClsProgName.ToTLV
        S &= mClsProgVers.ToTLV
        S &= mclsProgStand.ToTLV
        S &= mclsProgManuf.ToTLV
        S &= mclsCopyRight.ToTLV
        S &= mclsTradeMark.ToTLV
        S &= mclsOpSys.ToTLV
        S &= mclsRuntime.ToTLV
        S &= mClsDescripton.ToTLV
        S &= mclsCompInfo.ToTLV

        MyBase.Value = S
    End Sub

    ''' <summary>
    ''' Walks the payload one child record at a time. Off marks where the current record starts, and
    ''' the 18 characters there go to GetInfos to read the tag. The matching child is then fed the
    ''' record cut out by GetDATAofStream, and Off moves to the PosC that call reports. For a name
    ''' record followed by a version record, the first pass decodes tag 0x100 and the second 0x101.
    ''' </summary>
    Private Sub DecodeData(ByVal Data As String)
        Dim Info As DAPTlvInfo
        Dim Off As Integer = 0
        Dim PosC As Integer = 0
        Dim Ret As Boolean
        Dim EP As Integer = 0
        ' The loop runs while PosC is zero or more. PosC changes only through the GetDATAofStream
        ' calls, so that call's result decides when the walk ends.
        Do While PosC >= 0
            Info.GetInfos(Data.Substring(Off, 18))
            Select Case Info.TAGdec
                Case SI_CopyRight
                    mclsCopyRight.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case SI_Descript
                    mClsDescripton.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case SI_OpSys
                    mclsOpSys.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case SI_ProgManuf
                    mclsProgManuf.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case SI_ProgName
                    mClsProgName.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case SI_ProgStand
                    mclsProgStand.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case SI_ProgVers
                    mClsProgVers.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case SI_Runtime
                    mclsRuntime.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case SI_TradeMark
                    mclsTradeMark.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case SI_CompEnum
                    mclsCompInfo.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                ' An unknown tag aborts the whole decode with DAPUnexpectedTypeException, while
                ' fields already decoded earlier in the loop keep their new values.
                Case Else
                    Throw New DAPUnexpectedTypeException("Unexpected TAG. TAG is 0x" & Info.TAGhex, "DAP_ServerInfo.DecodeData")
            End Select
            ' Ret reports whether the record was extracted. On False the decode throws instead of
            ' looping again, which would re-read the same offset.
            If Ret Then
                Off = PosC
            Else
                Throw New DAPPackageDecodeException("A ""TLV_Factory.GetTLVofStream""-call returned a failure-value. (TAG: " & Info.TAGhex & ")", "DAP_ServerInfo.DecodeData")
            End If
        Loop
    End Sub

End Class
''' <summary>
''' One server command: its name under tag 0x200 and its version under 0x201, wrapped in an entry
''' tagged 0x210. Entries are the item type of DAP_ServerCmdList's collection.
''' </summary>
Public Class DAP_ServerCmdEntry
    Inherits TLV.DAPTLVAsciiText
    Private Const SCE_Cmd As Integer = &H200
    Private Const SCE_Vers As Integer = &H201

    Private Const SC_Entry As Integer = &H210

    Private mClsCmd As New TLV.DAPTLVAsciiText(SCE_Cmd)
    Private mClsVers As New TLV.DAPTLVAsciiVersion(SCE_Vers)

    Public Sub New()
        MyBase.New(SC_Entry)
    End Sub

    ''' <summary>
    ''' Unlike DAP_ServerInfo, this Value stays in step with the children both ways: reading
    ''' rebuilds the payload from them, and writing decodes into them at once. A string holding an
    ''' unknown tag therefore throws from the setter after the base value has already been replaced.
    ''' </summary>
    Public Overrides Property Value() As String
        Get
            SetValues()
            Return MyBase.Value
        End Get
        Set(ByVal value As String)
            MyBase.Value = value
            DecodeData(value)
        End Set
    End Property

    ''' <summary>
    ''' Unwraps with the base class, then splits the payload into command and version.
    ''' </summary>
    Public Overrides Function FromTLV(ByVal Data As String) As Boolean
        FromTLV = MyBase.FromTLV(Data)
        DecodeData(MyBase.Value)
    End Function

    Public Property Command() As String
        Get
            Try
                Return mClsCmd.Value
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            ' Concatenating with an empty string turns a Nothing argument into an empty command
            ' rather than an exception, since no method is called on the argument.
            mClsCmd.Value = "" & value
        End Set
    End Property
    Public Property CommandVers() As String
        Get
            Try
                Return mClsVers.VersionString
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            mClsVers.VersionString = "" & value
        End Set
    End Property

    ''' <summary>
    ''' Command first, then version; decoding accepts either order.
    ''' </summary>
    Private Sub SetValues()
        MyBase.Value = mClsCmd.ToTLV & mClsVers.ToTLV
    End Sub
    ''' <summary>
    ''' Same record walk as DAP_ServerInfo.DecodeData, limited to the two command tags; any other
    ''' tag throws.
    ''' </summary>
    Private Sub DecodeData(ByVal Data As String)
        Dim Info As DAPTlvInfo
        Dim Off As Integer = 0
        Dim PosC As Integer = 0
        Dim Ret As Boolean
        Dim EP As Integer = 0
        Do While PosC >= 0
            Info.GetInfos(Data.Substring(Off, 18))
            Select Case Info.TAGdec
                Case SCE_Cmd
                    mClsCmd.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case SCE_Vers
                    mClsVers.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case Else
                    Throw New DAPUnexpectedTypeException("Unexpected TAG. TAG is 0x" & Info.TAGhex, "DAP_ServerCmdEntry.DecodeData")
            End Select
            If Ret Then
                Off = PosC
            Else
                Throw New DAPPackageDecodeException("A ""TLV_Factory.GetTLVofStream""-call returned a failure-value. (TAG: " & Info.TAGhex & ")", "DAP_ServerCmdEntry.DecodeData")
            End If
        Loop
    End Sub
End Class

''' <summary>
''' List of server commands under tag 0x2FD. All content lives in mCol, and the base payload string
''' is refreshed from it whenever Value is read or ToTLV runs.
''' </summary>
Public Class DAP_ServerCmdList
    Inherits TLV.DAPTLVAsciiText
    Private Const SI_SCL As Integer = &H2FD

    Private mCol As New TLV.DapTlvCollection(Of DAP_ServerCmdEntry)

    Public Sub New()
        MyBase.New(SI_SCL)
    End Sub

    Public Shadows ReadOnly Property TAGdec() As Integer
        Get
            Return MyBase.TAGdec
        End Get
    End Property
    Public Shadows ReadOnly Property TAGhex() As String
        Get
            Return MyBase.TAGhex
        End Get
    End Property
    ''' <summary>
    ''' Setting Nothing clears both the base record and the collection. Any other string, empty
    ''' included, is stored and handed to the collection's decoder.
    ''' </summary>
    Public Overrides Property Value() As String
        Get
            MyBase.Value = mCol.EncodeData
            Return MyBase.Value
        End Get
        Set(ByVal value As String)
            MyBase.Value = value
            If value Is Nothing Then
                Clear()
                mCol.Clear()
            Else
                MyBase.Value = value
                mCol.DecodeData(MyBase.Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returned by reference, so entries added or changed here appear in the next encoding.
    ''' </summary>
    Public ReadOnly Property CommandList() As TLV.DapTlvCollection(Of DAP_ServerCmdEntry)
        Get
            Return mCol
        End Get
    End Property

    Public Overrides Function ToTLV() As String
        MyBase.Value = mCol.EncodeData
        Return MyBase.ToTLV
    End Function

    Public Overrides Function FromTLV(ByVal Data As String) As Boolean
        FromTLV = MyBase.FromTLV(Data)
        mCol.DecodeData(MyBase.Value)
    End Function

End Class
''' <summary>
''' Describes one application parameter: name, DAP tag, data types, application tag, optional flag
''' and value bounds. Each is a child record (tags 0x300 to 0x307) inside a container tagged 0x30E.
''' </summary>
Public Class DAP_AppDefParamCont
    Inherits TLV.DAPTLVAsciiText

    Private Const ADPC_NAME As Integer = &H300
    Private Const ADPC_TAGID As Integer = &H301
    Private Const ADPC_DAPDATATYPE As Integer = &H302
    Private Const ADPC_TARGETDATATYPE As Integer = &H303
    Private Const ADPC_APPTAGID As Integer = &H304
    Private Const ADPC_OPTIONAL As Integer = &H305
    Private Const ADPC_MINVALUE As Integer = &H306
    Private Const ADPC_MAXVALUE As Integer = &H307
    Private Const ADPC_PARAMCONT As Integer = &H30E

    Private mClsName As New TLV.DAPTLVBase64IPuc(ADPC_NAME)
    Private mClsTagID As New TLV.DAPTLVAsciiInteger(ADPC_TAGID)
    Private mClsDapDataType As New TLV.DAPTLVAsciiText(ADPC_DAPDATATYPE)
    Private mClsTargetDataType As New TLV.DAPTLVBase64Unicode(ADPC_TARGETDATATYPE)
    Private mClsAppTagID As New TLV.DAPTLVAsciiInteger(ADPC_APPTAGID)
    Private mClsOptional As New TLV.DAPTLVAsciiText(ADPC_OPTIONAL)
    Private mClsMinValue As New TLV.DAPTLVBase64Unicode(ADPC_MINVALUE)
    Private mClsMaxValue As New TLV.DAPTLVBase64Unicode(ADPC_MAXVALUE)

    Public Sub New()
        MyBase.New(ADPC_PARAMCONT)
    End Sub

    Public Shadows ReadOnly Property TAGdec() As Integer
        Get
            Return MyBase.TAGdec
        End Get
    End Property
    Public Shadows ReadOnly Property TAGhex() As String
        Get
            Return MyBase.TAGhex
        End Get
    End Property

    ''' <summary>
    ''' Resets the base payload and all eight children, so no earlier field value survives into the
    ''' next encoding.
    ''' </summary>
    Public Overrides Sub Clear()
        MyBase.Clear()
        mClsName.Clear()
        mClsTagID.Clear()
        mClsDapDataType.Clear()
        mClsTargetDataType.Clear()
        mClsAppTagID.Clear()
        mClsOptional.Clear()
        mClsMinValue.Clear()
        mClsMaxValue.Clear()
    End Sub
    ''' <summary>
    ''' Resets only the application tag child; the other seven fields keep their values.
    ''' </summary>
    Public Sub ClearAppTagID()
        mClsAppTagID.Clear()
    End Sub

    ''' <summary>
    ''' Reading rebuilds the payload from the children. Writing stores the string first and then
    ''' decodes only when it is non-empty, so assigning Nothing or an empty string replaces the base
    ''' value but leaves every child as it was.
    ''' </summary>
    Public Overrides Property Value() As String
        Get
            SetValues()
            Return MyBase.Value
        End Get
        Set(ByVal value As String)
            MyBase.Value = value
            If value Is Nothing Then Exit Property
            If value.Length = 0 Then Exit Property
            DecodeData(value)

        End Set
    End Property

    Public Overrides Function FromTLV(ByVal Data As String) As Boolean
        FromTLV = MyBase.FromTLV(Data)
        DecodeData(MyBase.Value)
    End Function
    Public Overrides Function ToTLV() As String
        SetValues()
        Return MyBase.ToTLV
    End Function

    Public Property ParamName() As String
        Get
            Return mClsName.Value
        End Get
        Set(ByVal value As String)
            mClsName.Value = value
        End Set
    End Property
    Public Property ParamTagID() As Long
        Get
            Return mClsTagID.Value
        End Get
        Set(ByVal value As Long)
            mClsTagID.Value = value
        End Set
    End Property
    Public Property ParamDAPdataType() As String
        Get
            Return mClsDapDataType.Value
        End Get
        Set(ByVal value As String)
            mClsDapDataType.Value = value
        End Set
    End Property
    Public Property ParamTargetDataType() As String
        Get
            Return mClsTargetDataType.Value
        End Get
        Set(ByVal value As String)
            mClsTargetDataType.Value = value
        End Set
    End Property
    Public Property ParamAppTagID() As Long
        Get
            Return mClsAppTagID.Value
        End Get
        Set(ByVal value As Long)
        End Set
    End Property
    ''' <summary>
    ''' The flag is stored as the text "1" or "0". The getter is True only for exactly "1", so an
    ''' unset flag or any other text reads as False.
    ''' </summary>
    Public Property ParamIsOptional() As Boolean
        Get
            Return mClsOptional.Value = "1"
        End Get
        Set(ByVal value As Boolean)
            If value Then
                mClsOptional.Value = "1"
            Else
                mClsOptional.Value = "0"
            End If
        End Set
    End Property
    Public Property ParamMinValue() As String
        Get
            Return mClsMinValue.Value
        End Get
        Set(ByVal value As String)
            mClsMinValue.Value = value
        End Set
    End Property
    Public Property ParamMaxValue() As String
        Get
            Return mClsMaxValue.Value
        End Get
        Set(ByVal value As String)
            mClsMaxValue.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Eight slots, indexes 0 to 7 (VB array bounds are inclusive), one per child, joined in this
    ''' fixed order to form the payload.
    ''' </summary>
    Private Sub SetValues()
        Dim S(7) As String
        S(0) = mClsName.ToTLV
        S(1) = mClsTagID.ToTLV
        S(2) = mClsDapDataType.ToTLV
        S(3) = mClsTargetDataType.ToTLV
        S(4) = mClsAppTagID.ToTLV
        S(5) = mClsOptional.ToTLV
        S(6) = mClsMinValue.ToTLV
        S(7) = mClsMaxValue.ToTLV
        MyBase.Value = String.Concat(S)
    End Sub
    ''' <summary>
    ''' Same tag-dispatching walk as the other containers, covering the eight parameter tags. The
    ''' cases are listed in a different order from SetValues, which has no effect because each case
    ''' matches exactly one tag.
    ''' </summary>
    Private Sub DecodeData(ByVal Data As String)
        Dim Info As DAPTlvInfo
        Dim Off As Integer = 0
        Dim PosC As Integer = 0
        Dim Ret As Boolean
        Dim EP As Integer = 0
        Do While PosC >= 0
            Info.GetInfos(Data.Substring(Off, 18))
            Select Case Info.TAGdec
                Case ADPC_APPTAGID
                    mClsAppTagID.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case ADPC_DAPDATATYPE
                    mClsDapDataType.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case ADPC_MAXVALUE
                    mClsMaxValue.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case ADPC_MINVALUE
                    mClsMinValue.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case ADPC_NAME
                    mClsName.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case ADPC_OPTIONAL
                    mClsOptional.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case ADPC_TAGID
                    mClsTagID.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case ADPC_TARGETDATATYPE
                    mClsTargetDataType.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case Else
                    Throw New DAPUnexpectedTypeException("Unexpected TAG. TAG is 0x" & Info.TAGhex, "DAP_AppDefParamCont.DecodeData")
            End Select
            If Ret Then
                Off = PosC
            Else
                Throw New DAPPackageDecodeException("A ""TLV_Factory.GetTLVofStream""-call returned a failure-value. (TAG: " & Info.TAGhex & ")", "DAP_AppDefParamCont.DecodeData")
            End If
        Loop
    End Sub
End Class

''' <summary>
''' Parameter list under tag 0x30F. Its entries are DAP_AppDefParamCont objects held in Col, which
''' is the source for every encoding.
''' </summary>
Public Class DAP_AppDefParamList

    Inherits TLV.DAPTLVAsciiText
    Private Const ADP_LIST As Integer = &H30F


    Private Col As New TLV.DapTlvCollection(Of DAP_AppDefParamCont)

    Public Sub New()
        MyBase.New(ADP_LIST)
    End Sub

    Public Shadows ReadOnly Property TAGdec() As Integer
        Get
            Return MyBase.TAGdec
        End Get
    End Property
    Public Shadows ReadOnly Property TAGhex() As String
        Get
            Return MyBase.TAGhex
        End Get
    End Property
    ''' <summary>
    ''' Reading encodes Col into the base payload before returning it. Writing stores the string and
    ''' decodes it into Col, with no separate handling for Nothing or empty input.
    ''' </summary>
    Public Overrides Property Value() As String
        Get
            MyBase.Value = Col.EncodeData
            Return MyBase.Value
        End Get
        Set(ByVal value As String)
            MyBase.Value = value
            Col.DecodeData(MyBase.Value)
        End Set
    End Property

    Public Overrides Function FromTLV(ByVal Data As String) As Boolean
        FromTLV = MyBase.FromTLV(Data)
        Col.DecodeData(MyBase.Value)
    End Function

    Public Overrides Function ToTLV() As String
        MyBase.Value = Col.EncodeData
        Return MyBase.ToTLV()
    End Function

    Public ReadOnly Property Parameters() As TLV.DapTlvCollection(Of DAP_AppDefParamCont)
        Get
            Return Col
        End Get
    End Property
End Class

''' <summary>
''' One access right: a name (0x310) and integer flags (0x311) inside a container tagged 0x31E. The
''' constructors let either or both be set at creation.
''' </summary>
Public Class DAP_AppDefRightCont

    Inherits TLV.DAPTLVAsciiText


    Private Const ADRC_RIGHTNAME As Integer = &H310
    Private Const ADRC_RIGHTFLAGS As Integer = &H311

    Private Const ADR_CONTAINER As Integer = &H31E

    Private mClsName As New TLV.DAPTLVBase64Unicode(ADRC_RIGHTNAME)
    Private mclsFlags As New TLV.DAPTLVAsciiInteger(ADRC_RIGHTFLAGS)

    Public Sub New()
        MyBase.New(ADR_CONTAINER)
    End Sub
    ''' <summary>
    ''' The single-argument overloads differ only by parameter type, so a Long argument picks this
    ''' one and a String picks the name overload.
    ''' </summary>
    Public Sub New(ByVal Flags As Long)
        MyBase.New(ADR_CONTAINER)
        mclsFlags.Value = Flags
    End Sub
    Public Sub New(ByVal Name As String)
        MyBase.New(ADR_CONTAINER)
        mClsName.Value = Name
    End Sub
    Public Sub New(ByVal Name As String, ByVal Flags As Long)
        MyBase.New(ADR_CONTAINER)
        mClsName.Value = Name
        mclsFlags.Value = Flags
    End Sub
    Public Shadows ReadOnly Property TAGdec() As Integer
        Get
            Return MyBase.TAGdec
        End Get
    End Property
    Public Shadows ReadOnly Property TAGhex() As String
        Get
            Return MyBase.TAGhex
        End Get
    End Property
    ''' <summary>
    ''' Declared Shadows rather than Overrides, so only calls made through a DAP_AppDefRightCont
    ''' reference rebuild from or decode into the children. A base-type reference reaches the base
    ''' Value directly.
    ''' </summary>
    Public Shadows Property Value() As String
        Get
            SetValues()
            Return MyBase.Value
        End Get
        Set(ByVal value As String)
            MyBase.Value = value
            DecodeData(MyBase.Value)
        End Set
    End Property

    Public Overrides Function FromTLV(ByVal Data As String) As Boolean
        FromTLV = MyBase.FromTLV(Data)
        DecodeData(MyBase.Value)
    End Function

    Public Overrides Function ToTLV() As String
        SetValues()
        Return MyBase.ToTLV
    End Function

    ''' <summary>
    ''' Clears the base payload together with both children.
    ''' </summary>
    Public Overrides Sub Clear()
        MyBase.Clear()
        mclsFlags.Clear()
        mClsName.Clear()
    End Sub

    Public Property RightName() As String
        Get
            Return mClsName.Value
        End Get
        Set(ByVal value As String)
            mClsName.Value = value
        End Set
    End Property
    Public Property RightFlags() As Long
        Get
            Return mclsFlags.Value
        End Get
        Set(ByVal value As Long)
            mclsFlags.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Name first, then flags; decoding does not depend on this order.
    ''' </summary>
    Private Sub SetValues()
        MyBase.Value = mClsName.ToTLV & mclsFlags.ToTLV
    End Sub
    ''' <summary>
    ''' Record walk accepting only the flags and name tags; anything else throws.
    ''' </summary>
    Private Sub DecodeData(ByVal Data As String)
        Dim Info As DAPTlvInfo
        Dim Off As Integer = 0
        Dim PosC As Integer = 0
        Dim Ret As Boolean
        Dim EP As Integer = 0
        Do While PosC >= 0
            Info.GetInfos(Data.Substring(Off, 18))
            Select Case Info.TAGdec
                Case ADRC_RIGHTFLAGS
                    mclsFlags.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case ADRC_RIGHTNAME
                    mClsName.FromTLV(TLV_Factory.GetDATAofStream(Data, Off, PosC, Ret))
                Case Else
                    Throw New DAPUnexpectedTypeException("Unexpected TAG. TAG is 0x" & Info.TAGhex, "DAP_AppDefRightCont.DecodeData")
            End Select
            If Ret Then
                Off = PosC
            Else
                Throw New DAPPackageDecodeException("A ""TLV_Factory.GetTLVofStream""-call returned a failure-value. (TAG: " & Info.TAGhex & ")", "DAP_AppDefRightCont.DecodeData")
            End If
        Loop
    End Sub
End Class

''' <summary>
''' Right list whose entries are DAP_AppDefRightCont objects kept in Col, encoded into the payload
''' on every Value read and every ToTLV.
''' </summary>
Public Class DAP_AppDefRightList
    Inherits TLV.DAPTLVAsciiText

    Private Const ADR_LIST As Integer = &H31E

    Private Col As New TLV.DapTlvCollection(Of DAP_AppDefRightCont)

    Public Sub New()
        MyBase.New(ADR_LIST)
    End Sub

    Public Shadows ReadOnly Property TAGdec() As Integer
        Get
            Return MyBase.TAGdec
        End Get
    End Property
    Public Shadows ReadOnly Property TAGhex() As String
        Get
            Return MyBase.TAGhex
        End Get
    End Property
    ''' <summary>
    ''' As in DAP_AppDefParamList, the setter hands the string to Col.DecodeData without checking
    ''' for Nothing or empty input.
    ''' </summary>
    Public Overrides Property Value() As String
        Get
            MyBase.Value = Col.EncodeData
            Return MyBase.Value
        End Get
        Set(ByVal value As String)
            MyBase.Value = value
            Col.DecodeData(MyBase.Value)
        End Set
    End Property

    Public Overrides Function FromTLV(ByVal Data As String) As Boolean
        FromTLV = MyBase.FromTLV(Data)
        Col.DecodeData(MyBase.Value)
    End Function

    Public Overrides Function ToTLV() As String
        MyBase.Value = Col.EncodeData
        Return MyBase.ToTLV()
    End Function

    ''' <summary>
    ''' Live collection; changes show up in the next encoding.
    ''' </summary>
    Public ReadOnly Property Rights() As TLV.DapTlvCollection(Of DAP_AppDefRightCont)
        Get
            Return Col
        End Get
    End Property

End Class
End Namespace
