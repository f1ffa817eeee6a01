' Models two server messages as nested TLV structures. DAPSvrData carries a server identifier and
' a four-part version under tag 0x2000. DAPSvrResponse carries a return code, two session
' identifiers and a data string under tag 0x2100. Each class keeps one TLV object per field:
' reading Value or calling ToTLV first rebuilds the outer text from the fields' own TLV strings,
' and setting Value or calling FromTLV decodes that text back into the fields. Decoding walks the
' sub-items in sequence, dispatches on each header's tag through TLV_Factory.GetTLVofStream, and
' throws on an unknown tag or a failed item.
Imports ObleZa.Common.DAP.TLV
Imports ObleZa.Common.DAP.Interfaces
Imports ObleZa.Common.DAP.Server
Namespace Server

    Public Class DAPSvrData
        Inherits DAPTLVAsciiText
        'Sub-Items
        Private mClsServerID As DAPTLVAsciiUnicode
        Private mClsServerVers As DAPTLVAsciiVersionLong
        ''' <summary>
        ''' The version exposed through ServerVers; MakeValue copies its four parts into
        ''' mClsServerVers just before encoding, and DecodeData copies them back.
        ''' </summary>
        Private VersInfo As DAPVersionLongInfo

#Region " Constructor "
        Public Sub New()
            mClsServerID = New DAPTLVAsciiUnicode
            mClsServerVers = New DAPTLVAsciiVersionLong

            VersInfo = New DAPVersionLongInfo

            ' Tags are set once here; the shadowing TAGdec below is read-only, so code using this
            ' type cannot retag the object through it.
            MyBase.TAGdec = &H2000
            mClsServerID.TAGdec = &H2001
            mClsServerVers.TAGdec = &H2002

        End Sub

        Public Sub New(ByVal SvrID As String, ByVal svrVers As DAPVersionLongInfo)
            ' MyClass.New runs this class's own parameterless constructor, so the sub-items exist
            ' and are tagged before the properties write into them.
            MyClass.New()
            Me.ServerVers = svrVers
            Me.ServerID = SvrID
        End Sub
#End Region

