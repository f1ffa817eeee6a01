' Keeps list items in a dictionary keyed by each item's getKey and stores them as TLV records in
' one file through a QuavitoTlvFileHandler set to 262144-byte blocks with a file hash.
' WriteDataToFile and ReadDataFromFile each record the file's current hash in _HashCode after they
' work on the file. FileChanged compares that recorded hash with the hash now in the file.
Imports System.Runtime.Serialization
Imports System.Runtime.CompilerServices
Imports ObleZa.Common.DAP.TlvBinary


Namespace TlvHandling

    <Serializable()> _
    Public Class QuavitoSvrListHandler
        Inherits Dictionary(Of String, IQuavitoSvrLstHdlrItemTypes)

        Private _HashCode As String = String.Empty
        Private _FileName As String = String.Empty
        Private _TlvHandler As New QuavitoTlvFileHandler
        Private _BaseObj As Object
        '
        Public Sub New()
            With _TlvHandler
                .BlockSize = 262144
                .WithFileHash = True
            End With
        End Sub
        Public Sub New(ByVal Info As SerializationInfo, ByVal Context As StreamingContext)
            MyBase.New(Info, Context)
            With _TlvHandler
                .BlockSize = 262144
                .WithFileHash = True
            End With
        End Sub
        ''' <summary>
        ''' Only this constructor sets the file path and the prototype object whose runtime type
        ''' ReadDataFromFile instantiates for each record.
        ''' </summary>
        Public Sub New(ByVal FileName As String, ByVal BaseObj As Object)
            With _TlvHandler
                .BlockSize = 262144
                .WithFileHash = True
                .FilePathName = FileName
            End With
            _BaseObj = BaseObj
        End Sub
        '
        Public Function FileChanged() As Boolean
            Return Not _TlvHandler.GetFileHashB64.Equals(_HashCode)
        End Function

        ''' <summary>
        ''' Items are added without a per-item hash recalculation, and ComputeDataHash(True) runs
        ''' once after the loop. A failing item ends the loop with False, yet the hash step,
        ''' StopMultiAccess and the _HashCode update still run for what was written.
        ''' </summary>
        Public Function WriteDataToFile(ByVal Override As Boolean) As Boolean
            Dim iReturn As Boolean = True
            If Override Then
                If Not _TlvHandler.ClearFile Then
                    Return False
                End If
            End If
            If _TlvHandler.StartMultiAccess Then
                For Each LsrItem As IQuavitoSvrLstHdlrItemTypes In Me.Values
                    If Not _TlvHandler.AddData(LsrItem, False) Then
                        iReturn = False
                        Exit For
                    End If
                Next
                _TlvHandler.ComputeDataHash(True)
                _TlvHandler.StopMultiAccess()
                _HashCode = _TlvHandler.GetFileHashB64
            Else
                Return False
            End If
            '
            Return iReturn
        End Function

        Public Function ReadDataFromFile() As Boolean
            ' Clearing first means that a failed read leaves only the records read before the
            ' failure.
            Me.Clear()
            '
            Dim iReturn As Boolean = True
            Dim bOk As Boolean
            Dim clsInfoList As KsGenericCollection(Of KsTlvBinInfoEx) = _TlvHandler.AnalyseFile(bOk)
            If bOk Then
                _HashCode = _TlvHandler.GetFileHashB64
                Dim oBase As Object = Nothing
                Dim oData As Byte() = Nothing
                For Each itm As KsTlvBinInfoEx In clsInfoList
                    Dim info As KsTlvBinInfoEx = itm
                    ' A new instance per record keeps items from sharing state;
                    ' Assembly.CreateInstance needs a public parameterless constructor on the
                    ' prototype's type.
                    oBase = _BaseObj.GetType.Assembly.CreateInstance(_BaseObj.GetType.FullName)
                    oData = _TlvHandler.ReadTlvData(info, bOk)
                    If bOk Then
                        QuavitoTlvHandler.FromTlv(oData, oBase)
                        ' A duplicate key ends the read with False, and the items added so far
                        ' stay in the dictionary.
                        If Not Me.Add(CType(oBase, IQuavitoSvrLstHdlrItemTypes)) Then
                            iReturn = False
                            Exit For
                        End If
                    Else
                        iReturn = False
                        Exit For
                    End If
                Next
            Else
                iReturn = False
            End If
            Return iReturn
        End Function

        ''' <summary>
        ''' Dictionary.Add throws for a duplicate or Nothing key, and this overload turns that into
        ''' False.
        ''' </summary>
        Public Overloads Function Add(ByVal ListItem As IQuavitoSvrLstHdlrItemTypes) As Boolean
            Try
                Me.Add(ListItem.getKey, ListItem)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
