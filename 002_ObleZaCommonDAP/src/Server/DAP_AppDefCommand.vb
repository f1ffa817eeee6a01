' Models one command as a TLV text element whose payload is a run of child TLV elements, each kept
' in its own typed field that the constructor builds with a fixed tag. The Cmd properties read and
' write those fields directly, so the payload string held by the base is stale until it is
' rebuilt. SetValues rebuilds it from the fields before the Value getter or ToTLV hand it out.
' DecodeData goes the other way: FromTLV and the Value setter both call it to split an incoming
' payload back into the fields by tag. Clear resets the element itself and every field and list
' together.
Namespace Server
	Public Class DAP_AppDefCommand
		Inherits ObleZa.Common.DAP.TLV.DAPTLVAsciiText

#Region "    TAG-Definitionen"

		''' <summary>
		''' Tags of the child elements inside the payload; DecodeData matches each child's header
		''' against these to choose the field it fills.
		''' </summary>
		Private Const ADC_NAME As Integer = 800
		Private Const ADC_BIBL As Integer = 801
		Private Const ADC_VERS As Integer = 802
		Private Const ADC_START As Integer = 803
		Private Const ADC_END As Integer = 804
		Private Const ADC_SUBSET As Integer = 805
		Private Const ADC_RESTYPE As Integer = 806
		Private Const ADC_MUSTANNOUNCE As Integer = 807

		''' <summary>
		''' Tags under which the payloads for the Parameters and Rights lists arrive during
		''' decoding.
		''' </summary>
		Private Const ADP_LIST As Integer = 783

		Private Const ADR_LIST As Integer = 798
		''' <summary>
		''' Tag of the command element itself, passed to the base in the constructor.
		''' </summary>
		Private Const AD_COMMAND As Integer = 992

#End Region

#Region "    Member-Definitionen"

		''' <summary>
		''' One field per child element; each keeps its own tag and value and produces its own TLV
		''' text for SetValues.
		''' </summary>
		Private mClsName As ObleZa.Common.DAP.TLV.DAPTLVBase64Unicode
		Private mclsBibl As ObleZa.Common.DAP.TLV.DAPTLVBase64Unicode
		Private mclsVers As ObleZa.Common.DAP.TLV.DAPTLVAsciiVersion
		Private mclsStart As ObleZa.Common.DAP.TLV.DAPTLVAsciiDate
		Private mClsEnd As ObleZa.Common.DAP.TLV.DAPTLVAsciiDate
		Private mClsSubSet As ObleZa.Common.DAP.TLV.DAPTLVBase64Unicode
		Private mClsResType As ObleZa.Common.DAP.TLV.DAPTLVBase64Unicode
		Private mClsAnnounce As ObleZa.Common.DAP.TLV.DAPTLVAsciiInteger

		Private mclsParams As DAP_AppDefParamList
		Private mClsRight As DAP_AppDefRightList

#End Region

#Region "---[Constructor]-----------------------------------"

		Public Sub New()
			MyBase.New(AD_COMMAND)

            'Member-Initialisierung
			mClsName = New ObleZa.Common.DAP.TLV.DAPTLVBase64Unicode(ADC_NAME)
			mclsBibl = New ObleZa.Common.DAP.TLV.DAPTLVBase64Unicode(ADC_BIBL)
			mclsVers = New ObleZa.Common.DAP.TLV.DAPTLVAsciiVersion(ADC_VERS)
			mclsStart = New ObleZa.Common.DAP.TLV.DAPTLVAsciiDate(ADC_START)
			mClsEnd = New ObleZa.Common.DAP.TLV.DAPTLVAsciiDate(ADC_END)
			mClsSubSet = New ObleZa.Common.DAP.TLV.DAPTLVBase64Unicode(ADC_SUBSET)
			mClsResType = New ObleZa.Common.DAP.TLV.DAPTLVBase64Unicode(ADC_RESTYPE)
			mClsAnnounce = New ObleZa.Common.DAP.TLV.DAPTLVAsciiInteger(ADC_MUSTANNOUNCE)

			mclsParams = New DAP_AppDefParamList()
			mClsRight = New DAP_AppDefRightList()

		End Sub

#End Region

#Region "    Public Properties"

		Public Overloads ReadOnly Property TAGdec() As Integer
			Get
				Return MyBase.TAGdec
			End Get

		End Property

		Public Overloads ReadOnly Property TAGhex() As String
			Get
				Return MyBase.TAGhex
			End Get
		End Property

		''' <summary>
		''' The getter rebuilds the payload from the fields first, so it reflects the latest
		''' property values. The setter stores the raw payload and then decodes it, overwriting the
		''' fields whose tags appear in it.
		''' </summary>
		Public Overloads Property Value() As String
			Get
				SetValues()
				Return MyBase.Value
			End Get
			Set(ByVal Value As String)
                MyBase.Value = Value
				DecodeData(MyBase.Value)
			End Set
		End Property

		Public Property CmdName() As String
			Get
                Return mClsName.Value
            End Get
			Set(ByVal vData As String)
                mClsName.Value = vData
			End Set
		End Property

		Public Property CmdBibl() As String
			Get
                Return mclsBibl.Value
            End Get
			Set(ByVal vData As String)
				mclsBibl.Value = vData
			End Set
		End Property

		Public Property CmdVersStr() As String
			Get
                Return mclsVers.VersionString
            End Get
			Set(ByVal vData As String)
				mclsVers.VersionString = vData
			End Set
		End Property

		''' <summary>
		''' Setting True clears the start date; setting False does nothing, because only the True
		''' branch acts.
		''' </summary>
		Public Property CmdStartIsEmpty() As Boolean
			Get
				Return mclsStart.IsEmpty
			End Get
			Set(ByVal Value As Boolean)
				If Value Then
					mclsStart.Clear()
				End If
			End Set
		End Property

		Public Property CmdStart() As Date
			Get
                Return mclsStart.Value
            End Get
			Set(ByVal vData As Date)
                mclsStart.Value = vData
			End Set
		End Property

		Public Property CmdEndIsEmpty() As Boolean
			Get
				Return mClsEnd.IsEmpty
			End Get
			Set(ByVal Value As Boolean)
				If Value Then
					mClsEnd.Clear()
				End If
			End Set
		End Property

		Public Property CmdEnd() As Date
			Get
                Return mClsEnd.Value
            End Get
			Set(ByVal vData As Date)
                mClsEnd.Value = vData
			End Set
		End Property

		Public Property CmdSubSet() As String
			Get
                Return mClsSubSet.Value
            End Get
			Set(ByVal Value As String)
                mClsSubSet.Value = Value
			End Set
		End Property

		Public Property ResultType() As String
			Get
                Return mClsResType.Value
            End Get
			Set(ByVal Value As String)
                mClsResType.Value = Value
			End Set
		End Property

		Public Property MustAnnounce() As Integer
			Get
                Return CType(mClsAnnounce.Value, Integer)
            End Get
			Set(ByVal Value As Integer)
                mClsAnnounce.Value = Value
			End Set
		End Property

		Public ReadOnly Property Parameters() As DAP_AppDefParamList
			Get
				Return mclsParams
			End Get
		End Property

		Public ReadOnly Property Rights() As DAP_AppDefRightList
			Get
				Return mClsRight
			End Get
		End Property

