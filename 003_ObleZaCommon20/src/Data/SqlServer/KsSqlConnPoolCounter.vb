Imports ObleZa.Common20.BinData
Imports ObleZa.Common.Json

Namespace Data.SqlServer


    ''' <summary>
    ''' One row of pool statistics: a name and four counts that the properties keep at zero or
    ''' above. It converts to and from JSON and to and from a length-prefixed binary record.
    ''' </summary>
    Public Class KsSqlConnPoolCounter : Implements IKsJsnItem, IKsBinSerial

        ' --- Constants ----------
#Region " --- Constants --- "

        ' Binary Serialisation
        Private Const cBinSerType As Integer = &H80000100

#End Region

        ' --- Objekte ------------
#Region " --- Objekte --- "

        ' konstanter Satz
        ' Namen der JSON Nodes definieren
        Private Const cNmeName As String = "Name"
        ''' <summary>
        ''' The node names are shared by reading and writing; renaming one stops it from matching
        ''' JSON written under the old name.
        ''' </summary>
        Private Const cNmeTotal As String = "Total"
        Private Const cNmeConnect As String = "Connect"
        Private Const cNmeInUse As String = "InUse"
        Private Const cNmeDisp As String = "Dispose"

#End Region

        ' --- Zusätzliche Properties ---
#Region " --- zusätzliche Proeprties (optional) --- "

#End Region

        ' --- Members ------------
#Region " --- Members --- "

        ' Join Items
        Private _Name As String = String.Empty
        ''' <summary>
        ''' FromBytes writes these fields directly, which bypasses the non-negative clamp of the
        ''' setters.
        ''' </summary>
        Private _Total As Integer = 0
        Private _Connect As Integer = 0
        Private _InUse As Integer = 0
        Private _Disp As Integer = 0

        ' Binary serialisation
        Private _TxtHdl As New KsBinConvertHelper

#End Region

        ' --- Construction / Destruction / Cleanup ------
#Region " --- Construction / Destruction / Cleanup --- "

        ' New paramaterized
        Public Sub New(ByVal xName As String)

            ' Initialisieren
            Me.Name = xName
        End Sub

#End Region

        ' --- Properties ---------------
#Region " --- Properties --- "

        Public Property Name As String
            Get
                Return Me._Name
            End Get
            Set(value As String)

                ' Set as String
                Me._Name = ("" & value).Trim
            End Set
        End Property

        Public Property Total As Integer
            Get
                Return Me._Total
            End Get
            Set(value As Integer)

                '
                If value < 0 Then value = 0
                ' Negative input becomes 0, e.g. -3 gives 0. The same rule holds for the other
                ' three counts.
                Me._Total = value
            End Set
        End Property

        '
        Public Property Connected As Integer
            Get
                Return Me._Connect
            End Get
            Set(value As Integer)

                '
                If value < 0 Then value = 0
                Me._Connect = value
            End Set
        End Property

        Public Property InUse As Integer
            Get
                Return Me._InUse
            End Get
            Set(value As Integer)

                '
                If value < 0 Then value = 0
                Me._InUse = value
            End Set
        End Property

        Public Property Disposing As Integer
            Get
                Return Me._Disp
            End Get
            Set(value As Integer)

                '
                If value < 0 Then value = 0
                Me._Disp = value
            End Set
        End Property

#End Region

        ' --- Operators ----------------
