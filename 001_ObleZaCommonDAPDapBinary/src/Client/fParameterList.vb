' Holds a list of parameters as one TLV array with tag &H1110 whose value is the back-to-back TLV
' bytes of fParameter records (tag &H1111). GetParamList parses that value into fParameter objects
' and SetParamList rebuilds it from a collection, so the two give opposite views of the same
' bytes. Constructors cut a record from a buffer or stream by KsTlvBinInfoEx and hand it to
' FromTlvBytes. When SetBytesNotify is raised, the handler reparses the data bytes and rewrites
' the value through SetParamList.
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports ObleZa.Common.DAP.Tools
Imports ObleZa.Common.DAP.TlvBinary

Namespace Client
#Region ":==: ParameterList :==========================================================================================================="
    <Serializable> _
    Public Class fParameterList
        Inherits KsTlvBinArray

        Private Sub Initialize()
            TagID = &H1110
        End Sub

        Sub New()
            Initialize()
        End Sub

        Sub New(ByRef Data() As Byte)
            Initialize()
            FromTlvBytes(Data)
        End Sub

        ''' <summary>
        ''' Info locates this list inside a larger buffer; the slice from Info.Start with length
        ''' TotLength is copied out and parsed on its own.
        ''' </summary>
        Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            Initialize()
            Dim byTemp(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, byTemp, 0, Info.TotLength)
            FromTlvBytes(byTemp)
        End Sub

        Sub New(ByRef DataStream As FileStream, ByVal Info As KsTlvBinInfoEx)
            Initialize()
            Dim byTemp(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            ' A read returning fewer than TotLength bytes is treated as end of stream.
            If DataStream.Read(byTemp, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()
            FromTlvBytes(byTemp)
        End Sub

        Sub New(ByRef DataStream As MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Initialize()
            Dim byTemp(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(byTemp, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()
            FromTlvBytes(byTemp)
        End Sub

#Region ":== Parameter :================================================================================================================"
        ' *********************************************************************************************************************************
        ' Sektion: : Parameter :
        '
        ' *********************************************************************************************************************************
        Function GetParamList() As KsGenericCollection(Of fParameter)

            ' Each KsTlvBinInfoEx found in Value gives the offset and length that the fParameter
            ' constructor uses to cut out its record.
            Dim data() As Byte = Value

            ' Die Ergebnisliste erzeugen
            Dim nfp As New KsTlvBinNativeTypeFactory(data)

            ' Die Ergebnis Liste mit den Taginformationen belegen
            Dim RslList As KsGenericCollection(Of KsTlvBinInfoEx)
            Dim bRslOK As Boolean
            RslList = nfp.AnalyseData(bRslOK)
            If bRslOK Then
                Dim RsArgList As New KsGenericCollection(Of Client.fParameter)
                For Each RsInfo As KsTlvBinInfoEx In RslList

                    ' Only &H1111 entries become parameters; other tags are skipped silently.
                    Select Case RsInfo.TagID
                        Case &H1111
                            RsArgList.Add(New Client.fParameter(data, RsInfo))
                    End Select
                Next RsInfo

                Return RsArgList
            Else
                ' Nothing, not an empty list, signals that analysis failed, so callers must check
                ' for it.
                Return Nothing
            End If

        End Function

        Function SetParamList(ByVal ParamList As KsGenericCollection(Of Client.fParameter)) As Boolean
            Try

                ' The first pass sums TotalLength so the buffer is allocated once; for example,
                ' parameters of 20 and 35 bytes give 55 bytes, with the second copied at offset
                ' 20.
                Dim dbParaCol As KsGenericCollection(Of fParameter) = ParamList
                Dim totLen As UInt32 = 0
                For Each Param As fParameter In dbParaCol
                    totLen += Param.TotalLength
                Next
                ' alle Daten von allen Parametern in einer Byte Liste sammeln
                Dim bData(totLen - 1) As Byte
                Dim startPos As Integer = 0
                For Each Param As fParameter In dbParaCol
                    ' Records are copied in list order, so GetParamList later returns them in the
                    ' same order.
                    Array.ConstrainedCopy(Param.GetTlvBytes, 0, bData, startPos, CInt(Param.TotalLength))
                    startPos += CInt(Param.TotalLength)
                Next
                ' den TagValue setzen
                Value = bData
                ' Ergebnis auf positive Werte
                Return True
            Catch ex As Exception
                ' Value is assigned only after every record has been copied; any exception,
                ' including one from a Nothing list, returns False.
                Return False
            End Try
        End Function

        Private Sub fParameterList_SetBytesNotify(ByVal sender As Object, ByRef e As KsTlvBinBase.GetSetTlvHandlerEventArgs) Handles MyClass.SetBytesNotify
            Try
                e.IsHandled = True

                ' Resets TagID to &H1110 before the value is rebuilt.
                Initialize()

                Dim byTemp() As Byte = GetDataBytes()

                ' Die Ergebnisliste erzeugen
                Dim nfp As New KsTlvBinNativeTypeFactory(byTemp)
                Dim RsArgList As New KsGenericCollection(Of fParameter)

                ' Die Ergebnis Liste mit den Taginformationen belegen
                Dim RslList As KsGenericCollection(Of KsTlvBinInfoEx)
                Dim bRslOK As Boolean
                ' If analysis fails, RsArgList stays empty and is still passed to SetParamList.
                RslList = nfp.AnalyseData(bRslOK)
                If bRslOK Then
                    For Each RsInfo As KsTlvBinInfoEx In RslList
                        Select Case RsInfo.TagID
                            Case &H1111
                                RsArgList.Add(New fParameter(byTemp, RsInfo))
                        End Select
                    Next RsInfo
                End If
                ' Rewriting Value from the parsed parameters re-serializes each record, so entries
                ' that are not &H1111 parameters are not kept.
                SetParamList(RsArgList)
                e.ResultOk = True
            Catch ex As Exception
                e.ResultOk = False
            End Try
        End Sub
#End Region
    End Class
#End Region
End Namespace
