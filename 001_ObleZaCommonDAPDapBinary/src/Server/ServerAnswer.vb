' Holds a structured TLV record with tag 8192 whose children are two strings and three nested
' records, each kept by name in TagDict. Every constructor runs Initialize first, so the typed
' properties find their entries; those properties read and write TagDict on every call. The
' byte-based constructors cut one record out of an array or stream and pass it to the base
' FromTlvBytes. Decoding the payload happens in the SetBytesNotify handler, which rebuilds TagDict
' and replaces each child whose tag ID it finds.
Imports ObleZa.Common.DAP.TlvBinary
Imports System.IO

Namespace Server
    <Serializable()>
    Public Class ServerAnswer
        Inherits KsTlvBinBase
        ''' <summary>
        '''     ServerAnswer: Initialization...
        ''' </summary>
        Private Sub Initialize()

            Me.TagID = 8192

            Me.mBytTypId = KsTlvBinDataTypes.TLVstruct


            Me.TagDict = New KsTagCollector
            ' These names and IDs must match the Case values in ServerAnswer_SetBytesNotify. 8704
            ' and 8960, used there for the nested records, are also the IDs that SystemResponse
            ' and SystemRequestedData set in their own Initialize.
            Me.TagDict.Add("ServerID", New KsTlvBinString(8193))
            Me.TagDict.Add("ServerVers", New KsTlvBinString(8194))
            Me.TagDict.Add("ServerResponse", New ServerResponse())
            Me.TagDict.Add("SystemResponse", New SystemResponse())
            Me.TagDict.Add("SystemRequestedData", New SystemRequestedData())

        End Sub

        Public Sub New()
            MyBase.New()

            Call Me.Initialize()

        End Sub

        Public Sub New(ByVal ServerID As String, ByVal ServerVers As String)
            MyBase.New()
            Call Me.Initialize()

            Me.ServerID = ServerID
            Me.ServerVers = ServerVers

        End Sub

        ''' <summary>
        ''' Fields are assigned only after Initialize, because the property setters write into the
        ''' TagDict entries that Initialize creates.
        ''' </summary>
        Public Sub New(ByVal ServerID As String, ByVal ServerVers As String, _
                                ByVal ServerResp As ServerResponse)
            MyBase.New()
            Call Me.Initialize()

            Me.ServerID = ServerID
            Me.ServerVers = ServerVers
            Me.SvrResp = ServerResp

        End Sub

        Public Sub New(ByVal ServerID As String, ByVal ServerVers As String, _
                ByVal ServerResp As ServerResponse, ByVal SystemResp As SystemResponse)
            MyBase.New()
            Call Me.Initialize()

            Me.ServerID = ServerID
            Me.ServerVers = ServerVers
            Me.SvrResp = ServerResp
            Me.SystemResp = SystemResp

        End Sub

        Public Sub New(ByVal ServerID As String, ByVal ServerVers As String, _
                               ByVal ServerResp As ServerResponse, ByVal SystemResp As SystemResponse, _
                               ByVal SystemReqData As SystemRequestedData)
            MyBase.New()
            Call Me.Initialize()

            Me.ServerID = ServerID
            Me.ServerVers = ServerVers
            Me.SvrResp = ServerResp
            Me.SystemResp = SystemResp
            Me.SysReqData = SystemReqData

        End Sub

        Public Sub New(ByRef Data() As Byte)
            MyBase.New()
            Call Me.Initialize()

            MyBase.FromTlvBytes(Data)

        End Sub

        ''' <summary>
        ''' Copies exactly Info.TotLength bytes starting at Info.Start into a zero-based buffer.
        ''' With Start 10 and TotLength 6, Data(10) to Data(15) become indexes 0 to 5; the upper
        ''' bound TotLength - 1 gives TotLength elements. ConstrainedCopy throws if the range runs
        ''' past the end of Data.
        ''' </summary>
        Public Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            MyBase.New()
            Call Me.Initialize()

            Dim tmpTlvVal(Info.TotLength - 1) As Byte

            Array.ConstrainedCopy(Data, Info.Start, tmpTlvVal, 0, Info.TotLength)
            MyBase.FromTlvBytes(tmpTlvVal)

        End Sub

        ''' <summary>
        ''' Seeks to Info.Start and reads the record with one Read call. If Read returns fewer than
        ''' TotLength bytes, EndOfStreamException is thrown instead of decoding a truncated record.
        ''' </summary>
        Public Sub New(ByRef DataStream As FileStream, ByVal Info As KsTlvBinInfoEx)
            MyBase.New()
            Call Me.Initialize()

            Dim tmpTlvVal(Info.TotLength - 1) As Byte

            DataStream.Position = Info.Start
            If DataStream.Read(tmpTlvVal, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()

            MyBase.FromTlvBytes(tmpTlvVal)

        End Sub

        ''' <summary>
        ''' Same steps as the FileStream overload. Position is moved past the record, so a caller
        ''' reading other records from the same stream must seek again.
        ''' </summary>
        Public Sub New(ByRef DataStream As MemoryStream, ByVal Info As KsTlvBinInfoEx)
            MyBase.New()
            Call Me.Initialize()

            Dim tmpTlvVal(Info.TotLength - 1) As Byte

            DataStream.Position = Info.Start
            If DataStream.Read(tmpTlvVal, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()

            MyBase.FromTlvBytes(tmpTlvVal)

        End Sub
#Region "Properties"

        Public Property ServerID() As String
            Get
                ' Reads through TagDict on each call, so after decoding it returns the
                ' KsTlvBinString the handler stored under ServerID, not the one Initialize
                ' created.
                Return Me.TagDict.GetTag(Of KsTlvBinString)("ServerID").value
            End Get
            Set(value As String)
                Me.TagDict.GetTag(Of KsTlvBinString)("ServerID").value = value
            End Set
        End Property

        Public Property ServerVers() As String
            Get
                Return Me.TagDict.GetTag(Of KsTlvBinString)("ServerVers").value
            End Get
            Set(value As String)
                Me.TagDict.GetTag(Of KsTlvBinString)("ServerVers").value = value
            End Set
        End Property

        Public Property SvrResp() As ServerResponse
            Get

                Dim tmpRetObj As ServerResponse

                ' Any exception raised by GetTag yields Nothing instead of reaching the caller.
                Try
                    tmpRetObj = Me.TagDict.GetTag(Of ServerResponse)("ServerResponse")

                Catch ex As Exception
                    tmpRetObj = Nothing
                End Try

                Return tmpRetObj

            End Get

            Set(value As ServerResponse)
                ' Only KeyNotFoundException is caught; any other exception from the assignment
                ' reaches the caller.
                Try
                    Me.TagDict.Item("ServerResponse") = value
                Catch ex As KeyNotFoundException

                    Me.TagDict.Add("ServerResponse", New ServerResponse())
                End Try
            End Set
        End Property

        Public Property SystemResp() As SystemResponse
            Get

                Dim tmpRetObj As SystemResponse

                Try
                    tmpRetObj = Me.TagDict.GetTag(Of SystemResponse)("SystemResponse")

                Catch ex As Exception
                    tmpRetObj = Nothing
                End Try

                Return tmpRetObj

            End Get

            Set(value As SystemResponse)

                Try
                    Me.TagDict.Item("SystemResponse") = value
                Catch ex As KeyNotFoundException

                    Me.TagDict.Add("SystemResponse", New SystemResponse())
                End Try
            End Set
        End Property

        Public Property SysReqData() As SystemRequestedData
            Get

                Dim tmpRetObj As SystemRequestedData

                Try
                    tmpRetObj = Me.TagDict.GetTag(Of SystemRequestedData)("SystemRequestedData")

                Catch ex As Exception
                    tmpRetObj = Nothing
                End Try

                Return tmpRetObj

            End Get

            Set(value As SystemRequestedData)
                Try
                    Me.TagDict.Item("SystemRequestedData") = value
                Catch ex As KeyNotFoundException

                    Me.TagDict.Add("SystemRequestedData", New SystemRequestedData())
                End Try
            End Set
        End Property

#End Region

#Region "Events"

        ''' <summary>
        ''' Server Answer tlv deserialization: Here we analyse the tlv bytes
        ''' </summary>
        Private Sub ServerAnswer_SetBytesNotify(ByVal sender As Object, ByRef e As KsTlvBinBase.GetSetTlvHandlerEventArgs) Handles MyBase.SetBytesNotify
            Try
                ' IsHandled is set before any work, so it stays True even when decoding fails and
                ' ResultOk ends False.
                e.IsHandled = True

                'get backup of this message tlv id
                Dim tmpTlvTid As Integer = Me.TagID

                'now reinit with server answer tlv type, otherwise the factory won't be able to approve if tlv is ok
                Call Me.Initialize()
                ' Initialize has just set TagID back to 8192 and replaced every child with its
                ' default. Restoring the saved ID keeps a custom TagID across decoding, and fields
                ' missing from the payload come back at defaults rather than keeping earlier
                ' values.
                Me.TagID = tmpTlvTid

                'get tlv self content, skipping the tlv id and length byte(s)
                Dim tmpTlvVal() As Byte = GetDataBytes()

                'Get tlv values
                Dim tmpTlvDecoder As New KsTlvBinNativeTypeFactory(tmpTlvVal)
                Dim tmpExist As Boolean

                ' If tmpExist comes back False, the loop is skipped, TagDict keeps the defaults
                ' from Initialize, and ResultOk is still set True.
                Dim tmpTlvCol As KsGenericCollection(Of KsTlvBinInfoEx) = tmpTlvDecoder.AnalyseData(tmpExist)

                If tmpExist = True Then
                    For Each tlvDef As KsTlvBinInfoEx In tmpTlvCol


                        ' Each tlvDef locates one child inside tmpTlvVal, and a new object built
                        ' from that slice replaces the default entry. Unknown tag IDs are ignored,
                        ' and a tag that appears twice keeps its later occurrence.
                        Select Case tlvDef.TagID
                            Case 8193
                                TagDict.Item("ServerID") = New KsTlvBinString(tmpTlvVal, tlvDef)

                            Case 8194
                                TagDict.Item("ServerVers") = New KsTlvBinString(tmpTlvVal, tlvDef)

                            Case 8448
                                TagDict.Item("ServerResponse") = New ServerResponse(tmpTlvVal, tlvDef)

                            Case 8704
                                TagDict.Item("SystemResponse") = New SystemResponse(tmpTlvVal, tlvDef)

                            Case 8960
                                TagDict.Item("SystemRequestedData") = New SystemRequestedData(tmpTlvVal, tlvDef)

                        End Select
                    Next
                End If
                e.ResultOk = True

            Catch ex As Exception
                ' After an exception TagDict is partly decoded: children handled before the
                ' failure are replaced, and the rest stay at their defaults.
                e.ResultOk = False
            End Try

        End Sub

#End Region
    End Class
End Namespace