#Region " --- ToString --- "

        Public Overrides Function ToString() As String
            ' Lokale Variablen

            ' --- Default Result -----
            Dim xRes As String = Me.ToString(False)
            ' --- end Result ---------

            If String.IsNullOrEmpty(xRes) Then
                ' Only reached when ToString(False) failed, since a data row is never empty.
                Return MyBase.ToString()
            Else
                Return xRes
            End If
        End Function
        '
        Public Overloads Function ToString(ByVal GetHeader As Boolean) As String

            ' Lokale Variablen
            Dim xName As String

            ' --- Default Result -----
            Dim xRes As String = String.Empty
            ' --- end Result ---------

            Try
                If GetHeader Then

                    ' Header and separator use the same widths as a data row: one leading
                    ' character, 40 for the name, then " | " or "-+-" and 15 per count, so the '+'
                    ' marks line up under the '|' marks.
                    xRes = " " _
                           & cNmeName.PadRight(40) _
                           & " | " _
                           & cNmeTotal.PadLeft(15) _
                           & " | " _
                           & "Connected".PadLeft(15) _
                           & " | " _
                           & "Using".PadLeft(15) _
                           & " | " _
                           & "Disposing".PadLeft(15) _
                           & ControlChars.NewLine _
                           & "-" _
                           & "-".PadRight(40, "-"c) _
                           & "-+-" _
                           & "-".PadLeft(15, "-"c) _
                           & "-+-" _
                           & "-".PadLeft(15, "-"c) _
                           & "-+-" _
                           & "-".PadLeft(15, "-"c) _
                           & "-+-" _
                           & "-".PadLeft(15, "-"c)

                Else

                    ' Get Name
                    xName = Me._Name
                    ' PadRight does not cut, so a name longer than 40 characters pushes the later
                    ' columns right. Counts use "#,##0", so 1234567 shows as 1,234,567 with the
                    ' current culture's group separator.
                    If String.IsNullOrEmpty(xName) Then
                        ' Keeps the first column from being blank.
                        xName = "./."
                    End If

                    '
                    xRes = " " _
                           & xName.PadRight(40) _
                           & " | " _
                           & Me._Total.ToString("#,##0").PadLeft(15) _
                           & " | " _
                           & Me._Connect.ToString("#,##0").PadLeft(15) _
                           & " | " _
                           & Me._InUse.ToString("#,##0").PadLeft(15) _
                           & " | " _
                           & Me._Disp.ToString("#,##0").PadLeft(15)

                End If

                ' Done
                Return xRes

            Catch ex As Exception
                Return String.Empty
            End Try

        End Function

#End Region

        ' --- Methoden -----------------
