' Extends a shift account item with a trip collection that is created on first use, a display mode
' that picks the ToString text, and deep copying through binary serialization. MyClone and
' MyCloneStrB64 serialize the whole object under a per-instance lock. The shared Deserial
' overloads pass Base64 text and byte arrays on to the stream overload, which installs the
' AccountBinder and reads from position 0. Every copy and restore path swallows exceptions and
' returns Nothing or an empty string instead.
Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common.DataAcc
Namespace ShiftTripMovement

    <TmxCodeInfo("Max Beispiel", "2010-10-23", "0.2.0", LastChangeDesc:="")>
<Serializable()> _
Public Class TmxShiftAccountItemExt01
    Inherits TmxShiftAccountItem


    ''' <summary>
    ''' Lock used only by the two clone methods, so concurrent clones of one instance run one at a
    ''' time.
    ''' </summary>
    Private _thrdObj As New Object

    Private _TripColl As TmxTripCol

    'Zusätzliche Eigenschaften

    'Anzeigetypen
    'NichtSerialisieren
    <NonSerialized()> _
    Private _DisplMode As Integer = 0
    'Proxies
    Public Property DisplayMode() As Integer
        Get
            Return _DisplMode
        End Get
        Set(ByVal value As Integer)
            _DisplMode = value
        End Set
    End Property

    Public Property Trips() As TmxTripCol
        Get
            ' Created on first read, so the getter never returns Nothing. Assigning Nothing only
            ' makes the next read create a fresh empty collection.
            If _TripColl Is Nothing Then
                _TripColl = New TmxTripCol
            End If
            Return _TripColl
        End Get
        Set(ByVal value As TmxTripCol)
            _TripColl = value
        End Set
    End Property

#Region "Clone"
    'Klont das Objekt mittels Seriealisierung
    Public Function MyClone() As TmxShiftAccountItem
        SyncLock _thrdObj
            Try
                '<---- Klassendefinition /Schlüssel anpassen
                Dim binFormat As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                Dim mStream As New System.IO.MemoryStream()

                binFormat.Serialize(mStream, Me)
                ' Rewind so Deserialize reads back the bytes just written, which yields a deep
                ' copy typed as the base class.
                mStream.Position = 0

                Return DirectCast(binFormat.Deserialize(mStream), TmxShiftAccountItem)
                '---->
            Catch ex As Exception
                Return Nothing
            End Try
        End SyncLock
    End Function

    'Konvertierung in Base 64
    Public Function MyCloneStrB64() As String
        SyncLock _thrdObj
            Try
                '<---- Klassendefinition /Schlüssel anpassen
                Dim binFormat As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                Dim mStream As New System.IO.MemoryStream()

                binFormat.Serialize(mStream, Me)
                mStream.Position = 0

                Return Convert.ToBase64String(mStream.ToArray)
                '---->
            Catch ex As Exception
                Return String.Empty
            End Try
        End SyncLock
    End Function

    Public Shared Function Deserial(ByVal DataB64 As String) As TmxShiftAccountItem
        Try
            Return TmxShiftAccountItemExt01.Deserial(New IO.MemoryStream(Convert.FromBase64String(DataB64)))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function Deserial(ByVal Data As Byte()) As TmxShiftAccountItem
        Try
            Return TmxShiftAccountItemExt01.Deserial(New IO.MemoryStream(Data))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function Deserial(ByVal MS As IO.MemoryStream) As TmxShiftAccountItem
        Try
            '<---- Klassendefinition /Schlüssel anpassen
            Dim binForm As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            binForm.Binder = New TmxAccountItem.AccountBinder
            ' Rewinds whatever position the caller left, so the whole stream is read.
            MS.Position = 0
            Return DirectCast(binForm.Deserialize(MS), TmxShiftAccountItem)
            '---->
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

    Public Overrides Function ToString() As String
        ' Modes 1 and 2 recompute the shift first, so the total is current. Under en-US culture, a
        ' shift starting 5 March 14:30 with a total of 1234.5 shows in mode 1 as "Sht 05/03/ 14:30
        ' -> 1,234.50". The date and number separators follow the current culture.
        Select Case _DisplMode
            Case 1
                Me.RecalcShift()
                Return "Sht " & Me.StartDate.ToString("dd/MM/ HH:mm") & " -> " & Me.GetTotalSum.ToString("#,##0.00")
            Case 2
                Me.RecalcShift()
                Return "Schicht  " & Me.StartDate.ToString("dd/MM/ HH:mm") & " / " & Me.GetTotalSum.ToString("#,##0.00") & " €"
            Case 3
                Return "Schicht  " & Me.StartDate.ToString("dd/MM/ HH:mm")
            Case Else
                Return MyBase.ToString()
        End Select
    End Function

End Class
End Namespace
