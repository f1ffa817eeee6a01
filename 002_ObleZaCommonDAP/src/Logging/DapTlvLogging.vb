' Provides two containers of log items that serialize as one TLV frame tagged 0xFF00: a
' CollectionBase list with indexed access and a generic queue with first-in, first-out order. Both
' encode each item whose DapTAG is 0xFE00 through its own ToTLV, concatenate the results and put a
' header in front whose length field is the payload length. Decoding runs the other way. It clears
' the container, skips the outer header and reads each item header with DAPTlvInfo. It then hands
' 0xFE00 items to DAPLogBaseItem.FromTLV, taking their text from TLV_Factory.GetDATAofStream,
' which also reports where the next item starts.
Imports ObleZa.Common.DAP.Interfaces
Imports ObleZa.Common.DAP.GeneralExceptions
Imports ObleZa.Common.DAP.TLV

Namespace Logging

    ''' <summary>
    ''' Turns failures into return values: Add, Remove and RemoveAt return False instead of
    ''' throwing, and the indexer returns Nothing.
    ''' </summary>
    <System.Serializable()> _
    Public Class DAPTlvLogItemCollection
        Inherits System.Collections.CollectionBase
        Implements IDapTlvBase

        ''' <summary>
        ''' The queue class below uses the same outer tag and item layout, so a frame written by
        ''' either class has the same form.
        ''' </summary>
        Const DapTagDEC As Integer = &HFF00

        Public Overridable Function Add(ByVal DAPLogItem As IDapLogItem) As Boolean
            Try
                Me.List.Add(DAPLogItem)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Overridable Function Remove(ByVal DAPLogItem As IDapLogItem) As Boolean
            Try
                Me.List.Remove(DAPLogItem)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' An index outside 0 to Count-1 makes RemoveAt throw, which becomes a False result.
        ''' </summary>
        Public Function RemoveAt(ByVal Index As Integer) As Boolean
            Try
                Me.List.RemoveAt(Index)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing instead of throwing for a bad index or an unexpected element type, so
        ''' callers must check for Nothing.
        ''' </summary>
        Default Public Overridable ReadOnly Property DAPLogItem(ByVal Index As Integer) As IDapLogItem
            Get
                Try
                    Return DirectCast(Me.List(Index), IDapLogItem)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

#Region " IDAPTLVBasis "
        ''' <summary>
        ''' Only items tagged 0xFE00 are encoded; items tagged 0xFE01 to 0xFE03, or with any other
        ''' tag, are silently left out. For example, two 0xFE00 items whose TLV strings are 30 and
        ''' 40 characters long give a 70-character payload and LENdec 70.
        ''' </summary>
        Friend Overridable Function EncodeData() As String
            Dim TlvData As String = ""
            Dim tlvI As New TLV.DAPTlvInfo
            tlvI.TAGdec = DapTagDEC
            tlvI.BtType = 0
            ' Itm is typed Object; it is cast to IDapLogItem to read the tag and, for 0xFE00, to
            ' DAPLogBaseItem to encode it, so any other class carrying that tag throws
            ' InvalidCastException.
            For Each Itm In Me.List
                Select Case DirectCast(Itm, IDapLogItem).DapTAG
                    Case &HFE00
                        TlvData &= DirectCast(Itm, DAPLogBaseItem).ToTLV
                    Case &HFE01
                        'An Anachronism!!
                    Case &HFE02
                        'Overengeneering for the moment....
                    Case &HFE03
                        'Out of Order!!
                End Select
            Next

            tlvI.TAGdec = DapTagDEC
            tlvI.BtType = 0
            ' The header length covers only the item payload, not the header itself.
            tlvI.LENdec = TlvData.Length

            Return tlvI.MakeTlvString & TlvData
        End Function

        ''' <summary>
        ''' Returns False when an item's FromTLV fails, keeping the items decoded before it, and
        ''' throws DAPPackageDecodeException for any tag other than 0xFE00. The outer header is
        ''' skipped without checking its tag or length, so decoding runs to the end of Data rather
        ''' than stopping at the declared length.
        ''' </summary>
        Friend Overridable Function DecodeData(ByVal Data As String) As Boolean
            'Es wird immer nur minimal sicherheitshalber getestet...

            Dim ResultOK As Boolean = True

            Dim ActDataPos As Integer = 0
            Dim ValueLen As Integer = 0 'Needs to be initialized, but unused.
            Dim Nextpos As Integer = 0
            Dim aTlvInfo As New DAPTlvInfo

            ' Clearing first means a failed or throwing decode leaves only the items decoded so
            ' far, never the previous contents.
            Me.List.Clear()
            'Jetzt minimal die eigentliche Datenmenge testen!
            'Leider vereinen wir hier auch "triviale" Typen wie z.B. Text oder Ints
            'die nicht unbedingt eine Prüfung wert sind... Naja

            ActDataPos = 18
            ' Decoding starts at offset 18 to skip the frame's own header. Each pass reads the
            ' next 18-character item header; a frame with no items ends the loop at once, and an
            ' incomplete item header makes Substring throw.
            Do While Nextpos >= 0 AndAlso ActDataPos < Data.Length
                ' Reads only the tag of the next item; GetDATAofStream below starts again at the
                ' same ActDataPos.
                aTlvInfo.GetInfos(Data.Substring(ActDataPos, 18))
                Dim logRow As DAPLogBaseItem

                Select Case aTlvInfo.TAGdec
                    Case &HFE00
                        logRow = New DAPLogBaseItem
                        ' GetDATAofStream returns the item's text for FromTLV and sets Nextpos to
                        ' where the next item begins; the loop continues only while Nextpos stays
                        ' non-negative.
                        If (logRow.FromTLV(TLV.TLV_Factory.GetDATAofStream(Data, ActDataPos, Nextpos))) Then
                            ' Going through Add keeps the same wrapping used for outside callers;
                            ' its result is ignored here.
                            Me.Add(logRow)
                            ActDataPos = Nextpos
                        Else
                            ResultOK = False
                            Exit Do
                        End If
                    Case &HFE01
                        Throw New DAPPackageDecodeException("This TAG is not supported in this version. (TAG: " & aTlvInfo.TAGhex & ")", _
                                                            "DAPTlvLogItemCollection.DecodeData")
                    Case &HFE02
                        Throw New DAPPackageDecodeException("This TAG is not supported in this version. (TAG: " & aTlvInfo.TAGhex & ")", _
                                                            "DAPTlvLogItemCollection.DecodeData")
                    Case &HFE03
                        Throw New DAPPackageDecodeException("This TAG is not supported in this version. (TAG: " & aTlvInfo.TAGhex & ")", _
                                                            "DAPTlvLogItemCollection.DecodeData")
                    ' An unrecognised tag aborts the whole decode instead of skipping the item.
                    Case Else
                        Throw New DAPPackageDecodeException("A ""TLV_Factory.GetTLVofStream""-call returned a failure-value. (TAG: " & aTlvInfo.TAGhex & ")", _
                                                            "DAPUser.DecodeData")
                End Select
            Loop

            Return ResultOK
        End Function

        Public ReadOnly Property DataType() As Integer Implements IDapTlvBase.DataType
            Get
                ' Always 0, matching the BtType written into the frame header.
                Return 0
            End Get
        End Property

        Public Function FromTLV(ByVal Data As String) As Boolean Implements IDapTlvBase.FromTLV
            Return DecodeData(Data)
        End Function

        Public ReadOnly Property Length() As Integer Implements IDapTlvBase.Length
            Get
                ' Encodes the entire frame on each call and subtracts the header, so the cost
                ' grows with the number of items.
                Return (Me.EncodeData.Length - 18)
            End Get
        End Property

        Public ReadOnly Property TAGdec() As Integer Implements IDapTlvBase.TAGdec
            Get
                Return DapTagDEC
            End Get
        End Property

        Public Function ToTLV() As String Implements IDapTlvBase.ToTLV
            Return EncodeData()
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Uses the same frame format as DAPTlvLogItemCollection but keeps items first-in, first-out;
    ''' DAPLogWriter drains it with Dequeue.
    ''' </summary>
    <System.Serializable()> _
    Public Class DAPTlvLogItemQueue
        Inherits System.Collections.Generic.Queue(Of IDapLogItem)
        Implements IDapTlvBase

        Const DapTagDEC As Integer = &HFF00

        'Only "Add" is covered. The Queue handles all other opertions (No Remove!).
        Public Overridable Function Add(ByVal DAPLogItem As IDapLogItem) As Boolean
            ' Wrapping Enqueue lets DAPLogWriter.Add treat a False result as status code 3.
            Try
                Me.Enqueue(DAPLogItem)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

