Imports System.IO

Namespace Data.Dex3
    ''' <summary>
    ''' Second half of KsDx3PackageBase: reading a package from the transmission stream, in the
    ''' layout ToTransmStream writes (128-byte header, hash, payload type, payload).
    ''' </summary>
    Partial Public Class KsDx3PackageBase

        ''' <summary>
        ''' Reads the next part of a package from Stream. The received bytes are kept in the
        ''' transmit stream (HeaderStream); no byte beyond the announced total length is read, so
        ''' a following package stays in the stream. Returns OK while the package is incomplete,
        ''' HasFullPackage once it is complete (payload decrypted and checked, derived data set),
        ''' EndTrnspOK when the stream gave no data, EndTrnspFmtLenErr for a header or length that
        ''' does not fit the protocol (LastException is a KsDx3FormatException), EndTrnspError for
        ''' a transport failure and EndTrnspFrmtErr for any other failure.
        ''' </summary>
        Public Function FromTransmStream(ByRef Stream As System.IO.Stream, ByRef ReadBytes As Integer) As KsDx3DataHandleResults
            Dim Aborted As Boolean = False
            ReadBytes = 0
            Try
                _LastExcpt = Nothing
                If Stream Is Nothing Then Throw New ArgumentNullException("Stream", "No valid streamobject!")
                If _Transm Is Nothing Then _Transm = New MemoryStream
                If _CtrlRecCompl Then Return KsDx3DataHandleResults.HasFullPackage

                Dim Need As Long
                If Not _CtrlHdrCompl Then
                    Need = cDataStart - _Transm.Length
                Else
                    Need = _LenTotal - _Transm.Length
                End If
                Dim Buff(CInt(Math.Min(Need, 10240)) - 1) As Byte
                If Buff.Length > 0 Then
                    ReadBytes = Stream.Read(Buff, 0, Buff.Length)
                    If ReadBytes < 1 Then Return KsDx3DataHandleResults.EndTrnspOK
                    _Transm.Position = _Transm.Length
                    _Transm.Write(Buff, 0, ReadBytes)
                    If _dlgtSendDate IsNot Nothing Then _dlgtSendDate.Invoke(DateTime.UtcNow, False, Aborted)
                    If Aborted Then Return KsDx3DataHandleResults.Aborted
                End If

                If Not _CtrlHdrCompl Then
                    If _Transm.Length < cDataStart Then Return KsDx3DataHandleResults.OK
                    If Not SetHeaderDataFromStream(_Transm) Then
                        If TypeOf _LastExcpt Is KsDx3FormatException Then Return KsDx3DataHandleResults.EndTrnspFmtLenErr
                        Return KsDx3DataHandleResults.EndTrnspFrmtErr
                    End If
                End If
                If _Transm.Length < _LenTotal Then Return KsDx3DataHandleResults.OK

                ' Complete: hash and payload type, then the payload itself.
                If Not SetHeaderDataFromStream(_Transm) Then Return KsDx3DataHandleResults.EndTrnspFrmtErr
                Dim DataStart As Integer = cDataStart + _LenHash + _LenPayloadType
                Dim PlData(_LenTotal - DataStart - 1) As Byte
                _Transm.Position = DataStart
                _Transm.Read(PlData, 0, PlData.Length)
                _Transm.Position = _Transm.Length

                ' The same package types as in ToTransmStream travel without hash and encryption.
                If PlData.Length > 0 And
                    Not (_PackageType = KsDx3PackageTypes.ConnectResp Or
                         _PackageType = KsDx3PackageTypes.ErrorClt Or
                         _PackageType = KsDx3PackageTypes.ErrorSvr Or
                         _PackageType = KsDx3PackageTypes.SignIn) Then
                    If _dlgtWrkCrpt IsNot Nothing Then
                        Dim Plain() As Byte = Nothing
                        If Not _dlgtWrkCrpt.Invoke(False, _Key, PlData, Plain) Then
                            Throw New KsDx3FormatException(557, "Sicherheitsfehler:" & vbNewLine & _
                                                           "Die Daten konnten nicht entschlüsselt werden.")
                        End If
                        PlData = Plain
                    End If
                    If _dlgtWrkHash IsNot Nothing AndAlso _LenHash > 0 Then
                        If Not System.Convert.ToBase64String(_dlgtWrkHash.Invoke(PlData)).Equals(_PackageHashVal) Then
                            Throw New KsDx3FormatException(558, "Sicherheitsfehler:" & vbNewLine & _
                                                           "Der Hash der Daten stimmt nicht.")
                        End If
                    End If
                End If
                If _Data IsNot Nothing Then _Data.Dispose()
                _Data = New MemoryStream
                _Data.Write(PlData, 0, PlData.Length)
                _Data.Position = 0
                _CtrlRecCompl = True
                If Not SetInheritedData() Then
                    Throw New ApplicationException("Die Daten einer abgeleiteten Klasse" & vbNewLine & "konnten nicht gesetzt werden!")
                End If
                Return KsDx3DataHandleResults.HasFullPackage

            Catch fex As KsDx3FormatException
                _LastExcpt = fex
                Return KsDx3DataHandleResults.EndTrnspFmtLenErr
            Catch ioex As IOException
                _LastExcpt = ioex
                Return KsDx3DataHandleResults.EndTrnspError
            Catch sex As System.Net.Sockets.SocketException
                _LastExcpt = sex
                Return KsDx3DataHandleResults.EndTrnspError
            Catch ex As Exception
                _LastExcpt = ex
                Return KsDx3DataHandleResults.EndTrnspFrmtErr
            End Try
        End Function

        ''' <summary>
        ''' Takes the header fields from a transmit stream that starts with a package header, and
        ''' hash and payload type as far as the stream holds them. The position of the stream is
        ''' kept. False (LastException a KsDx3FormatException) when the stream holds no DEX3 header
        ''' or its lengths are out of range.
        ''' </summary>
        Protected Function SetHeaderDataFromStream(ByVal Stream As System.IO.MemoryStream) As Boolean
            Dim OrgPos As Long = -1
            Try
                _LastExcpt = Nothing
                If Stream Is Nothing OrElse Stream.Length < cDataStart Then Return False
                OrgPos = Stream.Position
                Stream.Position = 0
                Dim br As New BinaryReader(Stream)
                Dim Proto As String = New System.Text.ASCIIEncoding().GetString(br.ReadBytes(cProtoLen)).Trim
                If Not Proto.StartsWith(cProtokoll) Then
                    Throw New KsDx3FormatException(551, "Formatfehler:" & vbNewLine & "Kein DEX3-Paket.")
                End If
                _Protocoll = Proto
                _CtrlVrsCompl = True

                Dim LenTotal As Int32 = br.ReadInt32
                Dim PackType As Int32 = br.ReadInt32
                Dim PackCrypt As Int32 = br.ReadInt32
                Dim PackHash As Int32 = br.ReadInt32
                Dim LenHash As UInt16 = br.ReadUInt16
                Dim LenPlType As UInt16 = br.ReadUInt16
                br.ReadInt64() ' payload length before encryption
                Dim DataPos As Int64 = br.ReadInt64
                Dim DataTot As Int64 = br.ReadInt64
                Dim PGuid As New Guid(br.ReadBytes(16))
                Dim PCounter As Int32 = br.ReadInt32

                If LenTotal < cDataStart Or LenTotal > cPackMaxLen Or LenHash > cMaxHshLen Or LenPlType > cPayLdLen Or
                   cDataStart + CInt(LenHash) + CInt(LenPlType) > LenTotal Then
                    Throw New KsDx3FormatException(552, "Formatfehler:" & vbNewLine & "Ungültige Paketlänge.")
                End If

                _LenTotal = LenTotal
                _PackageType = CType(PackType, KsDx3PackageTypes)
                _CtrlTypCompl = True
                ' Crypt first: its setter may preset a hash type, which the received one replaces.
                PackageCrypt = CType(PackCrypt, KsDx3PackageCryptType)
                PackageHash = CType(PackHash, KsDx3PackageHashType)
                _LenHash = LenHash
                _LenPayloadType = LenPlType
                _DataPos = DataPos
                _LenDataTot = DataTot
                _Guid = PGuid
                _ProcessCounter = PCounter
                _CtrlHdrCompl = True

                If Stream.Length >= cDataStart + CInt(_LenHash) + CInt(_LenPayloadType) Then
                    Stream.Position = cDataStart
                    _PackageHashVal = System.Convert.ToBase64String(br.ReadBytes(_LenHash))
                    _PayloadType = New System.Text.UTF8Encoding().GetString(br.ReadBytes(_LenPayloadType))
                    _CtrlHshCompl = True
                End If
                Return True
            Catch ex As Exception
                _LastExcpt = ex
                Return False
            Finally
                If OrgPos > -1 Then Stream.Position = OrgPos
            End Try
        End Function

    End Class
End Namespace
