' Carries every value of a loan contract for an outside vehicle as one serializable object: keys,
' the lender-side LH fields, the loan period, three PDF documents, start and end readings for five
' Km counters, flags and row and data audit stamps. The string setters normalize their input. The
' three PDF properties keep their bytes in private MemoryStream fields and hand out copies, and
' the Has properties report whether a document holds any bytes. MyClone and MyCloneStrB64
' serialize the whole instance with BinaryFormatter under a per-instance lock: the first produces
' an independent copy, the second a Base64 text. The Shared Deserial overloads turn such a text, a
' byte array or a stream back into an instance, route every type lookup through the nested
' ContractDataBinder, and return Nothing instead of throwing when anything fails.
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

Namespace BorrowCabs
''' <summary>Dieses Objekt enthält alle Daten, die benötigt werden, 
''' um einen Leihvertrag für ein Fremdfahrzeug in den Betrieb zu nehmen.</summary>
<Serializable> Public Class TmxLoanCabContractData

    ''' <summary>
    ''' Lock object for MyClone and MyCloneStrB64, so these calls on one instance run one after
    ''' another; as a field it is serialized too, which is why ContractDataBinder admits
    ''' System.Object.
    ''' </summary>
    Private _ThrdObj As New Object

    ''' <summary>
    ''' Plain integer keys with no validation; a key that was never assigned stays 0.
    ''' </summary>
    Private _ID As Integer
    Private _fkLTID As Integer
    Private _fkCltID As Integer
    Private _fkFzgId As Integer
    ''' <summary>
    ''' String fields start as String.Empty rather than Nothing, and every string setter below keeps
    ''' them non-null.
    ''' </summary>
    Private _KonzNr As String = String.Empty
    Private _Kennz As String = String.Empty

    ''' <summary>
    ''' The L-suffixed keys and the LH-prefixed fields form a second set of client, vehicle and
    ''' contact data next to the ones above; fkTGeb and LHTGeb are stored independently, and neither
    ''' setter updates the other.
    ''' </summary>
    Private _fkCltIDL As Integer
    Private _fkFzgIDL As Integer
    Private _fkTGeb As Integer = 0
    Private _LHTGeb As String = String.Empty
    Private _LHKonzNr As String = String.Empty
    Private _LHKennz As String = String.Empty
    Private _LHUntName As String = String.Empty
    Private _LHLeiher As String = String.Empty
    Private _LHIdent As String = String.Empty
    Private _LHLeiherAdrs As String = String.Empty
    Private _LHLeiherFax As String = String.Empty
    Private _LHLeiherTel As String = String.Empty
    Private _LHAdrs As String = String.Empty
    Private _LHFax As String = String.Empty
    Private _LHTel As String = String.Empty
    ''' <summary>
    ''' Neither date setter compares the two values, so callers must keep LHEnd after LHStart
    ''' themselves; both stay Date.MinValue until set.
    ''' </summary>
    Private _LHStart As Date
    Private _LHEnd As Date

    ''' <summary>
    ''' Each document is held as a MemoryStream or Nothing and is exposed only as a byte array
    ''' through the PDF properties; this field type is why ContractDataBinder admits MemoryStream.
    ''' </summary>
    Private _PdfVertr As IO.MemoryStream
    Private _PdfBehdS As IO.MemoryStream
    Private _PdfBehdE As IO.MemoryStream

    Private _fkShtStart As Integer
    Private _fkShtEnd As Integer
    ''' <summary>
    ''' Each Km counter group has a Start and End reading plus an OverFlow value. OverFlow starts at
    ''' 100000 for Tot, Bes and Tour and at 10000 for Zu and Ums. All of them are stored exactly as
    ''' given, and this class does no arithmetic with them.
    ''' </summary>
    Private _KmTotStart As Decimal
    Private _KmTotEnd As Decimal
    Private _KmTotOverFlow As Decimal = 100000
    Private _KmTotTacho As Decimal = 0.0
    Private _KmBesStart As Decimal
    Private _KmBesEnd As Decimal
    Private _KmBesOverFlow As Decimal = 100000
    Private _KmTourStart As Decimal
    Private _KmTourEnd As Decimal
    Private _KmTourOverFlow As Decimal = 100000
    Private _KmZuStart As Decimal
    Private _KmZuEnd As Decimal
    Private _KmZuOverFlow As Decimal = 10000
    Private _KmUmsStart As Decimal
    Private _KmUmsEnd As Decimal
    Private _KmUmsOverFlow As Decimal = 10000

    ''' <summary>
    ''' Stored as a single Integer that starts at 0; this class assigns no meaning to its value.
    ''' </summary>
    Private _DivFlags As Integer = 0

    Private _Deleted As Boolean

    ''' <summary>
    ''' Audit stamps for the row and the data, plus RowHash, RowState and ResState; this class only
    ''' stores them, trimming the string ones, and computes or compares none of them.
    ''' </summary>
    Private _RowHash As String = String.Empty
    Private _RowState As Integer
    Private _RowUser As Integer
    Private _RowComp As String = String.Empty
    Private _RowProg As String = String.Empty
    Private _RowTime As Date
    Private _DataUser As Integer
    Private _DataComp As String = String.Empty
    Private _DataProg As String = String.Empty
    Private _DataTime As Date
    Private _ResState As Integer

    Private _VerlName As String = String.Empty
    Private _VerlAdrs As String = String.Empty


    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(ByVal value As Integer)
            _ID = value
        End Set
    End Property

    Public Property fkLTID As Integer
        Get
            Return _fkLTID
        End Get
        Set(ByVal value As Integer)
            _fkLTID = value
        End Set
    End Property

    Public Property fkCltID() As Integer
        Get
            Return _fkCltID
        End Get
        Set(ByVal value As Integer)
            _fkCltID = value
        End Set
    End Property

    Public Property fkFzgID() As Integer
        Get
            Return _fkFzgId
        End Get
        Set(ByVal value As Integer)
            _fkFzgId = value
        End Set
    End Property

    Public Property KonzNr() As String
        Get
            Return _KonzNr
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so
            ' assigning Nothing stores "" instead of throwing; the other string setters use the
            ' same pattern.
            _KonzNr = (String.Empty + value).Trim
        End Set
    End Property

    Public Property Kennz() As String
        Get
            Return _Kennz
        End Get
        Set(ByVal value As String)
            _Kennz = (String.Empty + value).Trim
        End Set
    End Property

    Public Property fkCltIDL() As Integer
        Get
            Return _fkCltIDL
        End Get
        Set(ByVal value As Integer)
            _fkCltIDL = value
        End Set
    End Property

    Public Property fkFzgIDL() As Integer
        Get
            Return _fkFzgIDL
        End Get
        Set(ByVal value As Integer)
            _fkFzgIDL = value
        End Set
    End Property

    Public Property fkTGeb() As Integer
        Get
            Return _fkTGeb
        End Get
        Set(ByVal Value As Integer)
            _fkTGeb = Value
        End Set
    End Property

    Public Property LHTGeb() As String
        Get
            Return _LHTGeb
        End Get
        Set(ByVal Value As String)
            _LHTGeb = (String.Empty + Value).Trim
        End Set
    End Property

    Public Property LHKonzNr() As String
        Get
            Return _LHKonzNr
        End Get
        Set(ByVal Value As String)
            _LHKonzNr = (String.Empty + Value).Trim
        End Set
    End Property

    Public Property LHKennz() As String
        Get
            Return _LHKennz
        End Get
        Set(ByVal Value As String)
            _LHKennz = (String.Empty + Value).Trim
        End Set
    End Property

    Public Property LHUntName() As String
        Get
            Return _LHUntName
        End Get
        Set(ByVal Value As String)
            _LHUntName = (String.Empty + Value).Trim
        End Set
    End Property

    Public Property LHLeiher() As String
        Get
            Return _LHLeiher
        End Get
        Set(ByVal Value As String)
            _LHLeiher = (String.Empty + Value).Trim
        End Set
    End Property

    Public Property LHIdent() As String
        Get
            Return _LHIdent
        End Get
        Set(ByVal Value As String)
            _LHIdent = (String.Empty + Value).Trim
        End Set
    End Property

    Public Property LHLeiherAdrs() As String
        Get
            Return _LHLeiherAdrs
        End Get
        Set(ByVal Value As String)
            _LHLeiherAdrs = (String.Empty + Value).Trim
        End Set
    End Property

    Public Property LHLeiherFax() As String
        Get
            Return _LHLeiherFax
        End Get
        Set(ByVal Value As String)
            _LHLeiherFax = (String.Empty + Value).Trim
        End Set
    End Property

    Public Property LHLeiherTel() As String
        Get
            Return _LHLeiherTel
        End Get
        Set(ByVal Value As String)
            _LHLeiherTel = (String.Empty + Value).Trim
        End Set
    End Property

    Public Property LHAdrs() As String
        Get
            Return _LHAdrs
        End Get
        Set(ByVal Value As String)
            _LHAdrs = (String.Empty + Value).Trim
        End Set
    End Property

    Public Property LHFax() As String
        Get
            Return _LHFax
        End Get
        Set(ByVal Value As String)
            _LHFax = (String.Empty + Value).Trim
        End Set
    End Property

    Public Property LHTel() As String
        Get
            Return _LHTel
        End Get
        Set(ByVal Value As String)
            _LHTel = (String.Empty + Value).Trim
        End Set
    End Property

    Public Property LHStart() As Date
        Get
            Return _LHStart
        End Get
        Set(ByVal Value As Date)
            _LHStart = Value
        End Set
    End Property

    Public Property LHEnd() As Date
        Get
            Return _LHEnd
        End Get
        Set(ByVal Value As Date)
            _LHEnd = Value
        End Set
    End Property

    Public Property PDFVertrag() As Byte()
        Get
            ' Without a stored stream this returns an empty array, never Nothing; otherwise
            ' ToArray returns a new array, so changing the result does not alter the stored
            ' document.
            If (_PdfVertr Is Nothing) Then Return New Byte() {}
            Return _PdfVertr.ToArray
        End Get
        Set(ByVal Value As Byte())
            ' The old stream is closed and disposed, and the field is set to Nothing before the
            ' new stream is built. When Value is Nothing the MemoryStream constructor throws, the
            ' Catch runs, and the field stays Nothing, so assigning Nothing clears the document.
            Try
                If (Not _PdfVertr Is Nothing) Then
                    Try : _PdfVertr.Close()
                    Finally : _PdfVertr.Dispose()
                    End Try
                    _PdfVertr = Nothing
                End If
                _PdfVertr = New IO.MemoryStream(Value)
            Catch ex As Exception
                ' Any failure ends with the field Nothing, so the getter then returns an empty
                ' array and HasPdfVertr returns False.
                If (Not _PdfVertr Is Nothing) Then
                    Try : _PdfVertr.Close()
                    Finally : _PdfVertr.Dispose()
                    End Try
                    _PdfVertr = Nothing
                End If
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Same store-and-copy behaviour as PDFVertrag, applied to the _PdfBehdS stream, including
    ''' clearing it when Nothing is assigned.
    ''' </summary>
    Public Property PDFBehdStart() As Byte()
        Get
            If (_PdfBehdS Is Nothing) Then Return New Byte() {}
            Return _PdfBehdS.ToArray
        End Get
        Set(ByVal Value As Byte())
            Try
                If (Not _PdfBehdS Is Nothing) Then
                    Try : _PdfBehdS.Close()
                    Finally : _PdfBehdS.Dispose()
                    End Try
                    _PdfBehdS = Nothing
                End If
                _PdfBehdS = New IO.MemoryStream(Value)
            Catch ex As Exception
                If (Not _PdfBehdS Is Nothing) Then
                    Try : _PdfBehdS.Close()
                    Finally : _PdfBehdS.Dispose()
                    End Try
                    _PdfBehdS = Nothing
                End If
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Same store-and-copy behaviour as PDFVertrag, applied to the _PdfBehdE stream.
    ''' </summary>
    Public Property PDFBehdEnde() As Byte()
        Get
            If (_PdfBehdE Is Nothing) Then Return New Byte() {}
            Return _PdfBehdE.ToArray
        End Get
        Set(ByVal Value As Byte())
            Try
                If (Not _PdfBehdE Is Nothing) Then
                    Try : _PdfBehdE.Close()
                    Finally : _PdfBehdE.Dispose()
                    End Try
                    _PdfBehdE = Nothing
                End If
                _PdfBehdE = New IO.MemoryStream(Value)
            Catch ex As Exception
                If (Not _PdfBehdE Is Nothing) Then
                    Try : _PdfBehdE.Close()
                    Finally : _PdfBehdE.Dispose()
                    End Try
                    _PdfBehdE = Nothing
                End If
            End Try
        End Set
    End Property

    ''' <summary>
    ''' True only when a stream exists and holds at least one byte; assigning an empty array keeps a
    ''' stream of length 0, so this still returns False.
    ''' </summary>
    Public ReadOnly Property HasPdfVertr() As Boolean
        Get
            If (_PdfVertr Is Nothing) Then Return False
            Return (_PdfVertr.Length > 0)
        End Get
    End Property

    ''' <summary>
    ''' Same rule as HasPdfVertr, for the document set through PDFBehdStart.
    ''' </summary>
    Public ReadOnly Property HasPdfBehdS() As Boolean
        Get
            If (_PdfBehdS Is Nothing) Then Return False
            Return (_PdfBehdS.Length > 0)
        End Get
    End Property

    ''' <summary>
    ''' Same rule as HasPdfVertr, for the document set through PDFBehdEnde.
    ''' </summary>
    Public ReadOnly Property HasPdfBehdE() As Boolean
        Get
            If (_PdfBehdE Is Nothing) Then Return False
            Return (_PdfBehdE.Length > 0)
        End Get
    End Property

    ''' <summary>
    ''' Integer keys for the start and end of the loan; nothing here relates them to each other or
    ''' to LHStart and LHEnd.
    ''' </summary>
    Public Property fkShtStart() As Integer
        Get
            Return _fkShtStart
        End Get
        Set(ByVal value As Integer)
            _fkShtStart = value
        End Set
    End Property

    Public Property fkShtEnd() As Integer
        Get
            Return _fkShtEnd
        End Get
        Set(ByVal value As Integer)
            _fkShtEnd = value
        End Set
    End Property

    Public Property KmTotStart() As Decimal
        Get
            Return _KmTotStart
        End Get
        Set(ByVal value As Decimal)
            _KmTotStart = value
        End Set
    End Property

    Public Property KmTotEnd() As Decimal
        Get
            Return _KmTotEnd
        End Get
        Set(ByVal value As Decimal)
            _KmTotEnd = value
        End Set
    End Property

    Public Property KmTotOverFlow() As Decimal
        Get
            Return _KmTotOverFlow
        End Get
        Set(ByVal value As Decimal)
            _KmTotOverFlow = value
        End Set
    End Property

    Public Property KmTotTacho() As Decimal
        Get
            Return _KmTotTacho
        End Get
        Set(ByVal value As Decimal)
            _KmTotTacho = value
        End Set
    End Property

    Public Property KmBesStart() As Decimal
        Get
            Return _KmBesStart
        End Get
        Set(ByVal value As Decimal)
            _KmBesStart = value
        End Set
    End Property

    Public Property KmBesEnd() As Decimal
        Get
            Return _KmBesEnd
        End Get
        Set(ByVal value As Decimal)
            _KmBesEnd = value
        End Set
    End Property

    Public Property KmBesOverFlow() As Decimal
        Get
            Return _KmBesOverFlow
        End Get
        Set(ByVal value As Decimal)
            _KmBesOverFlow = value
        End Set
    End Property

    Public Property KmTourStart() As Decimal
        Get
            Return _KmTourStart
        End Get
        Set(ByVal value As Decimal)
            _KmTourStart = value
        End Set
    End Property

    Public Property KmTourEnd() As Decimal
        Get
            Return _KmTourEnd
        End Get
        Set(ByVal value As Decimal)
            _KmTourEnd = value
        End Set
    End Property

    Public Property KmTourOverFlow() As Decimal
        Get
            Return _KmTourOverFlow
        End Get
        Set(ByVal value As Decimal)
            _KmTourOverFlow = value
        End Set
    End Property

    Public Property KmZuStart() As Decimal
        Get
            Return _KmZuStart
        End Get
        Set(ByVal value As Decimal)
            _KmZuStart = value
        End Set
    End Property

    Public Property KmZuEnd() As Decimal
        Get
            Return _KmZuEnd
        End Get
        Set(ByVal value As Decimal)
            _KmZuEnd = value
        End Set
    End Property

    Public Property KmZuOverFlow() As Decimal
        Get
            Return _KmZuOverFlow
        End Get
        Set(ByVal value As Decimal)
            _KmZuOverFlow = value
        End Set
    End Property

    Public Property KmUmsStart() As Decimal
        Get
            Return _KmUmsStart
        End Get
        Set(ByVal value As Decimal)
            _KmUmsStart = value
        End Set
    End Property

    Public Property KmUmsEnd() As Decimal
        Get
            Return _KmUmsEnd
        End Get
        Set(ByVal value As Decimal)
            _KmUmsEnd = value
        End Set
    End Property

    Public Property KmUmsOverFlow() As Decimal
        Get
            Return _KmUmsOverFlow
        End Get
        Set(ByVal value As Decimal)
            _KmUmsOverFlow = value
        End Set
    End Property

    Public Property DivFlags() As Integer
        Get
            Return _DivFlags
        End Get
        Set(ByVal value As Integer)
            _DivFlags = value
        End Set
    End Property


    Public Property RowHash() As String
        Get
            Return _RowHash
        End Get
        Set(ByVal value As String)
            _RowHash = (String.Empty + value).Trim
        End Set
    End Property

    Public Property RowState() As Integer
        Get
            Return _RowState
        End Get
        Set(ByVal value As Integer)
            _RowState = value
        End Set
    End Property

    Public Property RowUser() As Integer
        Get
            Return _RowUser
        End Get
        Set(ByVal value As Integer)
            _RowUser = value
        End Set
    End Property

    Public Property RowComp() As String
        Get
            Return _RowComp
        End Get
        Set(ByVal value As String)
            _RowComp = (String.Empty + value).Trim
        End Set
    End Property

    Public Property RowProg() As String
        Get
            Return _RowProg
        End Get
        Set(ByVal value As String)
            _RowProg = (String.Empty + value).Trim
        End Set
    End Property

    Public Property RowTime() As Date
        Get
            Return _RowTime
        End Get
        Set(ByVal value As Date)
            _RowTime = value
        End Set
    End Property

    Public Property DataUser() As Integer
        Get
            Return _DataUser
        End Get
        Set(ByVal value As Integer)
            _DataUser = value
        End Set
    End Property

    Public Property DataComp() As String
        Get
            Return _DataComp
        End Get
        Set(ByVal value As String)
            _DataComp = (String.Empty + value).Trim
        End Set
    End Property

    Public Property DataProg() As String
        Get
            Return _DataProg
        End Get
        Set(ByVal value As String)
            _DataProg = (String.Empty + value).Trim
        End Set
    End Property

    Public Property DataTime() As Date
        Get
            Return _DataTime
        End Get
        Set(ByVal value As Date)
            _DataTime = value
        End Set
    End Property

    Public Property ResState() As Integer
        Get
            Return _ResState
        End Get
        Set(ByVal value As Integer)
            _ResState = value
        End Set
    End Property

    Public Property Verleiher() As String
        Get
            Return _VerlName
        End Get
        Set(ByVal Value As String)
            ' Unlike the other string setters this one does not Trim, so surrounding spaces are
            ' kept; Nothing still becomes an empty string.
            _VerlName = String.Empty + Value
        End Set
    End Property

    Public Property VerleiherAdr() As String
        Get
            Return _VerlAdrs
        End Get
        Set(ByVal Value As String)
            _VerlAdrs = (String.Empty + Value).Trim
        End Set
    End Property

    ''' <summary>
    ''' Builds a deep copy by serializing this instance into memory with BinaryFormatter and reading
    ''' it straight back, so the copy gets its own PDF streams and its own lock object. Returns
    ''' Nothing if either step throws.
    ''' </summary>
    Public Function MyClone() As TmxLoanCabContractData
        Dim Retval As TmxLoanCabContractData
        SyncLock (_ThrdObj)
            Try
                Dim BFormatter As New BinaryFormatter
                Dim MemStream As New IO.MemoryStream
                BFormatter.Serialize(MemStream, Me)
                ' Rewind so Deserialize starts reading at the first byte that was just written.
                MemStream.Position = 0
                Retval = BFormatter.Deserialize(MemStream)
            Catch ex As Exception
                Retval = Nothing
            End Try
        End SyncLock
        Return Retval
    End Function

    ''' <summary>
    ''' Serializes in the same way as MyClone but returns the bytes as a Base64 string, the input
    ''' format of Deserial(String); an empty string signals that serialization failed.
    ''' </summary>
    Public Function MyCloneStrB64() As String
        Dim Retval As String
        SyncLock (_ThrdObj)
            Try
                Dim BFormatter As New BinaryFormatter
                Dim MemStream As New IO.MemoryStream
                BFormatter.Serialize(MemStream, Me)
                MemStream.Position = 0
                Retval = Convert.ToBase64String(MemStream.ToArray)
            Catch ex As Exception
                Retval = String.Empty
            End Try
        End SyncLock
        Return Retval
    End Function

    ''' <summary>
    ''' Decodes the Base64 text and passes the bytes on through a MemoryStream; a Nothing or
    ''' malformed string makes FromBase64String throw, which is caught and yields Nothing.
    ''' </summary>
    Public Shared Function Deserial(ByVal DataB64 As String) As TmxLoanCabContractData
        Dim Retval As TmxLoanCabContractData
        Try
            Retval = Deserial(New IO.MemoryStream(Convert.FromBase64String(DataB64)))
        Catch ex As Exception
            Retval = Nothing
        End Try
        Return Retval
    End Function

    ''' <summary>
    ''' Wraps the array in a MemoryStream for the stream overload; Nothing as input makes the
    ''' constructor throw and yields Nothing.
    ''' </summary>
    Public Shared Function Deserial(ByVal Data As Byte()) As TmxLoanCabContractData
        Dim Retval As TmxLoanCabContractData
        Try
            Retval = Deserial(New IO.MemoryStream(Data))
        Catch ex As Exception
            Retval = Nothing
        End Try
        Return Retval
    End Function

    ''' <summary>
    ''' The other two overloads end here. The binder limits which types the data may name, and the
    ''' position is reset to 0 so a stream that was already written or read is taken from its start.
    ''' The result is then converted to TmxLoanCabContractData. A rejected type, corrupt data, or a
    ''' root object of another admitted type such as a bare MemoryStream all throw and end as
    ''' Nothing.
    ''' </summary>
    Public Shared Function Deserial(ByVal MS As IO.MemoryStream) As TmxLoanCabContractData
        Dim Retval As TmxLoanCabContractData
        Try
            Dim BFormatter As New BinaryFormatter
            BFormatter.Binder = New ContractDataBinder
            MS.Position = 0
            Retval = BFormatter.Deserialize(MS)
        Catch ex As Exception
            Retval = Nothing
        End Try
        Return Retval
    End Function

    ''' <summary>
    ''' Allow-list binder: BindToType maps a serialized type name to a Type only for this class,
    ''' MemoryStream and Object, and rejects everything else.
    ''' </summary>
    Private NotInheritable Class ContractDataBinder
        Inherits SerializationBinder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' The incoming assembly name is a full display name; only its simple name is kept, so
            ' version, culture and public key token take no part in the comparison.
            Dim asmName As String = New Reflection.AssemblyName(assemblyName).Name
            For Each allowedType As Type In New Type() {GetType(TmxLoanCabContractData), GetType(IO.MemoryStream), GetType(Object)}
                ' The type name must match exactly, including case, while the assembly simple name
                ' may differ in case only; for example "System.IO.MemoryStream" from the assembly
                ' that defines MemoryStream passes, but "system.io.memorystream" does not.
                If (String.Equals(allowedType.FullName, typeName, StringComparison.Ordinal)) AndAlso _
                   (String.Equals(allowedType.Assembly.GetName().Name, asmName, StringComparison.OrdinalIgnoreCase)) Then
                    Return allowedType
                End If
            Next
            ' Throwing aborts Deserialize; the Deserial overloads catch this exception and return
            ' Nothing.
            Throw New SerializationException("Unexpected type in serialized data: " & typeName)
        End Function
    End Class

End Class
End Namespace
