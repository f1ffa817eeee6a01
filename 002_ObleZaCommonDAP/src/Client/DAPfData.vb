' Wraps a file-data record as an ASCII-text TLV whose value is itself a chain of child TLVs:
' target type, total byte count, start byte, end byte, then the binary data. To write, callers set
' the properties and read Value or ToTLV; the Value getter concatenates the children's ToTLV
' output and stores it in the base value. To read, FromTLV or the Value setter hand the base value
' to DecodeData, which splits it by tag back into the fields, mValue and the ASCII/Base64 flag.
Imports ObleZa.Common.DAP.TLV

Namespace Client
<Serializable> _
Public Class DAPfData : Inherits ObleZa.Common.DAP.TLV.DAPTLVAsciiText

    Private mClsTargetType As New DAPTLVAsciiUnicode
    Private mClsBytesTotal As New DAPTLVAsciiInteger
    Private mClsByteStart As New DAPTLVAsciiInteger
    Private mClsByteEnd As New DAPTLVAsciiInteger
    Private mClsDData As New DAPTLVUniversal
    Private mBooIsAsciiData As Boolean = True   ' Wird bei Übernahme als TLV festgesetzt und bestimmt den TLV-Typ des Binär-Wertes beim Value.Get

    Private mValue As Byte()    ' Variable zum Speicher der kompletten Dateidaten

    ''' <summary>
    ''' Sets the outer tag and each child's tag. DecodeData dispatches on these same numbers, so
    ''' changing one here needs the matching Case changed too.
    ''' </summary>
    Public Sub New()

        MyBase.TAGdec = 4384

        mClsTargetType.TAGdec = 4417
        mClsBytesTotal.TAGdec = 4385
        mClsByteStart.TAGdec = 4386
        mClsByteEnd.TAGdec = 4387
        mClsDData.TAGdec = 4388

    End Sub

    ''' <summary>
    ''' Re-declared read-only, so code holding a DAPfData reference cannot change the tag fixed in
    ''' the constructor.
    ''' </summary>
    Public ReadOnly Property TAGdec As Integer
        Get
            Return MyBase.TAGdec
        End Get
    End Property
    Public ReadOnly Property TAGhex As String
        Get
            Return MyBase.TAGhex
        End Get
    End Property

    Public Overrides Property Value As String
        Get

            ' A new element is built on each read so its Datatype follows the current flag; for
            ' example, after BinDataAsAscii = False the data is written as Base64 binary.
            mClsDData = New DAPTLVUniversal
            mClsDData.TAGdec = 4388
            If mBooIsAsciiData Then
                mClsDData.Datatype = ObleZa.Common.DAP.TLV.DapTlvDataTypes.AsciiBinary
            Else
                mClsDData.Datatype = ObleZa.Common.DAP.TLV.DapTlvDataTypes.AscBase64Binary
            End If
            mClsDData.Value = mValue

            ' The getter always writes this order; DecodeData dispatches by tag, so it does not
            ' depend on the order.
            Dim strReturn As String = mClsTargetType.ToTLV _
                                        & mClsBytesTotal.ToTLV _
                                        & mClsByteStart.ToTLV _
                                        & mClsByteEnd.ToTLV
            strReturn &= mClsDData.ToTLV

            MyBase.Value = strReturn

            Return strReturn

        End Get
        Set(ByVal value As String)

            MyBase.Value = value

            DecodeData(value)

        End Set
    End Property

    Public Overrides Function ToTLV() As String

        ' Reading Value rebuilds the payload into MyBase.Value; without this, MyBase.ToTLV would
        ' wrap whatever payload was stored last.
        Dim strAll As String = Value

        Return MyBase.ToTLV

    End Function

    Public Overrides Function FromTLV(ByVal Data As String) As Boolean

        ' The base parses the outer TLV and its result is returned; DecodeData can still throw on
        ' a malformed payload.
        FromTLV = MyBase.FromTLV(Data)

        DecodeData(MyBase.Value)

    End Function

    Public Property TargetType As String
        Get
            Return mClsTargetType.Value
        End Get
        Set(ByVal value As String)
            mClsTargetType.Value = value
        End Set
    End Property


    Public Property BytesTotal As Long
        Get
            Return mClsBytesTotal.Value
        End Get
        Set(ByVal value As Long)
            ' A negative value clears the element instead of storing it; for example, BytesTotal =
            ' -1 leaves the element cleared.
            If value < 0 Then
                mClsBytesTotal.Clear()
            Else
                mClsBytesTotal.Value = value
            End If
        End Set
    End Property


    Public Property ByteStart As Long
        Get
            Return mClsByteStart.Value
        End Get
        Set(ByVal value As Long)
            If value < 0 Then
                mClsByteStart.Clear()
            Else
                mClsByteStart.Value = value
            End If
        End Set
    End Property


    Public Property ByteEnd As Long
        Get
            Return mClsByteEnd.Value
        End Get
        Set(ByVal value As Long)
            If value < 0 Then
                mClsByteEnd.Clear()
            Else
                mClsByteEnd.Value = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The bytes are only encoded when Value or ToTLV runs, so changes made here show up in the
    ''' next of those calls.
    ''' </summary>
    Public Property BinaryData As Byte()
        Get
            Return mValue
        End Get
        Set(ByVal value As Byte())
            mValue = value
        End Set
    End Property

    Public Property BinDataAsAscii As Boolean
        Get
            Return mBooIsAsciiData
        End Get
        Set(ByVal value As Boolean)
            mBooIsAsciiData = value
        End Set
    End Property

