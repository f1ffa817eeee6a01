' Holds one server control function as text: an optional $$$name$$$ header line, a block of
' parameter lines, an empty line, and a free data block. ParseFctnString splits such a text into
' the function name, a Collection of TmxSvrCtrlParam objects keyed by parameter name, and the raw
' data string. GetFnctDataString joins these parts back into the same layout, optionally with the
' header and with a CryptTest line ahead of the other parameters. Every constructor that takes
' text goes through ParseFctnString, and each parse empties the parameters and data held before.
' The data block can be read and set as plain text (DataString) or as Base64 bytes (DataBinary).
Imports System.IO
Imports System.Text
Namespace Server.DataClasses
Public Class TmxSvrCtrlFunction
    '
    ' *N.B. Alle Textdaten werden normalerweise in der System(!)-Codepage gehalten und zurückgegeben!!!!
    '
    Private Const cCODEPAGE As Integer = 1252  ' Windows-System-Codepage (Westeuropäisch)
    Private _Function As String = String.Empty
    ''' <summary>
    ''' VB Collection keyed by parameter name; Add throws on a key that is already present, and key
    ''' lookups in this collection ignore case.
    ''' </summary>
    Private _ParamCol As New Collection()
    ''' <summary>
    ''' Everything after the first empty line, kept verbatim including its own line breaks.
    ''' </summary>
    Private _Data As String = String.Empty
    '
    Public Sub New()
    End Sub
    '
    Public Sub New(ByVal FunctionData As String, ByVal [Function] As String)
        ' Header detection is off here, so a $$$ line is parsed as a parameter; the given name is
        ' set only when the parse succeeded.
        If ParseFctnString(FunctionData, False) Then
            Me.[Function] = [Function]
        End If
    End Sub
    '
    Public Sub New(ByVal FunctionData As String, ByVal DetectFunction As Boolean)
        ParseFctnString(FunctionData, DetectFunction)
    End Sub
    '
    Public Sub New(ByVal FunctionData As String)
        ParseFctnString(FunctionData, False)
    End Sub
    '
    Public Function ParseFctnString(ByVal Data As String, ByVal DetectFunction As Boolean) As Boolean
        Dim MS As MemoryStream = Nothing
        Dim SR As StreamReader = Nothing
        Try
            MS = New MemoryStream(Encoding.GetEncoding(cCODEPAGE).GetBytes(Data))
            SR = New StreamReader(MS, Encoding.GetEncoding(cCODEPAGE))
            Dim DataStart As Boolean = False
            Dim LineStr As String = String.Empty
            Dim FunctionFound As Boolean = False
            ' Cleared so a second parse does not mix with earlier content; _Function is not reset
            ' and keeps its last value.
            _ParamCol.Clear()
            _Data = String.Empty
            Do Until SR.EndOfStream
                '-- read next line --------------------------------------------------------
                LineStr = SR.ReadLine()
                If LineStr.Length = 0 Then DataStart = True
                '-- read Function- and Parameter lines (before empty line) -------------
                If Not DataStart Then
                    '-- Is value a Function-Line? -------------------------------------
                    If DetectFunction Then
                        If Not FunctionFound Then
                            '-- as long as no Function was Detected yet... --------------
                            If LineStr.StartsWith("$$$") And LineStr.EndsWith("$$$") And (LineStr.Length > 6) Then
                                FunctionFound = True
                                Me.[Function] = LineStr.Trim("$"c)
                            Else
                                Dim newParam As New TmxSvrCtrlParam(LineStr)
                                _ParamCol.Add(newParam, newParam.ParamName)
                            End If
                        Else
                            Dim newParam As New TmxSvrCtrlParam(LineStr)
                            _ParamCol.Add(newParam, newParam.ParamName)
                        End If
                    Else
                        ' Parse all lines to Params...
                        Dim newParam As New TmxSvrCtrlParam(LineStr)
                        _ParamCol.Add(newParam, newParam.ParamName)
                    End If
                Else
                    '-- Read Data (after empty line, even if it IS NOT base64 encoded!!! --
                    _Data = SR.ReadToEnd()
                End If
            Loop
            Return True
        Catch ex As Exception
            Return False
        Finally
        End Try
    End Function
    '
    Public Function GetFnctDataString(ByVal WithCryptTestParam As Boolean, ByVal WithFctnHdr As Boolean) As String
        Try
            Dim Data As String = String.Empty
            If WithFctnHdr Then
                Data = Data & "$$$" & Me.[Function] & "$$$" & vbCrLf
            End If
            '-- Command-String itself (if necessary) Params before CryptTest parameter --
            If WithCryptTestParam Then
                ' The CryptTest line always comes before all other parameters. An existing
                ' CryptTest entry is written as its parameter line and then removed, so a second call
                ' writes the fixed line instead.
                If Not Me._ParamCol.Contains("CryptTest") Then
                    Data = Data & "CryptTest|21|Weltenor Cryptotest" & vbCrLf
                Else
                    Data = Data & DirectCast(Me._ParamCol("CryptTest"), TmxSvrCtrlParam).GetParamLine & vbCrLf
                    Me._ParamCol.Remove("CryptTest")
                End If
            End If
            ' ParameterValues:
            Dim P As TmxSvrCtrlParam
            For Each P In Me._ParamCol
                Data = Data & P.GetParamLine & vbCrLf
            Next
            ' Daten:
            If Me._Data.Length > 0 Then Data = String.Concat(Data, vbCrLf, Me._Data)
            Return Data
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    '
    Public Function GetFnctDataString() As String
        Return Me.GetFnctDataString(True, False)
    End Function
    '
    Public Property DataString() As String
        Get
            Return _Data
        End Get
        Set(ByVal value As String)
            _Data = "" & value
        End Set
    End Property
    '
    Public Property DataBinary() As Byte()
        Get
            ' Data that is not valid Base64, such as plain text set through DataString, comes back
            ' as an empty array.
            Try
                Return System.Convert.FromBase64String(_Data)
            Catch ex As Exception
                Return New Byte() {}
            End Try
        End Get
        Set(ByVal value As Byte())
            Try
                ' A Nothing array makes ToBase64String throw, which leaves the data empty.
                _Data = Convert.ToBase64String(value)
            Catch ex As Exception
                _Data = String.Empty
            End Try
        End Set
    End Property
    '
    Public Property [Function]() As String
        Get
            Return _Function
        End Get
        Set(ByVal value As String)
            _Function = ("" & value).Trim()
        End Set
    End Property
    '
    Default Public ReadOnly Property Parameter(ByVal ParamName As String) As TmxSvrCtrlParam
        Get
            Try
                ' A name not in the collection ends in the Catch and gives Nothing instead of an
                ' exception.
                Return DirectCast(_ParamCol.Item(ParamName.ToLower()), TmxSvrCtrlParam)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
    '
    Public Function AddParameter(ByVal Parameter As TmxSvrCtrlParam) As Boolean
        Try
            ' Returns False when the name is already present or the parameter is Nothing.
            _ParamCol.Add(Parameter, Parameter.ParamName.ToLower())
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '
    Public Function RemoveParameter(ByVal ParamName As String) As Boolean
        Try
            ' Returns False when no parameter with that name exists.
            _ParamCol.Remove(ParamName.ToLower())
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '
    Public Function ContainsParameter(ByVal ParamName As String) As Boolean
        Try
            Return _ParamCol.Contains(ParamName.ToLower())
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
End Namespace
