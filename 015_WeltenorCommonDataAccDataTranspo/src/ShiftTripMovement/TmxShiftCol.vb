Imports System.Runtime.Serialization.Formatters
Imports Weltenor.Common.DataAcc.TlvHandling

Namespace ShiftTripMovement
#Region "Helper classes"
   ''' <summary>ShiftCol:  Sammlung TmxShift in List.Items auf CollectionBase Basis.</summary>
   <Serializable()> _
   Public Class TmxShiftCol : Inherits CollectionBase

      Public Function Add(ByVal Shift As TmxShiftItem) As Boolean
         Try
            List.Add(Shift)
            Return (True)
         Catch ex As Exception
            Return (False)
         End Try
      End Function
      Public Function Remove(ByVal Shift As TmxShiftItem) As Boolean
         Try
            List.Remove(Shift)
            Return (True)
         Catch ex As Exception
            Return (False)
         End Try
      End Function
      Public Function Remove(ByVal Index As Integer) As Boolean
         Try
            List.RemoveAt(Index)
            Return (True)
         Catch ex As Exception
            Return (False)
         End Try
      End Function
      Default ReadOnly Property Item(ByVal Index As Integer) As TmxShiftItem
         Get
            Try
               Return (CType(List.Item(Index), TmxShiftItem))
            Catch ex As Exception
               Return (Nothing)
            End Try
         End Get
      End Property

      ''' <summary>ShiftCol: GetShiftByID - Nur bestehende Shifts suchen (Achtung: Einträge mit IDint32=0 sind Nullwerte!)</summary>
      ''' <param name="ID">Nach ID suchen (muss im Bereich 1 bis Int32.MaxValue liegen)</param>
      ''' <returns>TmxShiftItem - Eintrag wird gefunden und zurückgegeben oder Nothing (bei Fehler oder nicht gefunden)</returns>
      Public Function GetShiftByID(ByVal ID As Integer) As TmxShiftItem
         Try
            Dim res As TmxShiftItem = Nothing
            For Each shf As TmxShiftItem In Me
               If shf.IDint32 = ID Then res = shf : Exit For
            Next
            Return (res)
         Catch ex As Exception
            Return (Nothing)
         End Try
      End Function

