Option Explicit On
Option Strict On

Imports System.Runtime.Serialization.Formatters.Binary

Namespace Kasse
<Serializable()> Public Class TmxQuavariaBtxtItemCol
    Inherits CollectionBase

#Region "Definitions"
    Private _thrdObj As New Object
    Public Enum TmxQuavariaBTxtSortModes As Integer
        TextNr = 0
        Text = 1
        KtoNr = 2
        KtoBez = 3
    End Enum
#End Region

#Region "Constructors"
#End Region

#Region "Public Methods"
    Public Function Add(ByVal BtextItm As TmxQuavariaBtxtItem) As Boolean
        Try
            Me.List.Add(BtextItm)

            ' out...
            Return True
        Catch ex As Exception
        End Try

        ' out...
        Return False
    End Function
    Public Function Remove(ByVal BTextItem As TmxQuavariaBtxtItem) As Boolean
        Try
            Me.List.Remove(BTextItem)

            ' out...
            Return True
        Catch ex As Exception
        End Try

        ' out...
        Return False
    End Function
    Public Function Remove(ByVal Index As Integer) As Boolean
        Try
            Me.List.RemoveAt(Index)

            ' out...
            Return True
        Catch ex As Exception
        End Try

        ' out...
        Return False
    End Function

    Default Public ReadOnly Property Item(ByVal Index As Integer) As TmxQuavariaBtxtItem
        Get
            Try
                Return CType(Me.List(Index), TmxQuavariaBtxtItem)
            Catch ex As Exception
            End Try

            ' out...
            Return Nothing
        End Get
    End Property

    Public Function GetBTextByID(ByVal ID As Integer) As TmxQuavariaBtxtItem
        Try
            Dim RetVal As TmxQuavariaBtxtItem = Nothing
            Dim WrkRec As TmxQuavariaBtxtItem

            ' search item...
            For Each WrkRec In Me
                If WrkRec.ID = ID Then RetVal = WrkRec : Exit For
            Next
            ' out...
            Return RetVal
        Catch ex As Exception
        End Try

        ' out...
        Return Nothing
    End Function