#Region " Properties "

        ''' <summary>
        ''' Shadows rather than Overrides, so a call through a DAPTLVAsciiText reference clears only
        ''' the base value and leaves the sub-items as they are.
        ''' </summary>
        Public Shadows Sub Clear()
            MyBase.Clear()
            mClsServerID.Clear()
            mClsServerVers.Clear()
            VersInfo.Clear()
        End Sub

        ''' <summary>
        ''' Hides the base setter only for code typed as DAPSvrData; a base-class reference can
        ''' still assign TAGdec.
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

        Public Overloads Property Value() As String
            Get
                ' The getter regenerates the base value from the fields on each read, so it
                ' reflects field changes made since the last decode.
                MyBase.Value = Me.MakeValue
                Return MyBase.Value
            End Get
            Set(ByVal Value As String)
                MyBase.Value = Value
                ' The raw text is stored first and then decoded, so a malformed value throws after
                ' the base value has already been replaced.
                Me.DecodeData(Value)
            End Set
        End Property

        Public Overloads Function FromTLV(ByVal Data As String) As Boolean
            Dim res As Boolean
            ' The base parse result is returned, but DecodeData runs whatever res is.
            res = MyBase.FromTLV(Data)
            Me.DecodeData(MyBase.Value)
            Return res
        End Function

        Public Overloads Function ToTLV() As String
            ' Refreshing the base value first makes the output match the current fields instead of
            ' the last value set or decoded.
            MyBase.Value = MakeValue()
            Return MyBase.ToTLV()
        End Function

        Public Property ServerID() As String
            Get
                Return mClsServerID.Value
            End Get
            Set(ByVal value As String)
                mClsServerID.Value = value
            End Set
        End Property

        Public Property ServerVers() As DAPVersionLongInfo
            Get
                Return Me.VersInfo
            End Get
            Set(ByVal value As DAPVersionLongInfo)
                ' Nothing is replaced by a fresh DAPVersionLongInfo so MakeValue can always read
                ' its fields; any other value is kept by reference, so later changes to the
                ' caller's object appear in the next encoding.
                If value Is Nothing Then
                    VersInfo = New DAPVersionLongInfo
                Else
                    VersInfo = value
                End If
            End Set
        End Property
#End Region

#Region " Private Functions "

        ''' <summary>
        ''' The concatenation order fixes the wire order: ServerID first, then the version.
        ''' </summary>
        Private Function MakeValue() As String
            With Me.VersInfo
                mClsServerVers.Build = .Build
                mClsServerVers.Major = .Major
                mClsServerVers.Minor = .Minor
                mClsServerVers.Revision = .Revision
            End With
            Return mClsServerID.ToTLV & mClsServerVers.ToTLV()
        End Function

        ''' <summary>
        ''' Parses sub-items from the start of Data; each one replaces its field object with the
        ''' object GetTLVofStream returned. The loop ends only when GetTLVofStream sets NextPos
        ''' negative, otherwise Substring throws once ActDataPos reaches the end of Data.
        ''' </summary>
        Private Sub DecodeData(ByVal Data As String)
            'Es wird immer nur minimal sicherheitshalber getestet...
            Dim TLVInfo As New DAPTlvInfo

            Dim ActDataPos As Integer = 0
            Dim NextPos As Integer = 0
            Dim OK As Boolean
            Dim ValueLen As Integer = 0 'Unused, but needs to be initialized.

            'Jetzt minimal die eigentliche Datenmenge testen!
            'Leider vereinen wir hier auch "triviale" Typen wie z.B. Text oder Ints
            'die nicht unbedingt eine Prüfung wert sind... Naja
            While NextPos >= 0
                TLVInfo.GetInfos(Data.Substring(ActDataPos, 18))
                Select Case TLVInfo.TAGdec
                    Case &H2001
                        mClsServerID = DirectCast(TLV.TLV_Factory.GetTLVofStream(Data, ActDataPos, NextPos, OK), DAPTLVAsciiUnicode)

                    Case &H2002
                        mClsServerVers = DirectCast(TLV.TLV_Factory.GetTLVofStream(Data, ActDataPos, NextPos, OK), DAPTLVAsciiVersionLong)
                        ' The version parts are copied into VersInfo only when the item decoded,
                        ' because ServerVers reads VersInfo, not mClsServerVers.
                        If OK Then
                            With mClsServerVers
                                VersInfo.Build = .Build
                                VersInfo.Major = .Major
                                VersInfo.Minor = .Minor
                                VersInfo.Revision = .Revision
                            End With
                        End If

                    ' Any tag other than the two sub-item tags aborts decoding.
                    Case Else
                        Throw New GeneralExceptions.DAPUnexpectedTypeException("Unexpected TAG. TAG is 0x" & TLVInfo.TAGhex, "DAPSvrData.DecodeData")

                End Select
                ' OK starts False and is set by the factory call; a failed item throws, and fields
                ' decoded before it keep their new values.
                If OK Then
                    ActDataPos = NextPos
                Else
                    Throw New GeneralExceptions.DAPPackageDecodeException("A ""TLV_Factory.GetTLVofStream""-call returned a failure-value. (TAG: " & TLVInfo.TAGhex & ")", "DAPSvrData.DecodeData")
                End If
            End While

        End Sub
#End Region

    End Class

    ''' <summary>
    ''' The Value is the concatenation of four sub-items tagged 0x2101 to 0x2104, in that order.
    ''' </summary>
    Public Class DAPSvrResponse
        Inherits DAPTLVAsciiText
        'Sub-Items
        Private mClsRetCode As DAPTLVAsciiInteger
        Private mClsSessionID As DAPTLVAsciiText
        Private mClsFctSessID As DAPTLVAsciiText
        Private mClsSvrData As DAPTLVAsciiText

#Region " Constructor "
        Public Sub New()
            mClsRetCode = New DAPTLVAsciiInteger
            mClsSessionID = New DAPTLVAsciiText
            mClsFctSessID = New DAPTLVAsciiText
            mClsSvrData = New DAPTLVAsciiText

            MyBase.TAGdec = &H2100
            mClsRetCode.TAGdec = &H2101
            mClsSessionID.TAGdec = &H2102
            mClsFctSessID.TAGdec = &H2103
            mClsSvrData.TAGdec = &H2104

        End Sub

        Public Sub New(ByVal RC As Long, ByVal SessID As String, ByVal FctSessId As String, ByVal RetData As String)
            MyClass.New()
            ' The properties write straight into the sub-item objects that MyClass.New has just
            ' created and tagged.
            ReturnCode = RC
            SessionID = SessID
            fctSessionID = FctSessId
            SvrData = RetData
        End Sub
#End Region

