' Defines three serializable data holders for borrowed vehicles: a typed list of vehicle entries,
' a single address with display flags, and a client/vehicle record that owns a keyed set of
' addresses. Each class copies itself by a BinaryFormatter round trip through memory, can export
' that same byte stream as Base64, and rebuilds an instance from Base64, bytes or a stream through
' shared Deserial overloads. A string from MyCloneStrB64 is meant to be fed back into the matching
' Deserial. Nearly every member catches its own exceptions and reports failure as False, Nothing
' or String.Empty rather than throwing.
Imports System
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Namespace BorrowCabs
	''' <summary>
	''' Typed list over CollectionBase; its members turn list exceptions into a False or Nothing
	''' result instead of raising them to the caller.
	''' </summary>
	<Serializable()> _
	Public Class TmxBorrowCabInfoCol
		Inherits CollectionBase
        Private Const cTAGID As Integer = 202240
		Private _thrdObj As New Object

		''' <summary>
		''' Returns False, not an exception, when the underlying list rejects the item.
		''' </summary>
		Public Function Add(ByVal Vehicle As TmxBorrowCabInfoItem) As Boolean
			Try
				List.Add(Vehicle)
				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Removes the first entry equal to the given item.
		''' </summary>
		Public Function Remove(ByVal Vehicle As TmxBorrowCabInfoItem) As Boolean
			Try
				List.Remove(Vehicle)
				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' An index outside 0 to Count - 1 makes RemoveAt throw, which yields False here.
		''' </summary>
		Public Function Remove(ByVal Index As Integer) As Boolean
			Try
				List.RemoveAt(Index)
				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Zero-based; an out-of-range index gives Nothing instead of an exception.
		''' </summary>
		Default Public ReadOnly Property Item(ByVal Index As Integer) As TmxBorrowCabInfoItem
			Get
				Try
					Return DirectCast(List(Index), TmxBorrowCabInfoItem)
				Catch ex As Exception
					Return Nothing
				End Try
			End Get
		End Property

		''' <summary>
		''' Deep copy by serializing the whole list and reading it back, so the copy shares no
		''' entries with the original. Any failure, such as an entry that cannot be serialized,
		''' gives Nothing. The lock only keeps concurrent clone calls on one instance apart; Add and
		''' Remove do not take it.
		''' </summary>
		Public Function MyClone() As TmxBorrowCabInfoCol
			SyncLock _thrdObj
				Dim obj As BinaryFormatter
				Dim memS As MemoryStream
				Try
					obj = New BinaryFormatter
					memS = New MemoryStream
					obj.Serialize(memS, Me)
					memS.Position = 0
					Return DirectCast(obj.Deserialize(memS), TmxBorrowCabInfoCol)
				Catch ex As Exception
					Return Nothing
				End Try
			End SyncLock
		End Function

		Public Function MyCloneStrB64() As String
			SyncLock _thrdObj
				Dim obj As BinaryFormatter
				Dim memS As MemoryStream
				Try
					obj = New BinaryFormatter
					memS = New MemoryStream
					obj.Serialize(memS, Me)
					memS.Position = 0
					' ToArray returns the whole buffer regardless of Position, so the reset above
					' has no effect on this result.
					Return Convert.ToBase64String(memS.ToArray)
				Catch ex As Exception
					Return String.Empty
				End Try
			End SyncLock
		End Function

		''' <summary>
		''' Invalid Base64 or a Nothing argument throws inside FromBase64String or the stream
		''' constructor and ends as Nothing.
		''' </summary>
		Public Shared Function Deserial(ByVal DataB64 As String) As TmxBorrowCabInfoCol
			Try
				Return Deserial(New MemoryStream(Convert.FromBase64String(DataB64)))
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		Public Shared Function Deserial(ByVal Data() As Byte) As TmxBorrowCabInfoCol
			Try
				Return Deserial(New MemoryStream(Data))
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		''' <summary>
		''' Rewinding first means the whole stream is read even if the caller has already advanced
		''' it. Data holding a different serialized type fails the DirectCast and returns Nothing.
		''' </summary>
		Public Shared Function Deserial(ByVal MS As MemoryStream) As TmxBorrowCabInfoCol
			Try
				Dim oBnFor As New BinaryFormatter
				MS.Position = 0
				Return DirectCast(oBnFor.Deserialize(DirectCast(MS, System.IO.Stream)), TmxBorrowCabInfoCol)
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

	End Class

	''' <summary>
	''' One address entry; its ID doubles as the lookup key when it is stored in TmxLoanCompanyData.
	''' </summary>
	<Serializable()> _
    Public Class TmxLoanAdr
		Private _thrdObj As New Object
		Private _ID As Integer
		Private _Street As String = String.Empty
		Private _PostCode As String = String.Empty
		Private _Local As String = String.Empty
		Private _Desc As String = String.Empty
        ''' <summary>
        ''' Eight display flags kept as "1" or "0" strings, all off at creation.
        ''' </summary>
        Private _Flgs() As String = New String() {"0", "0", "0", "0", "0", "0", "0", "0"}

		'Display-Flags
		'0: Visible 
		'1: ReadOnly
		Public Property AdrFlag(Index As Integer) As Boolean
			Get
				Try
					' Only indexes 0 to 7 are read; for example AdrFlag(8) is False, and assigning
					' AdrFlag(8) = True is silently ignored.
					If (Index > -1) And (Index < 8) Then
						Return (_Flgs(Index).Equals("1"))
					Else
						Return False
					End If
				Catch ex As Exception
					Return False
				End Try
			End Get
			Set(value As Boolean)
				Try
					If (Index > -1) And (Index < 8) Then
						If value Then
							_Flgs(Index) = "1"
						Else
							_Flgs(Index) = "0"
						End If
					End If
				Catch ex As Exception
				End Try
			End Set
		End Property

		Public Property Street() As String
			Get
				Return _Street
			End Get
			Set(ByVal value As String)
				' Concatenating with String.Empty turns Nothing into "" before Trim, so "  Main St
				' " is stored as "Main St" and Nothing as "".
				_Street = (String.Empty & value).Trim
			End Set
		End Property

		Public Property PostCode() As String
			Get
				Return _PostCode
			End Get
			Set(ByVal value As String)
				_PostCode = (String.Empty & value).Trim
			End Set
		End Property

		Public Property AdrLocal() As String
			Get
				Return _Local
			End Get
			Set(ByVal value As String)
				_Local = (String.Empty & value).Trim
			End Set
		End Property

		Public Property Description() As String
			Get
				Return _Desc
			End Get
			Set(ByVal value As String)
				_Desc = (String.Empty & value).Trim
			End Set
		End Property

		Public Property ID() As Integer
			Get
				Return _ID
			End Get
			Set(ByVal value As Integer)
				_ID = value
			End Set
		End Property

		''' <summary>
		''' Same serialize-and-read-back copy as in the list class, including the flag array, so
		''' flags on the copy change independently.
		''' </summary>
		Public Function MyClone() As TmxLoanAdr
			SyncLock _thrdObj
				Dim obj As BinaryFormatter
				Dim memS As MemoryStream
				Try
					obj = New BinaryFormatter
					memS = New MemoryStream
					obj.Serialize(memS, Me)
					memS.Position = 0
					Return DirectCast(obj.Deserialize(memS), TmxLoanAdr)
				Catch ex As Exception
					Return Nothing
				End Try
			End SyncLock
		End Function

		Public Function MyCloneStrB64() As String
			SyncLock _thrdObj
				Dim obj As BinaryFormatter
				Dim memS As MemoryStream
				Try
					obj = New BinaryFormatter
					memS = New MemoryStream
					obj.Serialize(memS, Me)
					memS.Position = 0
					Return Convert.ToBase64String(memS.ToArray)
				Catch ex As Exception
					Return String.Empty
				End Try
			End SyncLock
		End Function

		''' <summary>
		''' Counterpart of MyCloneStrB64; a malformed string or wrong type gives Nothing.
		''' </summary>
		Public Shared Function Deserial(ByVal DataB64 As String) As TmxLoanAdr
			Try
				Return Deserial(New MemoryStream(Convert.FromBase64String(DataB64)))
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		Public Shared Function Deserial(ByVal Data() As Byte) As TmxLoanAdr
			Try
				Return Deserial(New MemoryStream(Data))
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		Public Shared Function Deserial(ByVal MS As MemoryStream) As TmxLoanAdr
			Try
				Dim oBnFor As New BinaryFormatter
				MS.Position = 0
				Return DirectCast(oBnFor.Deserialize(DirectCast(MS, System.IO.Stream)), TmxLoanAdr)
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

    End Class

    ''' <summary>
    ''' Client and vehicle record holding addresses in a keyed Collection, where each key is the
    ''' address ID as text.
    ''' </summary>
    <Serializable()> _
    Public Class TmxLoanCompanyData
        Private _ThrdObj As New Object
        ''' <summary>
        ''' Integer indexes into this Collection are one-based; string indexes are keys built from
        ''' TmxLoanAdr.ID.
        ''' </summary>
        Private _Addresses As New Collection
        Private _CltID As Integer = 0
        Private _ClientName As String = String.Empty
        Private _Kennz As String = String.Empty
        Private _FzgId As Integer = 0

        Public Property CltID() As Integer
            Get
                Return _CltID
            End Get
            Set(ByVal value As Integer)
                _CltID = value
            End Set
        End Property

        Public Property CltName() As String
            Get
                Return _ClientName
            End Get
            Set(ByVal value As String)
                _ClientName = (String.Empty & value).Trim
            End Set
        End Property

        Public Property VehclLicence() As String
            Get
                Return _Kennz
            End Get
            Set(ByVal value As String)
                _Kennz = (String.Empty & value).Trim
            End Set
        End Property

        Public Property VehclID() As Integer
            Get
                Return _FzgId
            End Get
            Set(ByVal value As Integer)
                _FzgId = value
            End Set
        End Property

        Public ReadOnly Property AdrCount() As Integer
            Get
                Return _Addresses.Count
            End Get
        End Property

        ''' <summary>
        ''' Adding a second address with an ID already present throws on the duplicate key, which is
        ''' swallowed, so the first address stays and the new one is dropped. The key is taken from
        ''' ID at insert time; changing ID afterwards does not rekey the entry.
        ''' </summary>
        Public Sub AdrAdd(ByVal Address As TmxLoanAdr)
            Try
                _Addresses.Add(Address, Address.ID.ToString)
            Catch ex As Exception
            End Try
        End Sub

        Public Sub AdrClear()
            Try
                _Addresses.Clear()
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Removes by the address's current ID, not by reference; an unknown ID or a Nothing
        ''' argument does nothing.
        ''' </summary>
        Public Sub AdrRemove(ByVal Address As TmxLoanAdr)
            Try
                _Addresses.Remove(Address.ID.ToString)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Position lookup starting at 1, so Address(1) is the first address added and Address(0)
        ''' returns Nothing.
        ''' </summary>
        Public ReadOnly Property Address(ByVal Index As Integer) As TmxLoanAdr
            Get
                Try
                    Return DirectCast(_Addresses(Index), TmxLoanAdr)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        Public ReadOnly Property Address(ByVal Index As Integer, ByVal IsAdrID As Boolean) As TmxLoanAdr
            Get
                Try
                    ' With IsAdrID True the number is turned into a key, so Address(42, True)
                    ' finds the address whose ID is 42; with False it is a one-based position.
                    If IsAdrID Then
                        Return DirectCast(_Addresses(Index.ToString), TmxLoanAdr)
                    Else
                        Return DirectCast(_Addresses(Index), TmxLoanAdr)
                    End If
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Looks up by key text, e.g. "42"; a missing key gives Nothing.
        ''' </summary>
        Public ReadOnly Property Address(ByVal adrKey As String) As TmxLoanAdr
            Get
                Try
                    Return DirectCast(_Addresses(adrKey), TmxLoanAdr)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Serialization round trip copies the address collection too, so the clone holds its own
        ''' TmxLoanAdr objects.
        ''' </summary>
        Public Function MyClone() As TmxLoanCompanyData
            SyncLock _ThrdObj
                Dim obj As BinaryFormatter
                Dim memS As MemoryStream
                Try
                    obj = New BinaryFormatter
                    memS = New MemoryStream
                    obj.Serialize(memS, Me)
                    memS.Position = 0
                    Return DirectCast(obj.Deserialize(memS), TmxLoanCompanyData)
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock
        End Function

        Public Function MyCloneStrB64() As String
            SyncLock _ThrdObj
                Dim obj As BinaryFormatter
                Dim memS As MemoryStream
                Try
                    obj = New BinaryFormatter
                    memS = New MemoryStream
                    obj.Serialize(memS, Me)
                    memS.Position = 0
                    Return Convert.ToBase64String(memS.ToArray)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End SyncLock
        End Function

        Public Shared Function Deserial(ByVal DataB64 As String) As TmxLoanCompanyData
            Try
                Return Deserial(New MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Function Deserial(ByVal Data() As Byte) As TmxLoanCompanyData
            Try
                Return Deserial(New MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Rewinds before reading so a stream left at its end after writing still deserializes; any
        ''' failure returns Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal MS As MemoryStream) As TmxLoanCompanyData
            Try
                Dim oBnFor As New BinaryFormatter
                MS.Position = 0
                Return DirectCast(oBnFor.Deserialize(DirectCast(MS, System.IO.Stream)), TmxLoanCompanyData)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
