Imports System
Imports ObleZa.Common.DAP.TlvBinary

Namespace TlvHandling

    ''' <summary>
    ''' Klassen, welche wiederum als Bestandteil anderer Strukturen nach dem TLV-Struktur serialisiert werden sollen,
    ''' soll dieses Interface implementieren.
    ''' </summary>
    Public Interface ITmxTlvHdl

        ReadOnly Property TagID() As Integer

        ReadOnly Property TypeID() As KsTlvBinDataTypes

        Function FromTlv(ByVal Data As Byte()) As Boolean

        ''' <summary>
        ''' Success comes back through the ByRef ResultOK argument, while the return value carries
        ''' the encoded bytes.
        ''' </summary>
        Function ToTlv(ByRef ResultOK As Boolean) As Byte()

    End Interface

End Namespace