#Region "TLV"

      ''' <summary>TLV-TAGID</summary>
      Const cTAGID As Integer = 203776  ' 203776 = 0x31C00
      Private _thrdObj As Object = New Object()

      ''' <summary>Export TLV-Stream from stream-structure of "Me".</summary>
      <TmxInternalToTlv()> _
      Private Function ToTlv(ByRef IsOk As Boolean) As Byte()
         Dim MS As System.IO.MemoryStream = Nothing
         Try
            MS = New System.IO.MemoryStream
            IsOk = True
            Dim LenTot As UInt32 = 0
            MS.Write(BitConverter.GetBytes(cTAGID), 0, 4)
            MS.Write(BitConverter.GetBytes(LenTot), 0, 4)

            MS.WriteByte(143) ' Subclass / 0x8f

            Dim ItemTlv As Byte() = Nothing
            For Each ssm As TmxShiftItem In Me
               Dim itemOk As Boolean = False
               ItemTlv = TmxTlvHandler.ToTlv(ssm, itemOk)
               If Not itemOk Then IsOk = False
               If Not ItemTlv Is Nothing AndAlso ItemTlv.Length > 0 Then MS.Write(ItemTlv, 0, ItemTlv.Length) : LenTot += CType(ItemTlv.Length, UInt32)
            Next
            MS.Position = 4
            MS.Write(BitConverter.GetBytes(LenTot), 0, 4)

            Return (MS.ToArray)
         Catch ex As Exception
            IsOk = False : Return (Nothing)
         Finally
            If Not MS Is Nothing Then MS.Close() : MS.Dispose()
         End Try
      End Function
      ''' <summary>Import TmxShift-strcture from TLV-'stream'.</summary>
      <TmxInternalFromTlv()> _
      Private Function FromTlv(ByVal Data As Byte()) As Boolean
         Dim analyseOk As Boolean
         Dim MS As System.IO.MemoryStream = Nothing
         Try
            MS = New System.IO.MemoryStream(Data)
            Dim t4(3) As Byte

            ' *** #Tag-ID#:
            MS.Read(t4, 0, 4)
            Dim tagid As Integer = BitConverter.ToInt32(t4, 0)
            tagid = tagid And &HFFFFFF ' nur 3 Bytes!
            If tagid <> cTAGID Then Throw New TmxTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", tagid, cTAGID)

            ' *** #Byteanzahl der Nutzdaten#:
            If MS.Read(t4, 0, 4) < 4 Then Throw New IO.EndOfStreamException()
            Dim lTot As UInt32 = BitConverter.ToUInt32(t4, 0)

            ' *** #Nutzdaten (gesamter 'inside' - Stream)
            If lTot > 0 Then
               ReDim t4(CInt(lTot) - 1)
               MS.Position = 9
               If MS.Read(t4, 0, t4.Length) < t4.Length Then Throw New IO.EndOfStreamException()
            End If

            Dim gc As ObleZa.Common.DAP.TlvBinary.KsGenericCollection(Of ObleZa.Common.DAP.TlvBinary.KsTlvBinInfoEx) = New ObleZa.Common.DAP.TlvBinary.KsTlvBinNativeTypeFactory(t4).AnalyseData(analyseOk)
            If Not analyseOk Then Throw New TmxTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmxCommItemCol.FromTLV")

            ' *** Store data in order contained in TLV (contents: more or less specific structure):
            For Each info As ObleZa.Common.DAP.TlvBinary.KsTlvBinInfoEx In gc
               Select Case info.TagID

                  Case 203520  ' 0x31B00 // Block of z07Shift - Entries

                     Dim s As New TmxShiftItem
                     Dim obj As Object = s
                     TmxTlvHandler.FromTlv(t4, info, obj)
                     Me.Add(s)
               End Select
            Next
            Return (True)
         Catch ex As Exception
            Return (False)
         Finally
            If Not MS Is Nothing Then MS.Close() : MS.Dispose()
         End Try
      End Function
#End Region

      ''' <summary>Erzeugen von Clone/Deep-Copy
      '''  using BinaryFormatter to get clone of object 
      '''  (Can also be used with strings using BinaryFormatter serializing to base64)
      '''  <para>Clone objects from class and use clones (little overhead; caller should have used NEW!)
      '''      dim SomeClassObject1 = SomeClassObject.MyClone
      '''      dim SomeClassObjectStr64 = SomeClassObject.MyCloneStrB64
      '''  Remarks:
      '''  Never inherit binary-formatter relevant attributes - Thus repeat it in inherited classes!
      '''  <para>Do NOT inherit from KsTlvCHBase - Instead add NEW class attributes, handle "from - to"
      '''  <para>DO NOT try to BINARY SERIALIZE KsWCF1ResCodeEx and others here based on KsTlvBinInfoEx - 
      '''  Binary-formatter seems to be too weak. Instead: use envelopes as the outer shell
      '''  (See: TMX-Project in directory "H:\ProjSvcT\TmxDto") which implement and define the "ISerializable" interface)
      '''  Binary-serialize them and attach them to KsSimpleProperty (1:1) as ByteArray</summary>
      ''' <returns>Clone object or NOTHING</returns>
      ''' <remarks>DO NOT INHERIT ANY EVENTS etc. possibly injected in sources via AddHandler
      '''  Instead: Declare them as WithEvents
      '''     ie: Public WithEvents MyEvents As KsCHBase - or 
      '''         Public Event MyError As KsErrBase.DelegateError
      '''  Provide them seperately by the inheriting class if an error has to be processed by the owner</remarks>
      Public Function MyClone() As TmxShiftCol
         SyncLock _thrdObj
            Try
               Dim bf As New Binary.BinaryFormatter
               Dim ms As New IO.MemoryStream
               bf.Serialize(ms, Me)   ' Writes to stream
               ms.Position = 0
               Return (CType(bf.Deserialize(ms), TmxShiftCol))  ' Reads from stream (to enlarged var)!!!
            Catch ex As Exception
               Return (Nothing)
            End Try
         End SyncLock
      End Function
      '
      ''' <summary>Erzeugen von Clone/Deep-Copy
      '''  using BinaryFormatter to get clone of object 
      '''  (Can also be used with strings using BinaryFormatter serializing to base64)
      '''  <para>Clone objects from class and use clones (little overhead; caller should have used NEW!)
      '''      dim SomeClassObject1 = SomeClassObject.MyClone
      '''      dim SomeClassObjectStr64 = SomeClassObject.MyCloneStrB64
      '''  Remarks:
      '''  Never inherit binary-formatter relevant attributes - Thus repeat it in inherited classes!
      '''  <para>Do NOT inherit from KsTlvCHBase - Instead add NEW class attributes, handle "from - to"
      '''  <para>DO NOT try to BINARY SERIALIZE KsWCF1ResCodeEx and others here based on KsTlvBinInfoEx - 
      '''  Binary-formatter seems to be too weak. Instead: use envelopes as the outer shell
      '''  (See: TMX-Project in directory "H:\ProjSvcT\TmxDto") which implement and define the "ISerializable" interface)
      '''  Binary-serialize them and attach them to KsSimpleProperty (1:1) as ByteArray</summary>
      ''' <returns>Clone object converted to Base64 as STR</returns>
      ''' <remarks>DO NOT INHERIT ANY EVENTS etc. possibly injected in sources via AddHandler
      '''  Instead: Declare them as WithEvents
      '''     ie: Public WithEvents MyEvents As KsCHBase - or 
      '''         Public Event MyError As KsErrBase.DelegateError
      '''  Provide them seperately by the inheriting class if an error has to be processed by the owner</remarks>
      Public Function MyCloneStrB64() As String
         SyncLock _thrdObj
            Try
               Dim bf As New Binary.BinaryFormatter
               Dim ms As New IO.MemoryStream
               bf.Serialize(ms, Me)   ' Writes to stream
               ms.Position = 0
               Return (Convert.ToBase64String(ms.ToArray))
            Catch ex As Exception
               Return (String.Empty)
            End Try
         End SyncLock
      End Function
      ' *** ############### Deserialize the Base64 binary encoded String:
      Public Shared Function Deserial(ByVal DataB64 As String) As TmxShiftCol
         Try
            Return (Deserial(New IO.MemoryStream(Convert.FromBase64String(DataB64))))
         Catch ex As Exception
            Return (Nothing)
         End Try
      End Function
      Public Shared Function Deserial(ByVal Data As Byte()) As TmxShiftCol
         Try
            Return (Deserial(New IO.MemoryStream(Data)))
         Catch ex As Exception
            Return (Nothing)
         End Try
      End Function
      Public Shared Function Deserial(ByVal MS As IO.MemoryStream) As TmxShiftCol
         Try
            Dim bf As New Binary.BinaryFormatter
            bf.Binder = New ShiftColBinder
            MS.Position = 0
            Return (CType(bf.Deserialize(MS), TmxShiftCol))
         Catch ex As Exception
            Return (Nothing)
         End Try
      End Function

      ''' <summary>Admits only the types of a shift collection: shifts with their dates, figures, trips and booking items. Also used by QuavitoShiftItem.Deserial.</summary>
      Friend NotInheritable Class ShiftColBinder
         Inherits System.Runtime.Serialization.SerializationBinder
         Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            For Each t As Type In New Type() {GetType(TmxShiftCol), GetType(TmxShiftItem), GetType(QuavitoShiftDateItem), GetType(QuavitoShiftDiffMoneyItem), _
                  GetType(TmxTripCol), GetType(QuavitoTripItem), GetType(QuavitoShiftAddBookItemCol), GetType(QuavitoShiftAddBookItemCol.TmxBookItemColMode), _
                  GetType(TmxShiftAddBookItem), GetType(ArrayList), GetType(Object)}
               If typeName = t.FullName Then Return (t)
            Next
            Throw New System.Runtime.Serialization.SerializationException("Type not allowed: " & typeName)
         End Function
      End Class

   End Class
#End Region 'Helper classes
End Namespace