#Region "Clone"
    Public Function MyClone() As TmxQuavariaBtxtItemCol
        SyncLock (_thrdObj)
            Try
                ' serialize object...
                Dim BinForm As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                Dim Strm As New System.IO.MemoryStream
                BinForm.Serialize(Strm, Me) : Strm.Position = 0

                ' deserialize to copy...
                Return DirectCast(BinForm.Deserialize(Strm), TmxQuavariaBtxtItemCol)
            Catch ex As Exception
            End Try
            ' out...
            Return Nothing
        End SyncLock
    End Function
    ' my version of clone string base64 form
    Public Function MyCloneStrB64() As String
        SyncLock (_thrdObj)
            Try
                ' serialize object...
                Dim BinForm As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                Dim Strm As New System.IO.MemoryStream
                BinForm.Serialize(Strm, Me) : Strm.Position = 0

                Return Convert.ToBase64String(Strm.ToArray)
            Catch ex As Exception
            End Try
            ' out...
            Return String.Empty
        End SyncLock
    End Function
    Public Shared Function Deserial(ByVal DataB64 As String) As TmxQuavariaBtxtItemCol
        Try
            Return Deserial(New System.IO.MemoryStream(Convert.FromBase64String(DataB64)))
        Catch ex As Exception
        End Try

        ' out...
        Return Nothing
    End Function
    Public Shared Function Deserial(ByVal Data() As Byte) As TmxQuavariaBtxtItemCol
        Try
            Return Deserial(New System.IO.MemoryStream(Data))
        Catch ex As Exception
        End Try

        ' out...
        Return Nothing
    End Function
    Public Shared Function Deserial(ByVal MS As System.IO.MemoryStream) As TmxQuavariaBtxtItemCol
        Try
            ' deserialize to copy...
            Dim BinForm As New BinaryFormatter
            BinForm.Binder = New DeserialBinder
            MS.Position = 0
            Return DirectCast(BinForm.Deserialize(MS), TmxQuavariaBtxtItemCol)
        Catch ex As Exception
        End Try

        ' out...
        Return Nothing
    End Function
    ' resolves only the types this collection is made of
    Private NotInheritable Class DeserialBinder
        Inherits System.Runtime.Serialization.SerializationBinder
        Private Shared ReadOnly _sysTypes As String() = {"System.Object", "System.Collections.ArrayList", "System.String", "System.Boolean", "System.Byte", "System.Char", "System.Int16", "System.Int32", "System.Int64", "System.Single", "System.Double", "System.Decimal", "System.DateTime", "System.TimeSpan", "System.Guid"}
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Dim ownAsm As System.Reflection.Assembly = GetType(TmxQuavariaBtxtItemCol).Assembly
            Dim asmName As String = New System.Reflection.AssemblyName(assemblyName).Name
            If String.Equals(asmName, ownAsm.GetName().Name, StringComparison.OrdinalIgnoreCase) Then
                Dim t As Type = ownAsm.GetType(typeName, False)
                If t IsNot Nothing Then Return t
            ElseIf (String.Equals(asmName, "mscorlib", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(asmName, "System.Private.CoreLib", StringComparison.OrdinalIgnoreCase)) AndAlso Array.IndexOf(_sysTypes, typeName) >= 0 Then
                Return Type.GetType(typeName, True)
            End If
            Throw New System.Runtime.Serialization.SerializationException("Type not permitted: " & typeName)
        End Function
    End Class
#End Region

#End Region

#Region "MSort-Comparer"
    Public Class SortAsc
        Implements System.Collections.Generic.IComparer(Of TmxQuavariaBtxtItem)

#Region "Definitions"
        Private _SortMode As TmxQuavariaBTxtSortModes = TmxQuavariaBTxtSortModes.TextNr
#End Region

#Region "Constructors"
        Public Sub New()
        End Sub
        Public Sub New(ByVal SortMode As TmxQuavariaBTxtSortModes)
            MyBase.New()
            _SortMode = SortMode
        End Sub
#End Region

#Region "Public Methods"
        Public Function Compare(ByVal x As TmxQuavariaBtxtItem, ByVal y As TmxQuavariaBtxtItem) As Integer Implements System.Collections.Generic.IComparer(Of TmxQuavariaBtxtItem).Compare
            ' init...
            Dim RetVal As Integer = 0

            ' vergleiche...
            If x Is Nothing Then
                If y Is Nothing Then
                    ' If x is Nothing and y is Nothing, they're equal.
                    RetVal = 0
                Else
                    ' If x is Nothing and y is not Nothing, y is greater.
                    RetVal = -1
                End If
            Else
                ' If x is not Nothing
                If y Is Nothing Then
                    ' ...and y is Nothing, x is greater.
                    RetVal = 1
                Else
                    ' compare according SortMode...
                    Select Case _SortMode
                        Case TmxQuavariaBTxtSortModes.Text
                            ' If x is not Nothing and y is not Nothing
                            Dim _yTxt As String = y.BText
                            If _yTxt > x.BText Then
                                ' x is less than y
                                RetVal = -1
                            ElseIf _yTxt = x.BText Then
                                RetVal = 0
                            ElseIf _yTxt < x.BText Then
                                ' x is greater than y.
                                RetVal = 1
                            End If
                        Case TmxQuavariaBTxtSortModes.KtoNr
                            ' If x is not Nothing and y is not Nothing
                            Dim _yKtoNr As Integer = y.KtoNr
                            If _yKtoNr > x.KtoNr Then
                                ' x is less than y
                                RetVal = -1
                            ElseIf _yKtoNr = x.KtoNr Then
                                RetVal = 0
                            ElseIf _yKtoNr < x.KtoNr Then
                                ' x is greater than y.
                                RetVal = 1
                            End If
                        Case TmxQuavariaBTxtSortModes.KtoBez
                            ' If x is not Nothing and y is not Nothing
                            Dim _yKtoBez As String = y.KtoBez
                            If _yKtoBez > x.KtoBez Then
                                ' x is less than y
                                RetVal = -1
                            ElseIf _yKtoBez = x.KtoBez Then
                                RetVal = 0
                            ElseIf _yKtoBez < x.KtoBez Then
                                ' x is greater than y.
                                RetVal = 1
                            End If
                        Case Else
                            ' If x is not Nothing and y is not Nothing
                            Dim _yID As Integer = y.ID
                            If _yID > x.ID Then
                                ' x is less than y
                                RetVal = -1
                            ElseIf _yID = x.ID Then
                                RetVal = 0
                            ElseIf _yID < x.ID Then
                                ' x is greater than y.
                                RetVal = 1
                            End If
                    End Select
                End If
            End If

            ' out...
            Return RetVal
        End Function
#End Region

    End Class

    Public Class SortDesc
        Implements System.Collections.Generic.IComparer(Of TmxQuavariaBtxtItem)

#Region "Definitions"
        Private _SortMode As TmxQuavariaBTxtSortModes = TmxQuavariaBTxtSortModes.TextNr
#End Region

#Region "Constructors"
        Public Sub New()
        End Sub
        Public Sub New(ByVal SortMode As TmxQuavariaBTxtSortModes)
            MyBase.New()
            _SortMode = SortMode
        End Sub
#End Region

#Region "Public Methods"
        Public Function Compare(ByVal x As TmxQuavariaBtxtItem, ByVal y As TmxQuavariaBtxtItem) As Integer Implements System.Collections.Generic.IComparer(Of TmxQuavariaBtxtItem).Compare
            ' init...
            Dim RetVal As Integer = 0

            ' vergleiche...
            If x Is Nothing Then
                If y Is Nothing Then
                    ' If x is Nothing and y is Nothing, they're equal.
                    RetVal = 0
                Else
                    ' If x is Nothing and y is not Nothing, y is greater.
                    RetVal = -1
                End If
            Else
                ' If x is not Nothing
                If y Is Nothing Then
                    ' ...and y is Nothing, x is greater.
                    RetVal = 1
                Else
                    ' compare according SortMode...
                    Select Case _SortMode
                        Case TmxQuavariaBTxtSortModes.Text
                            ' If x is not Nothing and y is not Nothing
                            Dim _yTxt As String = y.BText
                            If _yTxt > x.BText Then
                                ' x is less than y
                                RetVal = -1
                            ElseIf _yTxt = x.BText Then
                                RetVal = 0
                            ElseIf _yTxt < x.BText Then
                                ' x is greater than y.
                                RetVal = 1
                            End If
                        Case TmxQuavariaBTxtSortModes.KtoNr
                            ' If x is not Nothing and y is not Nothing
                            Dim _yKtoNr As Integer = y.KtoNr
                            If _yKtoNr > x.KtoNr Then
                                ' x is less than y
                                RetVal = -1
                            ElseIf _yKtoNr = x.KtoNr Then
                                RetVal = 0
                            ElseIf _yKtoNr < x.KtoNr Then
                                ' x is greater than y.
                                RetVal = 1
                            End If
                        Case TmxQuavariaBTxtSortModes.KtoBez
                            ' If x is not Nothing and y is not Nothing
                            Dim _yKtoBez As String = y.KtoBez
                            If _yKtoBez > x.KtoBez Then
                                ' x is less than y
                                RetVal = -1
                            ElseIf _yKtoBez = x.KtoBez Then
                                RetVal = 0
                            ElseIf _yKtoBez < x.KtoBez Then
                                ' x is greater than y.
                                RetVal = 1
                            End If
                        Case Else
                            ' If x is not Nothing and y is not Nothing
                            Dim _yID As Integer = y.ID
                            If _yID > x.ID Then
                                ' x is less than y
                                RetVal = -1
                            ElseIf _yID = x.ID Then
                                RetVal = 0
                            ElseIf _yID < x.ID Then
                                ' x is greater than y.
                                RetVal = 1
                            End If
                    End Select
                End If
            End If

            ' out...
            Return (RetVal * -1)
        End Function
#End Region

    End Class
#End Region

End Class
End Namespace
