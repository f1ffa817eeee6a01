' Holds one detail entry of a parent record, keyed by two foreign keys and an order number, with
' one slot per value type: integer, decimal, start and end date, string, boolean and binary.
' GetCloneOfMe builds a new instance through the public setters, while SetDataOfSource copies
' another instance's values straight into this one's fields. MakeMyHash writes the fields to a
' stream in a fixed order and returns the SHA-1 digest of those bytes, so items agreeing on every
' hashed field give the same digest.
Imports System.IO
Imports System.Security.Cryptography

Namespace BLA

    Public Class TmxBlaDetails
        Private _ID As Integer

        Private _fkBlIdx As Integer
        Private _fkDetIdx As Integer

        Private _Folge As Integer

        Private _ValInt As Integer
        Private _ValMon As Decimal
        Private _ValDteS As Date
        Private _ValDteE As Date
        Private _ValStrg As String
        Private _ValBool As Boolean
        Private _ValBin As Byte()
        Private _DetType As String

        ''' <summary>
        ''' String and binary slots start empty rather than Nothing, so a fresh item can be hashed
        ''' at once.
        ''' </summary>
        Public Sub New()
            _ValStrg = String.Empty
            _ValBin = {}

            _DetType = String.Empty
        End Sub

        Public Property ID As Integer
            Get
                Return _ID
            End Get
            Set(value As Integer)
                _ID = value
            End Set
        End Property

        Public Property DetType As String
            Get
                Return _DetType
            End Get
            Set(value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string before Trim,
                ' so the setter never stores Nothing: Nothing gives "" and " A1 " gives "A1".
                _DetType = (String.Empty & value).Trim
            End Set
        End Property

        Public Property fkBlIdx As Integer
            Get
                Return _fkBlIdx
            End Get
            Set(value As Integer)
                _fkBlIdx = value
            End Set
        End Property

        Public Property fkDetIdx As Integer
            Get
                Return _fkDetIdx
            End Get
            Set(value As Integer)
                _fkDetIdx = value
            End Set
        End Property

        Public Property Folge As Integer
            Get
                Return _Folge
            End Get
            Set(value As Integer)
                _Folge = value
            End Set
        End Property

        Public Property ValInt As Integer
            Get
                Return _ValInt
            End Get
            Set(value As Integer)
                _ValInt = value
            End Set
        End Property

        Public Property ValMon As Decimal
            Get
                Return _ValMon
            End Get
            Set(value As Decimal)
                _ValMon = value
            End Set
        End Property

        Public Property Von As Date
            Get
                Return _ValDteS
            End Get
            Set(value As Date)
                _ValDteS = value
            End Set
        End Property

        Public Property Bis As Date
            Get
                Return _ValDteE
            End Get
            Set(value As Date)
                _ValDteE = value
            End Set
        End Property

        Public Property ValString As String
            Get
                Return _ValStrg
            End Get
            Set(value As String)
                _ValStrg = (String.Empty & value).Trim
            End Set
        End Property

        Public Property ValBool As Boolean
            Get
                Return _ValBool
            End Get
            Set(value As Boolean)
                _ValBool = value
            End Set
        End Property

        ''' <summary>
        ''' The setter stores the reference as given, Nothing included, which MakeMyHash then skips.
        ''' </summary>
        Public Property ValBin As Byte()
            Get
                Return _ValBin
            End Get
            Set(value As Byte())
                _ValBin = value
            End Set
        End Property

        ''' <summary>
        ''' Returns a new item with every field copied, or Nothing if anything throws; re-trimming
        ''' DetType and ValString in their setters leaves them unchanged.
        ''' </summary>
        Public Function GetCloneOfMe() As TmxBlaDetails
            Try
                Dim RetItem As TmxBlaDetails

                RetItem = New TmxBlaDetails
                With RetItem
                    .ID = _ID
                    .DetType = _DetType

                    .fkBlIdx = _fkBlIdx
                    .fkDetIdx = _fkDetIdx

                    .Folge = _Folge

                    .ValInt = _ValInt

                    .ValMon = _ValMon

                    .Von = _ValDteS
                    .Bis = _ValDteE

                    .ValString = _ValStrg

                    .ValBool = _ValBool
                    ' Only the reference is copied, so clone and original share one byte array and
                    ' a change to its contents shows in both.
                    .ValBin = _ValBin
                End With

                Return RetItem

            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Assigns the fields directly, since values read from Source have already passed its
        ''' setters; returns False for a Nothing source or on an exception.
        ''' </summary>
        Public Function SetDataOfSource(Source As TmxBlaDetails) As Boolean
            Try
                SetDataOfSource = True

                If Source Is Nothing Then
                    SetDataOfSource = False : Exit Function
                End If

                With Source
                    _ID = .ID
                    _DetType = .DetType

                    _fkBlIdx = .fkBlIdx
                    _fkDetIdx = .fkDetIdx

                    _Folge = .Folge

                    _ValInt = .ValInt

                    _ValMon = .ValMon

                    _ValDteS = .Von
                    _ValDteE = .Bis

                    _ValStrg = .ValString

                    _ValBool = .ValBool
                    _ValBin = .ValBin
                End With

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The byte order below defines the digest, so adding, removing or reordering a Write
        ''' changes every item's hash; DetType is not written, so items differing only in DetType
        ''' hash alike.
        ''' </summary>
        Public Function MakeMyHash() As Byte()

            Try
                Dim BinStrm As MemoryStream
                Dim BinWrit As BinaryWriter

                Dim HashCalc As SHA1Managed

                BinStrm = New MemoryStream
                BinWrit = New BinaryWriter(BinStrm)
                MakeMyHash = Nothing
                With BinWrit
                    .Write(_ID)

                    .Write(_fkBlIdx)
                    .Write(_fkDetIdx)

                    .Write(_Folge)

                    .Write(_ValInt)

                    .Write(_ValMon)

                    ' ToBinary packs the ticks with the DateTime Kind, so the same clock time
                    ' marked Local and Utc hashes differently.
                    .Write(_ValDteS.ToBinary)
                    .Write(_ValDteE.ToBinary)

                    .Write(_ValStrg)

                    .Write(_ValBool)

                    ' The array is written raw with no length prefix, and a Nothing array writes
                    ' nothing, so Nothing and an empty array give the same digest.
                    If Not (_ValBin Is Nothing) Then
                        .Write(_ValBin)
                    End If
                End With

                ' After the writes the stream sits at its end; rewinding makes ComputeHash read
                ' all written bytes instead of an empty remainder.
                BinStrm.Position = 0
                HashCalc = New SHA1Managed
                MakeMyHash = HashCalc.ComputeHash(BinStrm)

                BinWrit.Close()
                BinStrm.Dispose()

            Catch ex As Exception
                ' On failure an empty array is returned, not Nothing, so a length of zero marks
                ' the failure.
                MakeMyHash = New Byte() {}
            End Try
        End Function

    End Class

End Namespace