#End Region

#Region "    Public Functions"

		''' <summary>
		''' Lets the base parse the outer element, then splits its payload into the fields. The
		''' returned flag is only the base's result; decode failures surface as exceptions from
		''' DecodeData.
		''' </summary>
		Public Overrides Function FromTLV(ByVal Data As String) As Boolean
			Dim Result As Boolean = MyBase.FromTLV(Data)

			DecodeData(MyBase.Value)

			Return Result
		End Function

		''' <summary>
		''' Rebuilds the payload first so the emitted TLV carries the current property values.
		''' </summary>
		Public Overrides Function ToTLV() As String
			SetValues()
			Return MyBase.ToTLV()
		End Function

		Public Overrides Sub Clear()
			MyBase.Clear()
			mClsName.Clear()
			mclsBibl.Clear()
			mclsVers.Clear()
			mclsStart.Clear()
			mClsEnd.Clear()
			mClsSubSet.Clear()
			mClsResType.Clear()
			mClsAnnounce.Clear()
			mclsParams.Clear()
			mClsRight.Clear()
		End Sub

#End Region

#Region "    Private Functions"

		''' <summary>
		''' Concatenates the child elements' TLV text in a fixed order into the base Value. Decoding
		''' does not depend on this order, because DecodeData dispatches by tag.
		''' </summary>
		Private Sub SetValues()
            MyBase.Value = mClsName.ToTLV() & _
                           mclsBibl.ToTLV() & _
                           mclsVers.ToTLV() & _
                           mclsStart.ToTLV() & _
                           mClsEnd.ToTLV() & _
                           mClsSubSet.ToTLV() & _
                           mClsResType.ToTLV() & _
                           mClsAnnounce.ToTLV()
		End Sub

		''' <summary>
		''' Each pass reads the 18-character header at Position to learn the tag, gives the whole
		''' element (header included) to the matching field's FromTLV, and advances to Next.
		''' GetDATAofStream sets Next to -1 once fewer than 18 characters follow the element, which
		''' ends the loop. Example: in a 46-character payload whose first child declares length 10,
		''' Next = 28 and 28 is not above 46 - 18, so a second header is read at 28.
		''' </summary>
		Private Sub DecodeData(ByVal Data As String)

			Dim Position As Integer = 0
			Dim [Next] As Integer = 0
			Dim IsOK As Boolean

            Dim TlvInf As ObleZa.Common.DAP.TLV.DAPTlvInfo = New ObleZa.Common.DAP.TLV.DAPTlvInfo

			While [Next] >= 0

                ' Data must hold at least one full header; an empty or shorter payload makes
                ' Substring throw before any tag is checked.
                TlvInf.GetInfos(Data.Substring(Position, 18))

                Select Case TlvInf.TAGdec

					Case ADC_BIBL
                        mclsBibl.FromTLV(ObleZa.Common.DAP.TLV.TLV_Factory.GetDATAofStream(Data, Position, [Next], IsOK))

					Case ADC_END
						mClsEnd.FromTLV(ObleZa.Common.DAP.TLV.TLV_Factory.GetDATAofStream(Data, Position, [Next], IsOK))

					Case ADC_NAME
                        mClsName.FromTLV(ObleZa.Common.DAP.TLV.TLV_Factory.GetDATAofStream(Data, Position, [Next], IsOK))

					Case ADC_RESTYPE
                        mClsResType.FromTLV(ObleZa.Common.DAP.TLV.TLV_Factory.GetDATAofStream(Data, Position, [Next], IsOK))

					Case ADC_START
                        mclsStart.FromTLV(ObleZa.Common.DAP.TLV.TLV_Factory.GetDATAofStream(Data, Position, [Next], IsOK))

					Case ADC_SUBSET
                        mClsSubSet.FromTLV(ObleZa.Common.DAP.TLV.TLV_Factory.GetDATAofStream(Data, Position, [Next], IsOK))

					Case ADC_VERS
                        mclsVers.FromTLV(ObleZa.Common.DAP.TLV.TLV_Factory.GetDATAofStream(Data, Position, [Next], IsOK))

					Case ADP_LIST
						mclsParams.FromTLV(ObleZa.Common.DAP.TLV.TLV_Factory.GetDATAofStream(Data, Position, [Next], IsOK))

					Case ADR_LIST
                        mClsRight.FromTLV(ObleZa.Common.DAP.TLV.TLV_Factory.GetDATAofStream(Data, Position, [Next], IsOK))

					Case ADC_MUSTANNOUNCE
                        mClsAnnounce.FromTLV(ObleZa.Common.DAP.TLV.TLV_Factory.GetDATAofStream(Data, Position, [Next], IsOK))

					' Any tag outside the known set aborts decoding with an exception, and fields
					' decoded before it keep their new values.
					Case Else
                        Throw New ObleZa.Common.DAP.GeneralExceptions.DAPUnexpectedTypeException("Unexpected TAG. TAG is 0x" & TlvInf.TAGhex, "DAP_AppDefCommand.DecodeData")
				End Select

				' A header that GetInfos rejects stops decoding with an exception rather than
				' leaving Position where it is.
				If IsOK Then
					Position = [Next]
				Else
                    Throw New ObleZa.Common.DAP.GeneralExceptions.DAPPackageDecodeException("A ""TLV_Factory.GetTLVofStream""-call returned a failure-value. (TAG: " & TlvInf.TAGhex & ")", "DAP_AppDefCommand.DecodeData")
				End If

			End While

		End Sub
#End Region

	End Class
End Namespace