#Region "Lokale Funktionen"
    ''' <summary>
    ''' Reads an 18-character header at intStart to get the tag, lets TLV_Factory read that element,
    ''' and continues at intNext. The loop only ends when intNext is negative or an exception is
    ''' thrown.
    ''' </summary>
    Private Sub DecodeData(ByVal Data As String)

        Dim clsInfo As DAPTlvInfo
        Dim intStart As Integer = 0, intNext As Integer = 0
        Dim booLesen As Boolean
        Dim intCount As Integer = 0

        clsInfo = New DAPTlvInfo

        ' Cleared first so that an element missing from Data does not keep an old value. mValue
        ' and the flag are not reset, so they keep their values when no data element appears.
        mClsTargetType.Clear()
        mClsByteEnd.Clear()
        mClsByteStart.Clear()
        mClsBytesTotal.Clear()

        Do While intNext >= 0
            ' Fewer than 18 characters left at intStart, including an empty Data, makes Substring
            ' throw ArgumentOutOfRangeException.
            clsInfo.GetInfos(Data.Substring(intStart, 18))
            Select Case clsInfo.TAGdec

                Case 4417
                    mClsTargetType.Clear()
                    mClsTargetType = TLV_Factory.GetTLVofStream(Data, intStart, intNext, booLesen)

                Case 4385
                    mClsBytesTotal = TLV_Factory.GetTLVofStream(Data, intStart, intNext, booLesen)

                Case 4386
                    mClsByteStart = TLV_Factory.GetTLVofStream(Data, intStart, intNext, booLesen)

                Case 4387
                    mClsByteEnd = TLV_Factory.GetTLVofStream(Data, intStart, intNext, booLesen)

                Case 4388
                    ' Counted from &HA0, type 4 (&HA4) is ASCII binary and 20 (&HB4) is Base64 binary. The flag is kept so
                    ' the Value getter re-encodes with the same type.
                    Select Case clsInfo.BtType - &HA0
                        Case 4
                            Dim clsLokAscii As DAPTLVAsciiBinary = TLV_Factory.GetTLVofStream(Data, intStart, intNext, booLesen)
                            mBooIsAsciiData = True
                            mValue = clsLokAscii.Value
                        Case 20
                            Dim clsLokAscii As DAPTLVBase64Binary = TLV_Factory.GetTLVofStream(Data, intStart, intNext, booLesen)
                            mBooIsAsciiData = False
                            mValue = clsLokAscii.Value
                        Case Else
                            ' Any other type stops decoding; for example, BtType &HA5 gives 5 and
                            ' the message shows 0xA5.
                            Throw New ObleZa.Common.DAP.GeneralExceptions.DAPUnexpectedTypeException("Unexpected datatype. Type isn't ""0x4"" or ""0x14"". Type is 0x" & Hex(clsInfo.BtType), "DAPfData.DecodeData")
                    End Select

                ' Unknown tags are still read so the position moves past them, and then they are
                ' discarded.
                Case Else
                    TLV_Factory.GetTLVofStream(Data, intStart, intNext, booLesen)
            End Select

            ' A failed read aborts the decode, but fields already assigned in this pass keep their
            ' new values.
            If booLesen Then
                intStart = intNext
            Else
                Throw New ObleZa.Common.DAP.GeneralExceptions.DAPPackageDecodeException("A ""TLV_Factory.GetTLVofStream""-call returned a failure-value. (TAG: " & clsInfo.TAGhex & ")", "DAPfData.DecodeData")
            End If

        Loop

    End Sub
#End Region

End Class

End Namespace
