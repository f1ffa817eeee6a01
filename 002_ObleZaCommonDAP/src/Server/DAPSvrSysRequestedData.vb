' Builds and parses a TLV container with tag &H2300. Its value is a run of child TLVs: a requested
' data type, a cryption number, total/start/end byte counts and a binary data block. Reading Value
' or calling ToTLV first runs MakeValue, which writes the children into the base value. Setting
' Value or calling FromTLV hands the base value to DecodeData, which walks the child headers and
' replaces the fields. The mBooIsAscii flag links both directions: it picks the data child's
' encoding on write and is set from the received type byte on read.
Option Compare Binary
Option Explicit On
Option Strict On

Imports ObleZa.Common.DAP.TLV
Imports ObleZa.Common.DAP.GeneralExceptions

Namespace Server
''' <summary>
''' This class represents a single TLV
''' </summary>
Public Class DAPSvrSysRequestedData
    Inherits DAPTLVAsciiText

    ''' <summary>
    ''' Child TLVs that travel inside the container value, tagged &amp;H2301 to &amp;H2305 by the
    ''' constructors. DecodeData replaces each one with the object parsed from the stream, so after
    ''' a decode they are no longer the instances created here.
    ''' </summary>
    Private mClsReqDataType As DAPTLVAsciiUnicode
    Private mClsDataCrypt As DAPTLVAsciiInteger
    Private mClsBytesTotal As DAPTLVAsciiInteger
    Private mClsByteStart As DAPTLVAsciiInteger
    Private mClsByteEnd As DAPTLVAsciiInteger

    ''' <summary>
    ''' Picks the encoding of the data child (tag &amp;H2306): True writes DAPTLVAsciiBinary, False
    ''' writes DAPTLVBase64Binary. It defaults to True and is overwritten by DecodeData from the
    ''' received type byte.
    ''' </summary>
    Private mBooIsAscii As Boolean
    Private mValue As Byte()


    Public Sub New()
        MyBase.New()
        mClsReqDataType = New DAPTLVAsciiUnicode
        mClsDataCrypt = New DAPTLVAsciiInteger
        mClsBytesTotal = New DAPTLVAsciiInteger
        mClsByteStart = New DAPTLVAsciiInteger
        mClsByteEnd = New DAPTLVAsciiInteger

        mBooIsAscii = True
        MyBase.TAGdec = &H2300
        mClsReqDataType.TAGdec = &H2301
        mClsDataCrypt.TAGdec = &H2302
        mClsBytesTotal.TAGdec = &H2303
        mClsByteStart.TAGdec = &H2304
        mClsByteEnd.TAGdec = &H2305
    End Sub

    ''' <summary>
    ''' Values go through the property setters. A negative ByteStart, ByteEnd or BytesTotal leaves
    ''' that child cleared, and a negative DataCryption becomes 0. The flag is assigned last, so the
    ''' caller's choice replaces the True default.
    ''' </summary>
    Public Sub New(ByVal RetDatType As String, ByVal DataCryption As Long, ByVal BytesTotal As Long, ByVal ByteStart As Long, ByVal ByteEnd As Long, ByVal Data As Byte(), ByVal DataAsAsciiBin As Boolean)
        MyBase.New()
        mClsReqDataType = New DAPTLVAsciiUnicode
        mClsDataCrypt = New DAPTLVAsciiInteger
        mClsBytesTotal = New DAPTLVAsciiInteger
        mClsByteStart = New DAPTLVAsciiInteger
        mClsByteEnd = New DAPTLVAsciiInteger

        mBooIsAscii = True
        MyBase.TAGdec = &H2300
        mClsReqDataType.TAGdec = &H2301
        mClsDataCrypt.TAGdec = &H2302
        mClsBytesTotal.TAGdec = &H2303
        mClsByteStart.TAGdec = &H2304
        mClsByteEnd.TAGdec = &H2305

        Me.ReqTargetType = RetDatType
        Me.DataCrption = DataCryption
        Me.BytesTotal = BytesTotal
        Me.ByteStart = ByteStart
        Me.ByteEnd = ByteEnd
        mValue = Data
        mBooIsAscii = DataAsAsciiBin
    End Sub

    ''' <summary>
    ''' Shadows rather than Overrides, so a call made through a DAPTLVAsciiText reference clears
    ''' only the base part and leaves the children, data and flag as they were.
    ''' </summary>
    Public Shadows Sub Clear()
        MyBase.Clear()
        Me.mClsReqDataType.Clear()
        Me.mClsDataCrypt.Clear()

        Me.mClsByteEnd.Clear()
        Me.mClsByteStart.Clear()
        Me.mClsBytesTotal.Clear()

        mValue = Nothing
        mBooIsAscii = True
    End Sub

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
    ''' Each read rebuilds the base value from the current children, so it reflects the latest
    ''' property changes. Each write stores the string and then parses it, replacing the child
    ''' fields and the data block.
    ''' </summary>
    Public Overloads Property Value() As String
        Get
            MyBase.Value = MakeValue()
            Return MyBase.Value
        End Get
        Set(ByVal value As String)
            MyBase.Value = value
            Me.DecodeData(value)
        End Set
    End Property

    ''' <summary>
    ''' DecodeData runs even when the base parse returns False, so a bad input can end in a decode
    ''' exception instead of the returned flag.
    ''' </summary>
    Public Overloads Function FromTLV(ByVal Data As String) As Boolean
        Dim tmpboo As Boolean = MyBase.FromTLV(Data)
        Me.DecodeData(MyBase.Value)
        Return tmpboo
    End Function

    ''' <summary>
    ''' The value is rebuilt from the children first; otherwise the output would carry whatever
    ''' value was last set or decoded.
    ''' </summary>
    Public Overloads Function ToTLV() As String
        MyBase.Value = Me.MakeValue()
        Return MyBase.ToTLV()
    End Function


    Public Property ReqTargetType() As String
        Get
            Return Me.mClsReqDataType.Value
        End Get
        Set(ByVal value As String)
            Me.mClsReqDataType.Value = value
        End Set
    End Property

    Public Property BytesTotal() As Long
        Get
            Return Me.mClsBytesTotal.Value
        End Get
        Set(ByVal value As Long)
            ' Clear data if negative numbers
            If (value < 0) Then
                Me.mClsBytesTotal.Clear()
            Else
                Me.mClsBytesTotal.Value = value
            End If
        End Set
    End Property

    Public Property ByteStart() As Long
        Get
            Return Me.mClsByteStart.Value
        End Get
        Set(ByVal value As Long)
            ' Clear data if negative numbers
            If (value < 0) Then
                Me.mClsByteStart.Clear()
            Else
                Me.mClsByteStart.Value = value
            End If
        End Set
    End Property

    Public Property ByteEnd() As Long
        Get
            Return Me.mClsByteEnd.Value
        End Get
        Set(ByVal value As Long)
            ' Clear data if negative numbers
            If (value < 0) Then
                Me.mClsByteEnd.Clear()
            Else
                Me.mClsByteEnd.Value = value
            End If
        End Set
    End Property

    Public Property DataCrption() As Long
        Get
            Return Me.mClsDataCrypt.Value
        End Get
        Set(ByVal value As Long)
            ' If negative-number set data=0
            If (value < 0) Then
                Me.mClsDataCrypt.Value = 0
            Else
                Me.mClsDataCrypt.Value = value
            End If
        End Set
    End Property

    Public Property sysRData() As Byte()
        Get
            Return Me.mValue
        End Get
        Set(ByVal value As Byte())
            Me.mValue = value
        End Set
    End Property

    Public Property BinDataAsAscii() As Boolean
        Get
            Return Me.mBooIsAscii
        End Get
        Set(ByVal value As Boolean)
            Me.mBooIsAscii = value
        End Set
    End Property

    ''' <summary>
    ''' Children are written in a fixed order: type, cryption, total, start, end, then the data
    ''' child. DecodeData does not rely on this order.
    ''' </summary>
    Private Function MakeValue() As String
        Dim tmpstr As String = Me.mClsReqDataType.ToTLV & Me.mClsDataCrypt.ToTLV & Me.mClsBytesTotal.ToTLV & Me.mClsByteStart.ToTLV & Me.mClsByteEnd.ToTLV
        ' Eval the type of the Data-section
        If mBooIsAscii Then
            Dim tmpTlvBin As New DAPTLVAsciiBinary
            tmpTlvBin.Value = mValue
            tmpTlvBin.TAGdec = &H2306
            tmpstr = tmpstr & tmpTlvBin.ToTLV
        Else
            Dim tmpTlvBin64 As New DAPTLVBase64Binary
            tmpTlvBin64.Value = mValue
            tmpTlvBin64.TAGdec = &H2306
            tmpstr = tmpstr & tmpTlvBin64.ToTLV
        End If
        Return tmpstr
    End Function

    Private Sub DecodeData(ByVal Data As String)
        Dim tmpStartpos As Integer = 0
        Dim tmpendpos As Integer = 0
        Dim booSuccess As Boolean
        Dim intOwnStartEnd As Integer = 0

        ' Read the first/next TLV
        Dim tmpTlv As New DAPTlvInfo
        ' Runs until tmpendpos turns negative. Each successful read moves tmpStartpos to
        ' tmpendpos, so the next header read starts right after the previous child.
        While (tmpendpos >= 0)
            ' The next 18 (&H12) characters are passed to GetInfos to get tag and type before the
            ' full child is read. Fewer than 18 remaining characters make Substring throw
            ' ArgumentOutOfRangeException.
            tmpTlv.GetInfos(Data.Substring(tmpStartpos, &H12))

            ' Decide how to proceed
            Select Case tmpTlv.TAGdec
                ' Tags may arrive in any order. A repeated tag overwrites the earlier child, and a
                ' tag that never arrives leaves the existing field unchanged.
                Case &H2301 ' Requested data type
                    Me.mClsReqDataType = DirectCast(TLV_Factory.GetTLVofStream(Data, tmpStartpos, tmpendpos, booSuccess), DAPTLVAsciiUnicode)
                Case &H2302 ' Data cryption
                    Me.mClsDataCrypt = DirectCast(TLV_Factory.GetTLVofStream(Data, tmpStartpos, tmpendpos, booSuccess), DAPTLVAsciiInteger)


                Case &H2303 ' Bytes total
                    Me.mClsBytesTotal = DirectCast(TLV_Factory.GetTLVofStream(Data, tmpStartpos, tmpendpos, booSuccess), DAPTLVAsciiInteger)

                Case &H2304 ' Byte start
                    Me.mClsByteStart = DirectCast(TLV_Factory.GetTLVofStream(Data, tmpStartpos, tmpendpos, booSuccess), DAPTLVAsciiInteger)

                Case &H2305 ' Byte end
                    Me.mClsByteEnd = DirectCast(TLV_Factory.GetTLVofStream(Data, tmpStartpos, tmpendpos, booSuccess), DAPTLVAsciiInteger)

                Case &H2306
                    ' Eval the type of the Data-section
                    Select Case tmpTlv.BtType - &HA0
                        Case CByte(&H4)
                            Dim tmpTlvBin As DAPTLVAsciiBinary = DirectCast(TLV_Factory.GetTLVofStream(Data, tmpStartpos, tmpendpos, booSuccess), DAPTLVAsciiBinary)
                            mBooIsAscii = True
                            mValue = tmpTlvBin.Value
                        Case CByte(&H14)
                            Dim tmpTlvBin64 As DAPTLVBase64Binary = DirectCast(TLV_Factory.GetTLVofStream(Data, tmpStartpos, tmpendpos, booSuccess), DAPTLVBase64Binary)
                            mBooIsAscii = False
                            mValue = tmpTlvBin64.Value
                        Case Else
                            Throw New DAPUnexpectedTypeException("Unexpected datatype. Type isn't ""0x4"" or ""0x14"". Type is 0x" & Hex(tmpTlv.BtType), "DAPSvrSysRequestedData.DecodeData")
                    End Select

                ' Any tag outside &H2301 to &H2306 aborts the whole decode, and fields already
                ' replaced earlier in the loop stay replaced.
                Case Else
                    Throw New DAPUnexpectedTypeException("Unexpected TAG. TAG is 0x" & tmpTlv.TAGhex, "DAPSvrSysRequestedData.DecodeData")
            End Select

            If booSuccess Then
                tmpStartpos = tmpendpos
            Else
                Throw New DAPPackageDecodeException("A ""TLV_Factory.GetTLVofStream""-call returned a failure-value. (TAG: " & tmpTlv.TAGhex & ")", "DAPSvrSysRequestedData.DecodeData")
            End If
        End While
    End Sub

End Class
End Namespace
