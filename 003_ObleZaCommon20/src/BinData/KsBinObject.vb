Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace BinData
    '''<summary>Handler for serialized object data</summary>
    '''<remarks>Derived from (PI)
    '''Type: NB - Normalized object binary serialized
    '''
    '''BYTE BLOCK
    '''00:                 Total BIN length        INTEGER
    '''04:                 Object info type (17)   INTEGER
    '''08:                 Assembly info len       INTEGER
    '''12:                 Assembly info           BYTE*
    '''12+AS               Type info long len      INTEGER
    '''16+AS               Type info long          BYTE*
    '''16+AS+TL            Type info short len     INTEGER
    '''20+AS+TL            Type info short         BYTE*
    '''20+AS+TL+TS         Object serial mode      INTEGER
    '''24+AS+TL+TS         Object payload len      INTEGER
    '''28+AS+TL+TS         Object payload          only when the len is more than 0 - OBJ* </remarks>
    Public Class KsBinObject : Implements IKsBinSerial

        'Serialization mode how object is handled (IKsBinSerial, Serializable, ISerializable[slow])
        Private Enum SerialType
            'Object is NOT be serialized
            NotSerializable = 0
            'IKsBinarySerialized
            KsBinarySerial = 1
            'Implements ISerialiable
            NetISerializalbe = 2
            'Attribute is Serializable
            NettAttrbSerial = 3
        End Enum
        '
        Private _Enc As New System.Text.UTF8Encoding()
        '
        'Object definition data
        Private _AsmblInfo As String = String.Empty
        Private _TypeInfoLong As String = String.Empty
        Private _TypeInfoShrt As String = String.Empty
        '
        Private _SerialMode As SerialType = SerialType.NotSerializable 'Serialization mode
        Private _ObjVal As Object = Nothing 'Object
        '
        '<summary>Check object/type and add the information to the class</summary>
        '<param name="Object">Object to add</param>
        '<remarks>Only typed based (ISerializable, Serializable) object can be added <br/>
        'untyped based (IBinarySerialize) will ever be created with the object </remarks>
        Public Function AddObject(ByVal [Object] As Object) As Boolean
            Try
                AddObject = True
                If [Object] Is Nothing Then
                    _ObjVal = Nothing
                    _SerialMode = SerialType.NotSerializable
                    _AsmblInfo = String.Empty
                    _TypeInfoLong = String.Empty
                    _TypeInfoShrt = String.Empty
                    Return False
                End If
                _SerialMode = SerialType.NotSerializable
                'Object must be one of the possibilities (QuavaRiaBinary, ISerializable, Attribute)
                If TypeOf [Object] Is IKsBinSerial Then 'Object can serialized as IKsBinarySerialized
                    _SerialMode = SerialType.KsBinarySerial
                ElseIf TypeOf [Object] Is System.Runtime.Serialization.ISerializable Then
                    _SerialMode = SerialType.NetISerializalbe
                Else
                    Dim ObjType As System.Type = [Object].GetType
                    If (ObjType.Attributes And System.Reflection.TypeAttributes.Serializable) = System.Reflection.TypeAttributes.Serializable Then
                        _SerialMode = SerialType.NettAttrbSerial
                    Else
                        Return False
                    End If
                End If
                '
                _AsmblInfo = [Object].GetType.Assembly.FullName
                _TypeInfoLong = [Object].GetType.FullName
                _TypeInfoShrt = [Object].GetType.Name
                _ObjVal = [Object]
                '
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function
        '
        Public ReadOnly Property ObjVal() As Object
            Get
                Return _ObjVal
            End Get
        End Property
        '
        Public ReadOnly Property ValueAsmInfo() As String
            Get
                Return _AsmblInfo
            End Get
        End Property
        '
        Public ReadOnly Property ValueTypeInfoLong() As String
            Get
                Return _TypeInfoLong
            End Get
        End Property
        '
        Public ReadOnly Property ValueTypeInfoShort() As String
            Get
                Return _TypeInfoShrt
            End Get
        End Property
        '
        '<summary>Fill object data from buffer</summary>
        '<remarks>MUST have call this only in this context or class within this class</remarks>
        Public Function FromBytes(ByRef Buffer() As Byte, ByVal Offset As Integer) As Boolean Implements IKsBinSerial.FromBytes
            Try
                FromBytes = True
                Dim TotolLen As Integer = BitConverter.ToInt32(Buffer, Offset) + 4
                Dim OBJStream As New System.IO.MemoryStream(Buffer, Offset, TotolLen)
                OBJStream.Position = 0
                FromBytes = FromBytes(OBJStream)
            Catch ex As Exception
                Return False
            End Try
        End Function
        '<summary>Fill object data from stream</summary>
        Public Function FromBytes(ByRef Stream As Stream) As Boolean Implements IKsBinSerial.FromBytes
            Dim BinReader As System.IO.BinaryReader
            Dim CurPos As Long
            Dim nextLen As Integer
            Dim LngLen As Integer
            Try
                FromBytes = True
                BinReader = New System.IO.BinaryReader(Stream)
                LngLen = BinReader.ReadInt32 'Total len
                CurPos = Stream.Position
                'Info type (MUST be 17 for this class)
                LngLen = BinReader.ReadInt32
                If LngLen <> 17 Then Return False
                'Assembly info
                nextLen = BinReader.ReadInt32
                _AsmblInfo = String.Empty & _Enc.GetString(BinReader.ReadBytes(nextLen))
                'Type info Long len
                nextLen = BinReader.ReadInt32
                _TypeInfoLong = String.Empty & _Enc.GetString(BinReader.ReadBytes(nextLen))
                'Type info short len
                nextLen = BinReader.ReadInt32
                _TypeInfoShrt = String.Empty & _Enc.GetString(BinReader.ReadBytes(nextLen))
                'Mode
                _SerialMode = BinReader.ReadInt32

                Select Case _SerialMode
                    Case SerialType.NotSerializable
                        _ObjVal = Nothing
                        BinReader.ReadInt32() 'Payload len
                        Return True
                    Case Else
                        'Payload len
                        nextLen = BinReader.ReadInt32
                        'Only use if more than only serialization attributes inside
                        If nextLen < 1 Then
                            _ObjVal = Nothing
                            Return True
                        End If
                        Select Case _SerialMode
                            Case SerialType.NotSerializable
                                'Nothing to do, object can not serialized
                            Case SerialType.KsBinarySerial
                                _ObjVal = CreateObject()
                                If _ObjVal Is Nothing Then
                                    _AsmblInfo = String.Empty
                                    _TypeInfoLong = String.Empty
                                    _TypeInfoShrt = String.Empty
                                    Return False
                                End If
                                If TypeOf _ObjVal Is IKsBinSerial Then
                                    Dim ObjVal As IKsBinSerial = _ObjVal
                                    'Rewind the stream to the length marker / start of the length marker
                                    BinReader.BaseStream.Position -= 4
                                    Return ObjVal.FromBytes(BinReader.BaseStream)
                                Else
                                    _ObjVal = Nothing
                                    _AsmblInfo = String.Empty
                                    _TypeInfoLong = String.Empty
                                    _TypeInfoShrt = String.Empty
                                    Return False
                                End If
                            Case SerialType.NetISerializalbe, SerialType.NettAttrbSerial
                                Dim BinForm As New BinaryFormatter
                                _ObjVal = BinForm.Deserialize(BinReader.BaseStream)
                        End Select
                End Select
            Catch ex As Exception
                _ObjVal = Nothing
                _AsmblInfo = String.Empty
                _TypeInfoLong = String.Empty
                _TypeInfoShrt = String.Empty
                Return False
            End Try
        End Function
        '
        '<summary>Get the object as byte array from class data as MB block</summary>
        '<remarks>MUST have call this only in this context or class within this class</remarks>
        Public Function GetBytes() As Byte() Implements IKsBinSerial.GetBytes
            Try
                Dim BinMemStream As New System.IO.MemoryStream
                If GetBytes(BinMemStream) = True Then
                    GetBytes = BinMemStream.ToArray
                Else
                    GetBytes = New Byte() {}
                End If
                BinMemStream.Dispose()
            Catch ex As Exception
                Return New Byte() {}
            End Try
        End Function
        '<summary>Write data as binary to stream</summary>
        Public Function GetBytes(ByRef Stream As Stream) As Boolean Implements IKsBinSerial.GetBytes
            Dim BinWriter As System.IO.BinaryWriter
            Dim StrmLen As Integer
            Dim InitPos As Long
            Dim LenWrite As Boolean
            Dim Formatter As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim MemStrm As MemoryStream
            '
            Try
                GetBytes = True
                BinWriter = New System.IO.BinaryWriter(Stream)
                InitPos = Stream.Position 'Store the init position
                StrmLen = GetTotalLen()
                LenWrite = True
                '
                'Write general object infos format like MB
                BinWriter.Write(StrmLen) 'Capacity
                BinWriter.Write(17) 'Info type

                BinWriter.Write(_Enc.GetByteCount(_AsmblInfo)) 'Assembly info
                BinWriter.Write(_Enc.GetBytes(_AsmblInfo))
                BinWriter.Write(_Enc.GetByteCount(_TypeInfoLong)) 'Type info long
                BinWriter.Write(_Enc.GetBytes(_TypeInfoLong))
                BinWriter.Write(_Enc.GetByteCount(_TypeInfoShrt)) 'Type info short
                BinWriter.Write(_Enc.GetBytes(_TypeInfoShrt))
                'Write the mode
                BinWriter.Write(_SerialMode)

                Select Case _SerialMode
                    Case SerialType.KsBinarySerial
                        With CType(_ObjVal, IKsBinSerial)
                            'Hand over current stream
                            LenWrite = .GetBytes(BinWriter.BaseStream)
                        End With
                        If Not LenWrite Then Return False

                    Case SerialType.NetISerializalbe, SerialType.NettAttrbSerial
                        'Extract data to new stream
                        Formatter = New BinaryFormatter
                        MemStrm = New MemoryStream

                        Formatter.Serialize(MemStrm, _ObjVal)
                        'Write the length of data to the field
                        BinWriter.Write(CInt(MemStrm.Length))
                        'Write serialized data
                        BinWriter.Write(MemStrm.ToArray)
                        'Cleanup
                        MemStrm.Dispose()
                    Case Else
                        'Payload is empty
                        BinWriter.Write(0)
                End Select

                'Write down all collected data to stream
                BinWriter.Flush()

            Catch ex As Exception
                Return False
            End Try
        End Function
        '
        '<summary>Gets total len incl identif (I/DIL) as separate byte block</summary>
        Public Function GetPayLoadLen() As Integer Implements IKsBinSerial.GetPayLoadLen
            Dim MemStrmDta As MemoryStream = Nothing
            Dim Formatter As BinaryFormatter
            '
            Try
                Formatter = New BinaryFormatter
                '
                GetPayLoadLen = 0
                'Info type/LENGTH (i32/i32) on first pos as diff to other len
                'Data len
                'assembly info/type info/identifier/data
                '
                'Collect each object type info and object data
                'Current n-byte info
                GetPayLoadLen += _Enc.GetByteCount(_AsmblInfo) + 4
                GetPayLoadLen += _Enc.GetByteCount(_TypeInfoLong) + 4
                GetPayLoadLen += _Enc.GetByteCount(_TypeInfoShrt) + 4
                GetPayLoadLen += 4 '_SerialMode
                GetPayLoadLen += 4 'Data length
                '
                If _ObjVal Is Nothing Then Return GetPayLoadLen
                Select Case _SerialMode
                    Case SerialType.NotSerializable
                        Return GetPayLoadLen
                    Case SerialType.KsBinarySerial
                        GetPayLoadLen += CType(_ObjVal, IKsBinSerial).GetTotalLen
                    Case SerialType.NetISerializalbe, SerialType.NettAttrbSerial
                        'Extract data to new stream
                        MemStrmDta = New MemoryStream
                        Formatter.Serialize(MemStrmDta, _ObjVal)
                        GetPayLoadLen += CInt(MemStrmDta.Length)
                End Select
            Catch ex As Exception
                Return 0
            End Try
        End Function
        '
        '<summary>Gets total len as separate byte block</summary>
        Public Function GetTotalLen() As Integer Implements IKsBinSerial.GetTotalLen
            Return GetPayLoadLen() + 4
        End Function
        '
        '<summary>Try to create the object based on the assembly and object type info</summary>
        Private Function CreateObject() As Object
            Try
                CreateObject = Nothing
                Dim Asm As System.Reflection.Assembly = System.Reflection.Assembly.Load(_AsmblInfo)
                If Not Asm Is Nothing Then
                    Dim ObjType As System.Type = Asm.GetType(_TypeInfoLong, False, True)
                    If ObjType IsNot Nothing AndAlso GetType(IKsBinSerial).IsAssignableFrom(ObjType) Then
                        CreateObject = Activator.CreateInstance(ObjType)
                    End If
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
