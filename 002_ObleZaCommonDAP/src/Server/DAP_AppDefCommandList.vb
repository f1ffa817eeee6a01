' Wraps a list of commands as one TLV text element whose payload is the concatenated TLV text of
' each DAP_AppDefCommand in Commands. The payload is regenerated from the collection whenever
' Value is read or ToTLV runs. It is parsed back into new command objects whenever Value is set or
' FromTLV runs. The collection is therefore the state that matters, and the base Value only
' mirrors it.
Imports ObleZa.Common.DAP.TLV


Namespace Server
    Public Class DAP_AppDefCommandList
        Inherits DAPTLVAsciiText

#Region "   TAG-Definitions"

        ''' <summary>
        ''' Tag of the list element itself, given to the base constructor.
        ''' </summary>
        Private Const ADC_LIST As Integer = 1008

#End Region

#Region "   Member-Definitions"

        Private Col As DapTlvCollection(Of DAP_AppDefCommand)

#End Region

#Region "---[Constructor]-----------------------------------"

        Public Sub New()
            MyBase.New(ADC_LIST)

            Col = New DapTlvCollection(Of DAP_AppDefCommand)
        End Sub

#End Region

#Region "-------[Properties]-------------------------------"

        Public Overloads ReadOnly Property TAGdec() As Integer
            Get
                Return MyBase.TAGdec
            End Get

        End Property

        Public Overloads ReadOnly Property TAGhex() As String
            Get
                Return MyBase.TAGhex
            End Get
        End Property

        Public Overrides Property Value() As String
            Get
                MyBase.Value() = Col.EncodeData()
                Return MyBase.Value()
            End Get

            Set(ByVal Value As String)
                MyBase.Value() = Value
                Col.DecodeData(MyBase.Value)
            End Set

        End Property

#End Region

#Region "-------[Public Functions]------------------------"

        ''' <summary>
        ''' Decoding replaces the whole collection; the returned flag comes from the base parse
        ''' only.
        ''' </summary>
        Public Overrides Function FromTLV(ByVal Data As String) As Boolean
            Dim Result As Boolean = MyBase.FromTLV(Data)
            Col.DecodeData(MyBase.Value)
            Return Result
        End Function

        Public Overrides Function ToTLV() As String
            MyBase.Value = Col.EncodeData()
            Return MyBase.ToTLV()
        End Function

        Public ReadOnly Property Commands() As DapTlvCollection(Of DAP_AppDefCommand)
            Get
                Return Col
            End Get
        End Property

#End Region

    End Class
End Namespace
