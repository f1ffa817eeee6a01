' Builds and parses a TLV container with tag &H2200 that carries a return code, a return data type
' and a binary data block as child TLVs. Reading Value or calling ToTLV first runs MakeValue to
' write the children into the base value. Setting Value or calling FromTLV passes the base value
' to DecodeData, which replaces the fields from the stream. The mBooIsAscii flag picks the data
' child's encoding on write and is set from the received type byte on read.
Option Compare Binary
Option Explicit On
Option Strict On

Imports ObleZa.Common.DAP.TLV
Imports ObleZa.Common.DAP.GeneralExceptions

Namespace Server
''' <summary>
''' This class represents a single TLV
''' </summary>
Public Class DAPSvrSysResponse
    Inherits DAPTLVAsciiText

    Private mClsRetCode As DAPTLVAsciiInteger
    Private mClsRetDataType As DAPTLVAsciiUnicode

    ''' <summary>
    ''' True writes the data child (tag &amp;H2203) as DAPTLVAsciiBinary, False as
    ''' DAPTLVBase64Binary. It defaults to True and is overwritten by DecodeData.
    ''' </summary>
    Private mBooIsAscii As Boolean
    Private mValue As Byte()


    Public Sub New()
        MyBase.New()
        mClsRetCode = New DAPTLVAsciiInteger
        mClsRetDataType = New DAPTLVAsciiUnicode
        mBooIsAscii = True
        MyBase.TAGdec = &H2200
        mClsRetCode.TAGdec = &H2201
        mClsRetDataType.TAGdec = &H2202
    End Sub

    ''' <summary>
    ''' The flag is assigned after the defaults, so the caller's DataAsAsciiBin replaces the True
    ''' set just above.
    ''' </summary>
    Public Sub New(ByVal RC As Long, ByVal RetDatType As String, ByVal Data As Byte(), ByVal DataAsAsciiBin As Boolean)
        MyBase.New()
        mClsRetCode = New DAPTLVAsciiInteger
        mClsRetDataType = New DAPTLVAsciiUnicode
        mBooIsAscii = True
        MyBase.TAGdec = &H2200
        mClsRetCode.TAGdec = &H2201
        mClsRetDataType.TAGdec = &H2202
        Me.ReturnCode = RC
        Me.SysRetDataType = RetDatType
        mValue = Data
        mBooIsAscii = DataAsAsciiBin
    End Sub

    ''' <summary>
    ''' Shadows rather than Overrides, so a call through a DAPTLVAsciiText reference resets only the
    ''' base part, not the return code, type, data or flag.
    ''' </summary>
    Public Shadows Sub Clear()
        MyBase.Clear()
        Me.mClsRetCode.Clear()
        Me.mClsRetDataType.Clear()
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
    ''' Each read rebuilds the base value from the children, so property changes show up. Each write
    ''' stores the string and then parses it into the fields.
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
    ''' DecodeData runs regardless of the base result, so malformed input can raise an exception
    ''' instead of returning False.
    ''' </summary>
    Public Overloads Function FromTLV(ByVal Data As String) As Boolean
        Dim tmpboo As Boolean = MyBase.FromTLV(Data)
        Me.DecodeData(MyBase.Value)
        Return tmpboo
    End Function

    ''' <summary>
    ''' The value is rebuilt first so the serialized output matches the current properties.
    ''' </summary>
    Public Overloads Function ToTLV() As String
        MyBase.Value = Me.MakeValue()
        Return MyBase.ToTLV()
    End Function

    Public Property ReturnCode() As Long
        Get
            Return Me.mClsRetCode.Value
        End Get
        Set(ByVal value As Long)
            Me.mClsRetCode.Value = value
        End Set
    End Property

    Public Property SysRetDataType() As String
        Get
            Return Me.mClsRetDataType.Value
        End Get
        Set(ByVal value As String)
            Me.mClsRetDataType.Value = value
        End Set
    End Property


    Public Property sysData() As Byte()
        Get
            Return Me.mValue
        End Get
        Set(ByVal value As Byte())
            Me.mValue = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the return code, then the return data type, then the data child. DecodeData accepts
    ''' the children in any order.
    ''' </summary>
    Private Function MakeValue() As String
        Dim tmpstr As String = Me.mClsRetCode.ToTLV & Me.mClsRetDataType.ToTLV
        ' Eval the type of the Data-section
        If mBooIsAscii Then
            Dim tmpTlvBin As New DAPTLVAsciiBinary
            tmpTlvBin.Value = mValue
            tmpTlvBin.TAGdec = &H2203
            tmpstr = tmpstr & tmpTlvBin.ToTLV
        Else
            Dim tmpTlvBin64 As New DAPTLVBase64Binary
            tmpTlvBin64.Value = mValue
            tmpTlvBin64.TAGdec = &H2203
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
        ' tmpendpos, where the next 18-character header is read.
        While (tmpendpos >= 0)
            tmpTlv.GetInfos(Data.Substring(tmpStartpos, &H12))

            ' Decide how to proceed
            Select Case tmpTlv.TAGdec
                Case &H2201 ' Return code
                    Me.mClsRetCode = DirectCast(TLV_Factory.GetTLVofStream(Data, tmpStartpos, tmpendpos, booSuccess), DAPTLVAsciiInteger)
                Case &H2202 ' Return data type
                    Me.mClsRetDataType = DirectCast(TLV_Factory.GetTLVofStream(Data, tmpStartpos, tmpendpos, booSuccess), DAPTLVAsciiUnicode)
                Case &H2203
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
                            Throw New DAPUnexpectedTypeException("Unexpected datatype. Type isn't ""0x4"" or ""0x14"". Type is 0x" & Hex(tmpTlv.BtType), "DAPSvrSysResponse.DecodeData")
                    End Select

                ' A tag outside &H2201 to &H2203 aborts the decode, and fields replaced earlier in
                ' the loop keep their new values.
                Case Else
                    Throw New DAPUnexpectedTypeException("Unexpected TAG. TAG is 0x" & tmpTlv.TAGhex, "DAPSvrSysResponse.DecodeData")
            End Select

            If booSuccess Then
                tmpStartpos = tmpendpos
            Else
                Throw New DAPPackageDecodeException("A ""TLV_Factory.GetTLVofStream""-call returned a failure-value. (TAG: " & tmpTlv.TAGhex & ")", "DAPSvrSysResponse.DecodeData")
            End If
        End While
    End Sub

End Class
End Namespace
