Imports System.IO
Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common.DataAcc.TlvHandling

Namespace DataExchange

    ''' <summary>
    ''' Beschreibung einer Spalte der Historien-Daten (QuavitoHistoDataResult): die Nummer des Feldes in
    ''' den Datenzeilen, Spaltenkopf, Ausrichtung, Datentyp und ob es ein Feld der Benutzersteuerung ist.
    ''' </summary>
    <Serializable()> _
    <TmxHandleTlv(&H30E01, KsTlvBinDataTypes.TlvObject)> _
    Public Class TmxHistoFieldDef

        <TmxHandleTlv(&H30E02, KsTlvBinDataTypes.Int32)> _
        Private _FldNr As Integer
        <TmxHandleTlv(&H30E03, KsTlvBinDataTypes.UCStr)> _
        Private _HeaderText As String = String.Empty
        <TmxHandleTlv(&H30E04, KsTlvBinDataTypes.Int32)> _
        Private _HeaderAlign As Integer
        <TmxHandleTlv(&H30E05, KsTlvBinDataTypes.Int32)> _
        Private _DataType As Integer
        <TmxHandleTlv(&H30E06, KsTlvBinDataTypes.Boolean)> _
        Private _IsUsrCtrl As Boolean

        ''' <summary>Nummer (Tag-ID) des Feldes in einer Datenzeile</summary>
        Public ReadOnly Property FldNr() As Integer
            Get
                Return _FldNr
            End Get
        End Property

        Public ReadOnly Property HeaderText() As String
            Get
                Return _HeaderText
            End Get
        End Property

        ''' <summary>0 bis 2: Ausrichtung des Spaltenkopfes (links, rechts, mittig)</summary>
        Public ReadOnly Property HeaderAlign() As Integer
            Get
                Return _HeaderAlign
            End Get
        End Property

        Public ReadOnly Property DataType() As Integer
            Get
                Return _DataType
            End Get
        End Property

        Public ReadOnly Property IsUsrCtrl() As Boolean
            Get
                Return _IsUsrCtrl
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return _HeaderText
        End Function
    End Class

    ''' <summary>
    ''' Die Spaltenbeschreibungen der Historien-Daten, nach ihrer Reihenfolge (0, 1, ...) abgelegt.
    ''' Als TLV-Struktur mit der Tag-ID &amp;H30E00, die je Spalte eine Teilstruktur enthält.
    ''' </summary>
    <Serializable()> _
    Public Class TmxHistoFieldDefDictionary
        Inherits Dictionary(Of Integer, TmxHistoFieldDef)

        Const cTAGID As Integer = &H30E00
        Const cITEMTAGID As Integer = &H30E01

        Public Sub New()
            MyBase.New()
        End Sub

        Protected Sub New(ByVal Info As System.Runtime.Serialization.SerializationInfo, ByVal Context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(Info, Context)
        End Sub

        Public Function ToTlv() As Byte()
            Using ms As New MemoryStream
                Dim Len As UInteger = 0
                ms.Write(BitConverter.GetBytes(cTAGID), 0, 4)
                ms.Write(BitConverter.GetBytes(Len), 0, 4)
                ms.WriteByte(KsTlvBinDataTypes.TLVstruct)
                For nr As Integer = 0 To Me.Count - 1
                    Dim Item() As Byte = TmxTlvHandler.ToTlv(Me(nr))
                    ms.Write(Item, 0, Item.Length)
                    Len += CUInt(Item.Length)
                Next
                ms.Position = 4
                ms.Write(BitConverter.GetBytes(Len), 0, 4)
                Return ms.ToArray
            End Using
        End Function

        ''' <summary>Ersetzt den Inhalt durch die Spalten aus der TLV-Struktur.</summary>
        Public Function FromTlv(ByVal Data() As Byte) As Boolean
            Try
                Me.Clear()
                Dim TagID As Integer = BitConverter.ToInt32(Data, 0) And &HFFFFFF
                If TagID <> cTAGID Then
                    Throw New QuavitoTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", TagID, cTAGID)
                End If
                Dim Len As UInteger = BitConverter.ToUInt32(Data, 4)
                If Len = 0 Then Return True
                Dim Content(CInt(Len) - 1) As Byte
                Array.ConstrainedCopy(Data, 9, Content, 0, Content.Length)
                Dim Ok As Boolean
                Dim Infos As KsGenericCollection(Of KsTlvBinInfoEx) = New KsTlvBinNativeTypeFactory(Content).AnalyseData(Ok)
                If Not Ok Then Throw New QuavitoTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmxHistoFieldDefDictionary.FromTlv")
                For Each Info As KsTlvBinInfoEx In DirectCast(Infos, ICollection)
                    If Info.TagID = cITEMTAGID Then
                        Dim Fld As Object = New TmxHistoFieldDef
                        TmxTlvHandler.FromTlv(Content, Info, Fld)
                        Me.Add(Me.Count, DirectCast(Fld, TmxHistoFieldDef))
                    End If
                Next
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class

End Namespace