#Region " Properties "

        ''' <summary>
        ''' Shadows, so a call through a base-class reference leaves the four sub-items untouched.
        ''' </summary>
        Public Shadows Sub Clear()
            MyBase.Clear()
            mClsRetCode.Clear()
            mClsSessionID.Clear()
            mClsFctSessID.Clear()
            mClsSvrData.Clear()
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

        Public Overloads Property Value() As String
            Get
                ' Regenerated from the four fields on every read.
                MyBase.Value = Me.MakeValue
                Return MyBase.Value
            End Get
            Set(ByVal Value As String)
                MyBase.Value = Value
                ' The raw text is stored before decoding, so a malformed value throws after the
                ' base value has already changed.
                Me.DecodeData(Value)
            End Set
        End Property

        Public Overloads Function FromTLV(ByVal Data As String) As Boolean
            Dim res As Boolean
            res = MyBase.FromTLV(Data)
            ' DecodeData runs whatever the base parse returned.
            Me.DecodeData(MyBase.Value)
            Return res
        End Function

        Public Overloads Function ToTLV() As String
            ' Rebuilds the base value so the output matches the current fields.
            MyBase.Value = MakeValue()
            Return MyBase.ToTLV()
        End Function

        Public Property ReturnCode() As Long
            Get
                Return mClsRetCode.Value
            End Get
            Set(ByVal value As Long)
                mClsRetCode.Value = value
            End Set
        End Property

        Public Property SessionID() As String
            Get
                Return mClsSessionID.Value
            End Get
            Set(ByVal value As String)
                mClsSessionID.Value = value
            End Set
        End Property

        Public Property fctSessionID() As String
            Get
                Return mClsFctSessID.Value
            End Get
            Set(ByVal value As String)
                mClsFctSessID.Value = value
            End Set
        End Property

        Public Property SvrData() As String
            Get
                Return mClsSvrData.Value
            End Get
            Set(ByVal value As String)
                mClsSvrData.Value = value
            End Set
        End Property

#End Region

#Region " Private Functions "

        ''' <summary>
        ''' Fixes the wire order as return code, session ID, function session ID, data; DecodeData
        ''' accepts the sub-items in any order because it dispatches on each tag.
        ''' </summary>
        Private Function MakeValue() As String

            Return mClsRetCode.ToTLV & _
                    mClsSessionID.ToTLV() & _
                    mClsFctSessID.ToTLV() & _
                    mClsSvrData.ToTLV()

        End Function

        ''' <summary>
        ''' Each recognised sub-item replaces its field object; DirectCast throws
        ''' InvalidCastException if the factory produced another class for that tag.
        ''' </summary>
        Private Sub DecodeData(ByVal Data As String)
            'Es wird immer nur minimal sicherheitshalber getestet...
            Dim TLVInfo As New DAPTlvInfo

            Dim ActDataPos As Integer = 0
            Dim NextPos As Integer = 0
            Dim OK As Boolean
            Dim ValueLen As Integer = 0 'Unused, but needs to be initialized.

            'Jetzt minimal die eigentliche Datenmenge testen!
            'Leider vereinen wir hier auch "triviale" Typen wie z.B. Text oder Ints
            'die nicht unbedingt eine Prüfung wert sind... Naja
            While NextPos >= 0
                ' Reads the 18-character header at ActDataPos only to choose the case; the factory
                ' call then parses the item from that same position.
                TLVInfo.GetInfos(Data.Substring(ActDataPos, 18))
                Select Case TLVInfo.TAGdec
                    Case &H2101
                        mClsRetCode = DirectCast(TLV.TLV_Factory.GetTLVofStream(Data, ActDataPos, NextPos, OK), DAPTLVAsciiInteger)

                    Case &H2102
                        mClsSessionID = DirectCast(TLV.TLV_Factory.GetTLVofStream(Data, ActDataPos, NextPos, OK), DAPTLVAsciiText)

                    Case &H2103
                        mClsFctSessID = DirectCast(TLV.TLV_Factory.GetTLVofStream(Data, ActDataPos, NextPos, OK), DAPTLVAsciiText)

                    Case &H2104
                        mClsSvrData = DirectCast(TLV.TLV_Factory.GetTLVofStream(Data, ActDataPos, NextPos, OK), DAPTLVAsciiText)

                    Case Else
                        Throw New GeneralExceptions.DAPUnexpectedTypeException("Unexpected TAG. TAG is 0x" & TLVInfo.TAGhex, "DAPSvrResponse.DecodeData")

                End Select
                ' A failed sub-item throws, and fields replaced before it keep their new objects.
                If OK Then
                    ActDataPos = NextPos
                Else
                    Throw New GeneralExceptions.DAPPackageDecodeException("A ""TLV_Factory.GetTLVofStream""-call returned a failure-value. (TAG: " & TLVInfo.TAGhex & ")", "DAPSvrResponse.DecodeData")
                End If
            End While
        End Sub
#End Region

    End Class


End Namespace