#Region " IDAPTLVBasis "
        ''' <summary>
        ''' Encodes in queue order from ToArray, which copies the items, so encoding dequeues
        ''' nothing and the queue is unchanged.
        ''' </summary>
        Friend Overridable Function EncodeData() As String
            Dim TlvData As String = ""
            Dim tlvI As New TLV.DAPTlvInfo
            tlvI.TAGdec = DapTagDEC
            tlvI.BtType = 0

            ' With an empty queue the payload is empty and only a header with length 0 is
            ' returned.
            If Me.Count > 0 Then
                For Each Itm In Me.ToArray()
                    Select Case DirectCast(Itm, IDapLogItem).DapTAG
                        Case &HFE00
                            TlvData &= DirectCast(Itm, DAPLogBaseItem).ToTLV
                        Case &HFE01
                            'An Anachronism!!
                        Case &HFE02
                            'Overengeneering for the moment....
                        Case &HFE03
                            'Out of Order!!
                    End Select
                Next
            End If

            tlvI.TAGdec = DapTagDEC
            tlvI.BtType = 0
            tlvI.LENdec = TlvData.Length

            Return tlvI.MakeTlvString & TlvData
        End Function

        ''' <summary>
        ''' Works like the collection's DecodeData but enqueues, so decoded items come out again in
        ''' stream order; throws for any tag other than 0xFE00.
        ''' </summary>
        Friend Overridable Function DecodeData(ByVal Data As String) As Boolean
            'Es wird immer nur minimal sicherheitshalber getestet...

            Dim ResultOK As Boolean = True

            Dim ActDataPos As Integer = 0
            Dim ValueLen As Integer = 0 'Needs to be initialized, but unused.
            Dim Nextpos As Integer = 0
            Dim aTlvInfo As New DAPTlvInfo

            ' Clearing first discards any items still pending before decoding starts.
            Me.Clear()
            'Jetzt minimal die eigentliche Datenmenge testen!
            'Leider vereinen wir hier auch "triviale" Typen wie z.B. Text oder Ints
            'die nicht unbedingt eine Prüfung wert sind... Naja

            ActDataPos = 18
            ' Starts at offset 18 past the frame header; a frame with no items ends the loop at
            ' once, and an incomplete item header makes Substring throw.
            Do While Nextpos >= 0 AndAlso ActDataPos < Data.Length
                ' Reads only the item's tag; GetDATAofStream below starts again at the same
                ' position.
                aTlvInfo.GetInfos(Data.Substring(ActDataPos, 18))
                Dim logRow As DAPLogBaseItem

                Select Case aTlvInfo.TAGdec
                    Case &HFE00
                        logRow = New DAPLogBaseItem
                        ' Nextpos receives the start of the next item, and the loop continues only
                        ' while it stays non-negative.
                        If (logRow.FromTLV(TLV.TLV_Factory.GetDATAofStream(Data, ActDataPos, Nextpos))) Then
                            Me.Enqueue(logRow)
                            ActDataPos = Nextpos
                        Else
                            ResultOK = False
                            Exit Do
                        End If
                    Case &HFE01
                        Throw New DAPPackageDecodeException("This TAG is not supported in this version. (TAG: " & aTlvInfo.TAGhex & ")", _
                                                            "DAPTlvLogItemCollection.DecodeData")
                    Case &HFE02
                        Throw New DAPPackageDecodeException("This TAG is not supported in this version. (TAG: " & aTlvInfo.TAGhex & ")", _
                                                            "DAPTlvLogItemCollection.DecodeData")
                    Case &HFE03
                        Throw New DAPPackageDecodeException("This TAG is not supported in this version. (TAG: " & aTlvInfo.TAGhex & ")", _
                                                            "DAPTlvLogItemCollection.DecodeData")
                    Case Else
                        ' An unknown tag aborts the whole decode instead of skipping the item.
                        Throw New DAPPackageDecodeException("A ""TLV_Factory.GetTLVofStream""-call returned a failure-value. (TAG: " & aTlvInfo.TAGhex & ")", _
                                                            "DAPUser.DecodeData")
                End Select
            Loop

            Return ResultOK
        End Function

        Public ReadOnly Property DataType() As Integer Implements IDapTlvBase.DataType
            Get
                Return 0
            End Get
        End Property

        Public Function FromTLV(ByVal Data As String) As Boolean Implements IDapTlvBase.FromTLV
            Return DecodeData(Data)
        End Function

        Public ReadOnly Property Length() As Integer Implements IDapTlvBase.Length
            Get
                Return (Me.EncodeData.Length - 18)
            End Get
        End Property

        Public ReadOnly Property TAGdec() As Integer Implements IDapTlvBase.TAGdec
            Get
                Return DapTagDEC
            End Get
        End Property

        Public Function ToTLV() As String Implements IDapTlvBase.ToTLV
            Return EncodeData()
        End Function

#End Region

    End Class

End Namespace