#Region "--- Öffentliche  Funktionen ------"
        ' --- Funktionen: JSON ---

        Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText

            ' --- local objekcts --------------
            Dim xJsn As KsJsnObject
            ' --- end local objects -----------

            '
            Try

                ' Check json
                xJsn = New KsJsnObject
                ' Text that does not parse as a JSON object leaves the fields untouched and
                ' returns False.
                If xJsn.FromJson(JsnText) Then
                    ' Process json object
                    Return Me.SetItemDataFromJsnObj(xJsn)
                Else
                    ' not representing a json object
                    Return False
                End If

            Catch ex As Exception
                Return False
            End Try

        End Function

        '
        Public Function SetItemDataFromJsnObj(ByVal JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj

            '
            ' --- Begin Local Variables
            Dim xObjHdl As KsJsnObjHandler     ' Object for value conversions

            Dim xFlag As KsBoolFlag

            Dim xJO As KsJsnObject                  ' Typed message
            Dim xTmpString As String

            ' --- End Local Variables

            Try

                ' --- Initialisation -----
                ' be optimistic and vanish FALSE if somthing goes wrong
                SetItemDataFromJsnObj = True
                xTmpString = String.Empty

                ' build typed json object
                xJO = CType(JsnObj, KsJsnObject)

                ' create object for data accessor
                xObjHdl = New KsJsnObjHandler

                ' Create flag object for collecting the return calue of the called methods
                xFlag = New KsBoolFlag(True)
                xFlag.TriggerTrue = False

                '
                ' get class data
                With xObjHdl
                    ' Values are read in field order. An exception part way, including the cast
                    ' above for an IKsJsnConvert that is not a KsJsnObject, returns False and
                    ' leaves any fields already read changed.
                    xFlag.BoolVal = .GetValOfObjString(xJO, _
                                        cNmeName, _
                                        Me._Name)
                    xFlag.BoolVal = .GetValOfObjInt32(xJO, _
                                                      cNmeTotal, _
                                        Me._Total)
                    xFlag.BoolVal = .GetValOfObjInt32(xJO, _
                                        cNmeConnect, _
                                        Me._Connect)
                    xFlag.BoolVal = .GetValOfObjInt32(xJO, _
                                        cNmeInUse, _
                                        Me._InUse)
                    xFlag.BoolVal = .GetValOfObjInt32(xJO, _
                                        cNmeDisp, _
                                        Me._Disp)
                End With
                ' Check result -> return value
                Return xFlag.BoolVal

            Catch ex As Exception
                ' take proper exception handling here
                Return False
            End Try

        End Function

        '
        Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData

            ' --- Begin Local Variables
            Dim xObjHandler As KsJsnObjHandler
            Dim xJM As KsJsnObject
            Dim xFlag As KsBoolFlag
            ' --- End Local Variables

            Try

                ' --- Initialisation -----
                ' be optimistic and vanish FALSE if somthing goes wrong
                SetJsnObjFromItemData = True

                ' Create empty Json-Object
                xJM = New KsJsnObject

                ' create object for data accessor
                xObjHandler = New KsJsnObjHandler

                ' Create flag object for collecting the return calue of the called methods
                xFlag = New KsBoolFlag(True)
                xFlag.TriggerTrue = False

                ' -------------------------
                ' get class data
                With xObjHandler
                    xFlag.BoolVal = .SetValOfObjString(xJM, _
                                        cNmeName, _
                                        Me._Name)
                    xFlag.BoolVal = .SetValOfObjInt32(xJM, _
                                        cNmeTotal, _
                                        Me._Total)
                    xFlag.BoolVal = .SetValOfObjInt32(xJM, _
                                        cNmeConnect, _
                                        Me._Connect)
                    xFlag.BoolVal = .SetValOfObjInt32(xJM, _
                                        cNmeInUse, _
                                        Me._InUse)
                    xFlag.BoolVal = .SetValOfObjInt32(xJM, _
                                        cNmeDisp, _
                                        Me._Disp)
                End With

                ' check if successful
                If xFlag.BoolVal Then
                    ' On failure the caller's reference becomes Nothing rather than a partly
                    ' filled object.
                    JsnObj = xJM
                Else
                    JsnObj = Nothing
                End If
                ' Provide post processed jsn object
                SetJsnObjFromItemData = xFlag.BoolVal

            Catch ex As Exception
                ' Exception occured
                Return False
            End Try

        End Function

        '
        Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
            Try
                ' Get typed json object, and if successfull, serialize it for return
                Dim xJO As IKsJsnConvert = Nothing
                If Me.SetJsnObjFromItemData(xJO) Then
                    ' Serialises only when building the object succeeded; ToJson decides the final
                    ' result.
                    Return xJO.ToJson(JsnText, WithFormat)
                Else
                    Return False
                End If

            Catch ex As Exception
                ' Exception occured
                JsnText = String.Empty
                ' The output text is cleared only when an exception occurs.
                Return False
            End Try

        End Function

        ' --- Funktionen: Binär ---

#Region " --- Serialisation (binary) --- "

        '
        Public Function FromBytes(ByRef Buffer() As Byte, ByVal Offset As Integer) As Boolean Implements IKsBinSerial.FromBytes
            ' Lokale Variablen

            ' --- Default Result -----
            ' --- end Result ---------

            Try
                ' Default Result
                FromBytes = True

                ' The buffer contains only the serial data
                ' Get length of data
                Dim i As Integer = BitConverter.ToInt32(Buffer, Offset) + 4 ' Add data for "Size of Data structure which is not included in the serialisation here
                ' The length prefix counts the bytes after itself, so 4 is added to include the
                ' prefix. The stream is a view in which Position 0 is Offset in Buffer; a prefix
                ' reaching past the buffer makes the constructor throw, and the result is False.
                Dim msStream As New System.IO.MemoryStream(Buffer, Offset, i)
                msStream.Position = 0

                Return Me.FromBytes(msStream)


            Catch ex As Exception
                Return False
            End Try

        End Function

        '
        Public Function FromBytes(ByRef Stream As System.IO.Stream) As Boolean Implements IKsBinSerial.FromBytes

            '
            Dim xBr As System.IO.BinaryReader
            Dim xSp As Long
            Dim xEp As Long
            Dim xTp As Integer       ' Type of data to follow
            Dim xCp As Integer       ' Version of serialisation
            ' Serial property
            Dim xNm As String

            ' --- Default Result -----
            ' --- end Result ---------

            Try
                ' Default Result
                FromBytes = True

                ' The reader is not disposed, because disposing it would close the caller's
                ' stream.
                xBr = New System.IO.BinaryReader(Stream)

                ' Size of all data
                xSp = xBr.ReadInt32

                ' Reference position
                xEp = Stream.Position

                ' Check Type
                xTp = xBr.ReadInt32
                ' A different type code returns False after 8 bytes have been consumed from the
                ' stream.
                If xTp <> cBinSerType Then Return False

                '
                ' Read data
                With xBr

                    ' Procedural Index
                    Dim xIdx As Integer = 0

                    ' - Name
                    Me._Name = Me._TxtHdl.ReadStringUTF8(.BaseStream)
                    ' Read order must match the write order in GetBytes(Stream): name, Total,
                    ' Connect, InUse, Disp. Values are stored without the non-negative clamp.
                    Me._Total = .ReadInt32
                    Me._Connect = .ReadInt32
                    Me._InUse = .ReadInt32
                    Me._Disp = .ReadInt32

                End With

                ' --- End Read properties from stream ---
            Catch ex As Exception
                ' Return false 
                ' NOTE:
                ' If fails, the datastructure may be unuseable
                ' So, don't handle any exception and provide "no datra" as result to the caller
                Return False
            End Try

        End Function

        '
        Public Function GetBytes() As Byte() Implements IKsBinSerial.GetBytes

            Try
                ' Instanz für den Serial erzeugen
                Dim xMs As New System.IO.MemoryStream

                ' Delegate to GetBytes(sream)
                If Me.GetBytes(xMs) Then
                    ' ToArray returns the whole stream content regardless of Position.
                    GetBytes = xMs.ToArray
                Else
                    ' Error occured: Provide empty buffer
                    GetBytes = New Byte() {}
                End If

                ' Dispose MemoryStream
                xMs.Dispose()

            Catch ex As Exception
                Return New Byte() {}
            End Try

        End Function

        '
        Public Function GetBytes(ByRef Stream As System.IO.Stream) As Boolean Implements IKsBinSerial.GetBytes

            Try
                ' Default Result
                GetBytes = True

                ' Not disposed, so the caller's stream stays open. Writing starts at the stream's
                ' current position.
                Dim xBw As New System.IO.BinaryWriter(Stream)

                ' First: Store total len
                Dim i As Integer = Me.GetTotalLen

                With xBw
                    ' The record layout is an Int32 length, an Int32 type code, the UTF-8 name and
                    ' four Int32 counts. The length is GetTotalLen, which is the byte count of
                    ' everything after the length field itself.
                    .Write(i)

                    ' Store Type Cide to identify the Data type
                    .Write(cBinSerType)

                    ' Write Data
                    Dim xFlag As Boolean = False

                    ' Name
                    xFlag = xFlag Or Not (Me._TxtHdl.WriteStringUTF8(.BaseStream, Me._Name))

                    '
                    .Write(Me._Total)
                    .Write(Me._Connect)
                    .Write(Me._InUse)
                    .Write(Me._Disp)

                    ' Check result
                    GetBytes = Not xFlag

                End With

            Catch ex As Exception
                Return False
            End Try

        End Function

        '
        Public Function GetPayLoadLen() As Integer Implements IKsBinSerial.GetPayLoadLen

            ' add them up
            Try
                GetPayLoadLen = 0

                ' Total, Connected, InUse, Disposing
                GetPayLoadLen = 16

                ' Name
                With Me._TxtHdl
                    ' Example: a name taking 10 bytes gives 26 here and 30 from GetTotalLen, and
                    ' the whole record is 34 bytes with the length field. This only matches the
                    ' written bytes while GetSizeUTF8 counts exactly what WriteStringUTF8 writes.
                    GetPayLoadLen += .GetSizeUTF8(Me._Name)
                End With

            Catch ex As Exception
                Return 0
            End Try

        End Function

        '
        Public Function GetTotalLen() As Integer Implements IKsBinSerial.GetTotalLen

            ' Add len describing the PayLoad-Size
            Return Me.GetPayLoadLen + 4

        End Function

#End Region

#End Region

    End Class

End Namespace
