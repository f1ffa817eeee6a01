' Splits a byte stream of consecutive tag-length-value items into per-item checker objects and
' gathers all their error messages in one list. AnalyseData walks the bytes and cuts each item
' (tag byte, length byte, value bytes) into its own Base64 string. It hands that string to a new
' QuavitoTimCheckObj's CheckData, then copies the DataErrors of that object and of its direct
' DataObj children into a flat collection. The partial QuavitoTimCheckObj part holds the tag-name
' table, the decoded value fields and MakeContainer, which applies the same slicing to a
' container's value bytes. Results are read after each call through Items, DataErrCol and the
' exception properties.
Imports System.Text
Imports System.Collections.Generic
Imports Weltenor.Common.TimTlv.IxlaLinObjHelper
Imports Weltenor.Common.TimTlv.QuavitoTimCheckObj

''' <summary>
''' Holds the outcome of the last successful-or-failed byte analysis; each byte-array call replaces
''' the items and the error list, so results of an earlier run are not kept.
''' </summary>
Public Class QuavitoTimDataCheck
    Private _Items As New Collection
    ''' <summary>
    ''' Cleared at the start of each analysis and set only when one fails, which is what
    ''' HasException reports.
    ''' </summary>
    Private _LastExpt As Exception = Nothing
    Private _ErrorCol As New Collection
    ''' <summary>
    ''' Base64 entry point: invalid Base64 is caught here and reported as False with the exception
    ''' in LastException, and Items and DataErrCol from any earlier run stay as they were.
    ''' </summary>
    Public Function AnalyseData(ByVal Data As String) As Boolean
        Try
            _LastExpt = Nothing
            Dim _BtsData() As Byte = Convert.FromBase64String(Data)
            Return AnalyseData(_BtsData)
         Catch ex As Exception
            _LastExpt = ex
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Each item is read as a tag byte at _CntPos, a length byte at _CntPos + 1 and then that many
    ''' value bytes. Returns True unless an exception occurs; an array shorter than two bytes makes
    ''' Data(1) throw, so the call returns False with Items set to Nothing.
    ''' </summary>
    Public Function AnalyseData(ByVal Data() As Byte) As Boolean
        Try
            AnalyseData = True
            _LastExpt = Nothing
            _Items = New Collection
            Dim _Pos As Int32 = 1
            Dim _CntPos As Int32 = 0
            Dim _LenOfData As Int32
            Dim _StrData As String
            Dim _QuavitoChkObj As QuavitoTimCheckObj
            Dim bFinish As Boolean = False
            _ErrorCol = New Collection
            Do
                _LenOfData = Data(_Pos)
                _StrData = String.Empty
                ' An item that reaches or runs past the end takes all remaining bytes and ends the
                ' loop, so a truncated last item is still checked rather than skipped. Example
                ' with 7 bytes C1 02 x y C8 01 z: the first item gives 0+2+2=4 < 7 and a 4-byte
                ' slice; the second starts at 4, 4+1+2=7 >= 7, so the last 3 bytes are taken and
                ' bFinish is set.
                If (_CntPos + _LenOfData + 2) >= Data.Length Then
                    _StrData = Convert.ToBase64String(Data, _CntPos, Data.Length - _CntPos)
                    bFinish = True
                Else
                    _StrData = Convert.ToBase64String(Data, _CntPos, _LenOfData + 2)
                End If
                _QuavitoChkObj = New QuavitoTimCheckObj
                _QuavitoChkObj.CheckData(_StrData)
                _Items.Add(_QuavitoChkObj)
                ' Advance past tag, length and value; _Pos must follow _CntPos because it points
                ' at the next item's length byte.
                _CntPos += 2 + _LenOfData
                _Pos = _CntPos + 1
                ' Each message is prefixed with its code right-aligned to three characters, e.g.
                ' code 6 gives "  6 ..." and code 106 gives "106 ...".
                For Each _Err As Int32 In _QuavitoChkObj.DataErrors.Keys
                    _ErrorCol.Add(_Err.ToString.PadLeft(3) & " " & _QuavitoChkObj.DataErrors(_Err))
                Next
                ' Only direct children of a container are scanned here; errors recorded on deeper
                ' nesting levels are not copied into the list.
                If _QuavitoChkObj.DataObj Is Nothing = False Then
                    For Each _conitem As QuavitoTimCheckObj In _QuavitoChkObj.DataObj
                        For Each _Err As Int32 In _conitem.DataErrors.Keys
                            _ErrorCol.Add(_Err.ToString.PadLeft(3) & " " & _conitem.DataErrors(_Err))
                        Next
                    Next
                End If

            Loop Until _CntPos >= Data.Length Or bFinish
        Catch ex As Exception
            _LastExpt = ex
            ' On failure Items becomes Nothing while DataErrCol keeps whatever was collected
            ' before the exception.
            _Items = Nothing
            Return False
        End Try

    End Function
    Public ReadOnly Property Items() As Collection
        Get
            Return _Items
        End Get
    End Property
    Public ReadOnly Property DataErrCol() As Collection
        Get
            Return _ErrorCol
        End Get
    End Property
    Public ReadOnly Property HasException() As Boolean
        Get
            Return _LastExpt Is Nothing = False
        End Get
    End Property
    Public ReadOnly Property LastException() As Exception
        Get
            Return _LastExpt
        End Get
    End Property

End Class
Partial Public Class QuavitoTimCheckObj
    ''' <summary>
    ''' Value kinds a checked item can be classified as; NotValid is pinned to 99 while the others
    ''' number from 0 upward in declaration order.
    ''' </summary>
    Public Enum QuavitoTimChckValType
        Unknown
        Binary
        ASCII
        BCDU
        BCDS
        [Date]
        Time
        TlvFlag
        TlvObject
        BinaryNbr
        NotValid = 99
    End Enum

    Private _DataTypes As Dictionary(Of String, String)
    Private _Data As Byte()
    Private _DataErr As New Dictionary(Of Int32, String)
    Private _TagHex As String = String.Empty
    Private _TagTypeName As String = String.Empty
    Private _Datalen As Int32 = 0
    Private _TagLen As Int32 = 0
    Private _DataType As QuavitoTimChckValType = QuavitoTimChckValType.Unknown
    Private _DataStr As String = String.Empty
    ''' <summary>
    ''' Assigning Nothing to a Decimal or UInt32 gives 0, so these numeric fields read 0 until set.
    ''' </summary>
    Private _DataDec As Decimal = Nothing
    Private _DataInt32 As Int32 = 0
    Private _DataUInt32 As UInt32 = Nothing
    Private _DataObj As Collection
    Private _DataDte As Date
    Public ReadOnly Property Tag() As String
        Get
            Return _TagHex
        End Get
    End Property
    Public ReadOnly Property TagTypeName() As String
        Get
            Return _TagTypeName
        End Get
    End Property
    Public ReadOnly Property DataLen() As Int32
        Get
            Return _Datalen
        End Get
    End Property
    Public ReadOnly Property TagLen() As Int32
        Get
            Return _TagLen
        End Get
    End Property
    Public ReadOnly Property DataType() As QuavitoTimChckValType
        Get
            Return _DataType
        End Get
    End Property
    Public ReadOnly Property DataStr() As String
        Get
            Return _DataStr
        End Get
    End Property
    Public ReadOnly Property DataDec() As Decimal
        Get
            Return _DataDec
        End Get
    End Property
    Public ReadOnly Property DataDate() As Date
        Get
            Return _DataDte
        End Get
    End Property
    Public ReadOnly Property DataInt32() As Int32
        Get
            Return _DataInt32
        End Get
    End Property
    Public ReadOnly Property DataUInt32() As UInt32
        Get
            Return _DataUInt32
        End Get
    End Property
    Public ReadOnly Property DataObj() As Collection
        Get
            Return _DataObj
        End Get
    End Property
    Public ReadOnly Property DataErrors() As Dictionary(Of Int32, String)
        Get
            Return _DataErr
        End Get
    End Property
    Public Sub New()
        Init()
    End Sub
    ''' <summary>
    ''' Builds the lookup from a tag written as two upper-case hex digits to its display name.
    ''' Dictionary.Add throws on a repeated key, so listing a tag twice would make every constructor
    ''' call fail.
    ''' </summary>
    Private Sub Init()
        _DataTypes = New Dictionary(Of String, String)
        With _DataTypes
            .Add("9E", "TIM signature")
            .Add("A0", "TAXI shift licencenumber")
            .Add("A1", "TAXI shift drivernumber")
            .Add("A5", "TAXI shift total km")
            .Add("A6", "TAXI shift total km occupied")
            .Add("A7", "TAXI shift total trips")
            .Add("A8", "TAXI shift supplements")
            .Add("A9", "TAXI shift total turnover")
            .Add("AD", "TAXI shift startdate")
            .Add("AE", "TAXI shift starttime")

            .Add("B0", "TAXI trip km occupied")
            .Add("B1", "TAXI trip turnover V.A.T. 1")
            .Add("B2", "TAXI trip turnover V.A.T. 2")
            .Add("B3", "TAXI trip turnover V.A.T. 3")
            .Add("B4", "TAXI trip turnover V.A.T. 4")
            .Add("B5", "TAXI trip turnover V.A.T. 5")
            .Add("B6", "TAXI trip turnover V.A.T. 6")

            .Add("BD", "TAXI trip startdate")
            .Add("BE", "TAXI trip starttime")

            .Add("C0", "TIM lifecycle")
            .Add("C1", "TIM serialnumber")
            .Add("C2", "TIM version")
            .Add("C3", "TIM transportpin")
            .Add("C4", "TIM taxpayerID")
            .Add("C5", "TIM taxpayerID-number")
            .Add("C6", "TIM operator")
            .Add("C7", "TIM hashcode transaction items")
            .Add("C8", "TIM currency-code")
            .Add("C9", "TIM flag excl. tax")
            .Add("CA", "TIM flag training")
            .Add("CB", "TIM sequencenr. transaction")

            .Add("CC", "TIM sequencenr. report")
            .Add("CD", "TIM date")
            .Add("CE", "TIM time")
            .Add("CF", "TIM month (offset)")
            .Add("D0", "TIM first month of periode")
            .Add("D1", "TIM last month of periode")
            .Add("D2", "TIM seq.nr. first trans. of periode")
            .Add("D3", "TIM seq.nr. last trans. of periode")
            .Add("D4", "TIM Hashcode report")

            .Add("D8", "TIM turnover")
            .Add("D9", "TIM negative turnover")
            .Add("DA", "TIM V.A.T.")
            .Add("DB", "TIM V.A.T.-rate")
            .Add("DC", "TIM Transactioncounter")
            .Add("DD", "TIM Flag rollover turnover")
            .Add("DE", "TIM Flag change V.A.T.-rate")

            .Add("E1", "TIM Container 1")
            .Add("E2", "TIM Container 2")
            .Add("E3", "TIM Container 3")
            .Add("E4", "TIM Container 4")
            .Add("E5", "TIM Container 5")
            .Add("E6", "TIM Container 6")
            .Add("E7", "TIM Container thirdparty")
            .Add("E8", "TIM Container deliverynote")
            .Add("E9", "TIM Container traning")
        End With
    End Sub
    ''' <summary>
    ''' Splits a container's Base64-encoded value into child items with the same tag/length/value
    ''' slicing as AnalyseData, checking each child with a new QuavitoTimCheckObj. A child that
    ''' fails CheckData is still added to Result and records error 106 on this object; only an
    ''' exception, such as a value under two bytes, sets Result to Nothing and returns False.
    ''' </summary>
    Private Function MakeContainer(ByVal xData As String, ByRef Result As Collection) As Boolean
        Try
            MakeContainer = True
            Result = New Collection
            Dim _Data As Byte() = Convert.FromBase64String(xData)
            Dim _Pos As Int32 = 1, _LastPos As Int32 = 0
            Dim _ItemLen As Int32, _Itm As QuavitoTimCheckObj
            Dim _TimItm As String
            Dim bFinish As Boolean = False
            Do
                _ItemLen = _Data(_Pos)
                _TimItm = String.Empty
                ' Same end rule as AnalyseData: an item that reaches the end takes all remaining
                ' bytes and stops the loop.
                If (_LastPos + _ItemLen + 2) >= _Data.Length Then
                    _TimItm = Convert.ToBase64String(_Data, _LastPos, _Data.Length - _LastPos)
                    bFinish = True
                Else
                    _TimItm = Convert.ToBase64String(_Data, _LastPos, _ItemLen + 2)
                End If
                _Itm = New QuavitoTimCheckObj
                If _Itm.CheckData(_TimItm) = False Then
                    ' Codes are dictionary keys, so further failing children keep a single entry
                    ' for this code.
                    _DataErr(106) = "Container-Item conversion error!"
                End If
                Result.Add(_Itm)
                _LastPos += 2 + _ItemLen
                _Pos = _LastPos + 1
            Loop Until _LastPos >= _Data.Length Or bFinish
        Catch ex As Exception
            Result = Nothing
            Return False
        End Try

     End Function
End Class
