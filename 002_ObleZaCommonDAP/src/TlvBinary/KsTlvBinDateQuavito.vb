Namespace TlvBinary
    ''' <summary>
    ''' Der Datum-Zeit-TLV (Typ &amp;H16) unter seinem zweiten Namen: KsTlvBinDateTmx, wie ihn die
    ''' Aufrufer mit dem Typ KsTlvBinDataTypes.DateQuavito einlesen.
    ''' </summary>
    <Serializable()> Public Class KsTlvBinDateQuavito
        Inherits KsTlvBinDateTmx

        Public Sub New(ByRef Data() As Byte)
            MyBase.New(Data)
        End Sub

    End Class
End Namespace
