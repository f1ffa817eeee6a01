Option Explicit On
Option Strict On
Imports System.Math
Imports System.Array
Imports System.Convert
Imports System.IO
''' <summary>
''' Defines the base object for needed classes in TIM environment
''' </summary>
''' <remarks></remarks>
''' <history>
''' 03.08.2008 Created
'''                        RawData (encoded data from QuavitoTimBaseObject (MyBase))
'''                        Serializeable -> Debugging in IDE
'''                        ErrorMsgs for detail-information about process errors
'''                        (FromTLV, ToTLV, ...)
''' </history>
<Serializable()> _
Public Class QuavitoTimBaseObject
    ''' <summary>
    ''' Global TIM tag value
    ''' </summary>
    ''' <remarks></remarks>
    Protected _TimTag As Byte

    ''' <summary>
    ''' Global TIM-Tag length value
    ''' </summary>
    ''' <remarks></remarks>
    Private _TimLen As Byte

    ''' <summary>
    ''' Gloabl TIM-Tag value array
    ''' </summary>
    ''' <remarks></remarks>
    Private _TimValue(255) As Byte

    ''' <summary>
    ''' Global exception property
    ''' </summary>
    ''' <remarks></remarks>
    Protected _LastExcept As Exception = Nothing

    ''' <summary>
    ''' Default constructor without parameters
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()

    End Sub


    ''' <summary>
    ''' Constructor with TIM-Tag and TIM-Tag value parameters
    ''' </summary>
    ''' <param name="Tag">a well know TIM-Tag</param>
    ''' <param name="Value">value of the TIM-Tag</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Tag As Integer, ByVal Value() As Byte)
        MyBase.New()
        Me.TimTag = CByte(Tag)
        ' Uses the TimValue setter: Nothing gives length 0, and more than 255 bytes is recorded in
        ' LastExcption.
        Me.TimValue = Value
    End Sub

    ''' <summary>
    ''' Generates the TIM-byte-array containing TIM-Tag and TIM-Tag value
    ''' </summary>
    ''' <returns>byte array containing TIM-Tag and TIM-Tag value (e.g. for further encoding)</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 03.08.2008 ErrorMsgs 
    '''                        _LastExcept before transforming data
    ''' </history>
    Public Function ToTlv() As Byte()
        _LastExcept = Nothing
        Dim fs As MemoryStream = Nothing
        ' Stays an empty array if writing fails.
        ToTlv = New Byte() {}
        Try
            fs = New MemoryStream
            fs.WriteByte(_TimTag)
            fs.WriteByte(_TimLen)
            ' Writes tag, length, then exactly _TimLen value bytes. Example: tag 0xBD with three
            ' value bytes gives five bytes: BD 03 xx xx xx.
            fs.Write(_TimValue, 0, CInt(_TimLen))
            ToTlv = fs.ToArray
        Catch ex As Exception
            _LastExcept = ex
        Finally
            If fs IsNot Nothing Then
                fs.Close()
                fs.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Transforms a TIM-TLV-byte-array back to class's TIM-Tag and TIM-Tag value 
    ''' </summary>
    ''' <param name="Data">byte array containing the TIM-TLV-data</param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 03.08.2008 ErrorMsgs
    '''                        _LastExcept before transforming data
    ''' </history>
    Public Sub FromTLV(ByVal Data() As Byte)
        Try
            _LastExcept = Nothing
            ' Reads from position 0 of the array. A Nothing array throws when the stream is built,
            ' and that is recorded here.
            FromTLV(New MemoryStream(Data), 0)
        Catch ex As Exception
            _LastExcept = ex
        End Try
    End Sub

    ''' <summary>
    ''' Transforms a TIM-TLV-byte-array back to class's TIM-Tag and TIM-Tag value 
    ''' </summary>
    ''' <param name="Data">byte array containing the TIM-Tag-data</param>
    ''' <param name="Offset">Value which is used as an offset for the actual position in stream</param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 03.08.2008 ErrorMsgs
    '''                        _LastExcept before transforming data
    ''' </history>
    Public Sub FromTLV(ByVal Data() As Byte, ByVal Offset As Integer)
        Try
            _LastExcept = Nothing
            ' Offset is the index of the tag byte inside Data.
            Me.FromTLV(New MemoryStream(Data), Offset)
        Catch ex As Exception
            _LastExcept = ex
        End Try
    End Sub

    ''' <summary>
    ''' Transforms a TIM-TLV-byte-array back to class's TIM-Tag and TIM-Tag value 
    ''' </summary>
    ''' <param name="Data">Stream containing TIM-TLV-data</param>
    ''' <history>
    ''' 03.08.2008 ErrorMsgs
    '''                        _LastExcept before transforming data
    ''' </history>
    Public Sub FromTLV(ByVal Data As IO.Stream)
        Try
            _LastExcept = Nothing
            Me.FromTLV(Data, 0)
        Catch ex As Exception
            _LastExcept = ex
        End Try
    End Sub

    ''' <summary>
    ''' Transforms a TIM-TLV-byte-array back to class's TIM-Tag and TIM-Tag value 
    ''' </summary>
    ''' <param name="Data">Stream containing TIM-TLV-data</param>
    ''' <param name="Offset">value used as offset for the actual positon in stream</param>
    ''' <history>
    ''' 03.08.2008 ErrorMsgs
    '''                        _LastExcept before transforming data
    ''' </history>
    Public Sub FromTLV(ByVal Data As IO.Stream, ByVal Offset As Integer)
        _LastExcept = Nothing
        Try
            ' Offset sets an absolute position, not one relative to the current position. A stream
            ' that cannot seek throws here, and the exception is recorded below.
            Data.Position = Offset
            Dim vTagLen(1) As Byte
            If Not ReadFull(Data, vTagLen, 2) Then Throw New EndOfStreamException()
            ' The length byte is at most 255 and the buffer holds 256 bytes, so this read always
            ' fits. The value is read into a fresh buffer and copied only once all of it has
            ' arrived; TimValue and ToTlv never return more than _TimLen bytes.
            Dim vValue(255) As Byte
            If Not ReadFull(Data, vValue, CInt(vTagLen(1))) Then Throw New EndOfStreamException()
            Array.Copy(vValue, _TimValue, vValue.Length)
            _TimLen = vTagLen(1)
            _TimTag = vTagLen(0)
        Catch ex As Exception
            _LastExcept = ex
        End Try
    End Sub

    Private Shared Function ReadFull(ByVal Data As IO.Stream, ByVal Buffer() As Byte, ByVal Count As Integer) As Boolean
        Dim vDone As Integer = 0
        Do While vDone < Count
            Dim vRead As Integer = Data.Read(Buffer, vDone, Count - vDone)
            If vRead <= 0 Then Return False
            vDone += vRead
        Loop
        Return True
    End Function


    ''' <summary>
    ''' Clears the Tag value and Tag Length and clears the TimValue array
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history>
    ''' 03.08.2008 ErrorMsgs
    '''                        _LastExcept before transforming data
    ''' </history>
    Public Sub Clear()
        _LastExcept = Nothing
        Try
            _TimLen = 0
            _TimTag = 0
            ' Zeroes the whole 256-byte buffer, not just the used part.
            Array.Clear(Me._TimValue, 0, Me._TimValue.Length)
        Catch ex As Exception
            _LastExcept = ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True if no exception occured at the last class instance usage
    ''' </summary>
    ''' <value></value>
    ''' <returns>True if no exception occured, otherwise false</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 03.08.2008 Created
    ''' </history>
    Public ReadOnly Property IsException() As Boolean
        Get
            Return _LastExcept Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' gets the last exception if exist
    ''' </summary>
    ''' <value></value>
    ''' <returns>last exxception or nothing</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 03.08.2008 Created
    ''' </history>
    Public ReadOnly Property LastExcption() As Exception
        Get
            Return _LastExcept
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets the TIM-Tag
    ''' </summary>
    ''' <value>TIM-Tag ID</value>
    ''' <value>TIM-Tag ID as byte</value>
    ''' <remarks></remarks>
    ''' <history>
    ''' 03.08.2008 Created
    ''' </history>
    Public Property TimTag() As Byte
        Get
            Return Me._TimTag
        End Get
        Set(ByVal value As Byte)
            Me._TimTag = value
        End Set
    End Property

    Public Property TimTagEnum() As TimTags
        Get
            Me._LastExcept = Nothing
            Try
                ' CType does not check that the byte is a listed member. An unlisted tag byte
                ' comes back as an unnamed TimTags value rather than throwing.
                Return CType(Me._TimTag, TimTags)
            Catch ex As Exception
                Me._LastExcept = ex
                Return TimTags.QUAVITO_TAG_FREE
            End Try
        End Get
        Set(ByVal value As TimTags)
            Me._TimTag = CByte(value)
        End Set
    End Property

    ''' <summary>
    ''' gets the length of the value (which depends on the Tag)
    ''' </summary>
    ''' <value>length of the Tag value</value>
    ''' <remarks></remarks>
    ''' <history>
    ''' 03.08.2008 Created
    ''' </history>
    Public ReadOnly Property TimLen() As Byte
        Get
            Return Me._TimLen
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current TIM-Tag value 
    ''' </summary>
    ''' <value>currrent TIM-Tag value</value>
    ''' <remarks></remarks>
    ''' <history>
    ''' 03.08.2008 Created
    ''' </history>
    Public Property TimValue() As Byte()
        Get
            Me._LastExcept = Nothing
            Dim fs As MemoryStream = Nothing
            ' Returns a new array of _TimLen bytes. Changing the returned array does not change
            ' the object.
            TimValue = New Byte() {}
            Try
                fs = New MemoryStream()
                fs.Write(_TimValue, 0, CInt(_TimLen))
                TimValue = fs.ToArray()
            Catch ex As Exception
                Me._LastExcept = ex
                TimValue = New Byte() {}
            Finally
                If fs IsNot Nothing Then
                    fs.Close()
                    fs.Dispose()
                End If
            End Try
        End Get
        Set(ByVal Value As Byte())
            Me._LastExcept = Nothing
            Dim fs As MemoryStream = Nothing
            Try
                ' Clearing first means no bytes from a longer earlier value remain after a shorter
                ' one is set.
                Array.Clear(Me._TimValue, 0, Me._TimValue.Length)
                If Value Is Nothing Then
                    Me._TimLen = 0
                Else
                    fs = New MemoryStream()
                    fs.Write(Value, 0, Value.Length)
                    ' CByte throws OverflowException for more than 255 bytes. The exception is
                    ' recorded, and the buffer has already been cleared by then.
                    Me._TimLen = CByte(Value.Length)
                    Array.ConstrainedCopy(fs.ToArray(), 0, Me._TimValue, 0, Value.Length)
                End If
            Catch ex As Exception
                Me._LastExcept = ex
            Finally
                If Not fs Is Nothing Then
                    fs.Close()
                    fs.Dispose()
                End If
            End Try
        End Set
    End Property

End Class
