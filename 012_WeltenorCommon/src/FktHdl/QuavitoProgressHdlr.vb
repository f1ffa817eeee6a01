' Holds the state of one long-running task: a progress record, a result summary, and a payload
' kept either in memory or in a temporary BLOB file. The payload arrives through Data, a string
' setter or WriteBlobData, and each of these records a native type that later calls branch on.
' Readers pull the payload back in chunks by offset through GetDataBinary or GetDataBase64.
' CryptData must run before reading if the payload is to be encrypted. RefreshResultInfo copies
' size, type, crypt state and readiness into ResultInfo for the caller.
Imports System.Text
Imports ObleZa.Common.Server.Security

Namespace FktHdl
  Public Class QuavitoProgressHdlr

    '++ Declarations
    Private Const cTmpSubDir As String = "QuavitoData\"

    '-
    Private _thrdObj As New Object
    ''' <summary>
    ''' Progress record that QuavitoProgressWriter instances also update, after taking its reference
    ''' through TaskInfo.
    ''' </summary>
    Private _Info As QuavitoProgressInfo
    Private _ResultInfo As New QuavitoProgressResultInfoSet
    ''' <summary>
    ''' In-memory payload; it stays Nothing until Data or a string setter is assigned, and each
    ''' assignment replaces it rather than growing it.
    ''' </summary>
    Private _Data As System.IO.MemoryStream
    Private _DataType As String = String.Empty
    ''' <summary>
    ''' GetDataBinary, RefreshResultInfo and CryptData branch on this value. The Data setter resets
    ''' it to Binary, so every other setter must assign its own type after calling Data.
    ''' </summary>
    Private _NativeType As QuavitoPrgHdrNativeType = QuavitoPrgHdrNativeType.Binary
    ''' <summary>
    ''' Only the LastAction setter keeps this value moving forward; the payload setters write it
    ''' directly.
    ''' </summary>
    Private _LastAction As DateTime = Now
    Private _StartTime As DateTime = Now
    Private _BlobFile As String = String.Empty
    ''' <summary>
    ''' Key source for the per-chunk encryption in ReadBlobData; only CryptData sets it, and only in
    ''' BLOB mode.
    ''' </summary>
    Private _BlobPwd As String = String.Empty

    '-
    Private _TmpFileSubDir As String = cTmpSubDir
    '-
    Private _disposedValue As Boolean = False  ' To detect redundant calls

    '++ Constructors
    Public Sub New()
      Me._Info = New QuavitoProgressInfo
    End Sub

    Public Sub New(ByVal Crnt As Integer, ByVal Max As Integer)
      Me._Info = New QuavitoProgressInfo(Crnt, Max)
    End Sub

    Public Sub New(ByVal Crnt As Integer, ByVal Max As Integer, ByVal Crnt2 As Integer, ByVal Max2 As Integer)
      Me._Info = New QuavitoProgressInfo(Crnt, Max, Crnt2, Max2)
    End Sub

    Public Sub New(ByVal Min As Integer, ByVal Crnt As Integer, ByVal Max As Integer, ByVal Min2 As Integer, ByVal Crnt2 As Integer, ByVal Max2 As Integer)
      Me._Info = New QuavitoProgressInfo(Min, Crnt, Max, Min2, Crnt2, Max2)
    End Sub

    '++ Properties
    Public ReadOnly Property ResultInfo() As QuavitoProgressResultInfoSet
      Get
        Return Me._ResultInfo
      End Get
    End Property

    '-
    Public ReadOnly Property TaskInfo() As QuavitoProgressInfo
      Get
        ' The lock covers only fetching the reference; callers then use the returned object
        ' outside the lock.
        SyncLock Me._Info
          Return Me._Info
        End SyncLock
      End Get
    End Property

    Public ReadOnly Property BlobFile() As String
      Get
        Return Me._BlobFile
      End Get
    End Property

    Public Property TmpFileSubDirectory() As String
      Get
        Return Me._TmpFileSubDir
      End Get
      Set(ByVal Value As String)
        ' Nothing becomes an empty string before trimming, and a blank value falls back to the
        ' default folder, so the field is never left empty.
        Me._TmpFileSubDir = (String.Empty & Value).Trim
        If String.IsNullOrEmpty(Me._TmpFileSubDir) Then
          Me._TmpFileSubDir = cTmpSubDir
        End If
      End Set
    End Property
    '-
    Public Property TaskID() As String
      Get
        SyncLock Me._Info
          Return Me._Info.TaskID
        End SyncLock
      End Get
      Set(ByVal Value As String)
        SyncLock Me._Info
          Me._Info.TaskID = Value
        End SyncLock
      End Set
    End Property
    '-

    Public Property DataType() As String
      Get
        Return Me._DataType
      End Get
      Set(ByVal Value As String)
        Me._DataType = (String.Empty & Value).Trim
      End Set
    End Property

    Public ReadOnly Property DataTypeNative() As QuavitoPrgHdrNativeType
      Get
        Return Me._NativeType
      End Get
    End Property

    Public Property LastAction() As DateTime
      Get
        Return Me._LastAction
      End Get
      Set(ByVal Value As DateTime)
        ' Earlier timestamps are ignored, so writers that report out of order never move the
        ' activity time backwards.
        If Value < Me._LastAction Then Return
        Me._LastAction = Value
      End Set
    End Property

    Public ReadOnly Property LastActionSeconds() As Int32
      Get
        Try
          ' CInt rounds the elapsed seconds; a span too large for Int32 overflows and is reported
          ' as Int32.MaxValue instead.
          Return CInt(Now.Subtract(Me._LastAction).TotalSeconds)
        Catch ex As Exception
          Return Int32.MaxValue
        End Try
      End Get
    End Property

    '-
    Public ReadOnly Property StartTime() As DateTime
      Get
        Return Me._StartTime
      End Get
    End Property

    Public ReadOnly Property TaskLapSeconds() As Int32
      Get
        Try
          Return CInt(Now.Subtract(Me._StartTime).TotalSeconds)
        Catch ex As Exception
          Return Int32.MaxValue
        End Try
      End Get
    End Property

    Public Property Data() As Byte()
      Get
        Try
          If Me._Data Is Nothing Then
            Return New Byte() {}
          Else
            ' ToArray returns a copy, so callers cannot change the stored payload through the
            ' returned array.
            SyncLock Me._Data
              Return Me._Data.ToArray
            End SyncLock
          End If
        Catch ex As Exception
          Return New Byte() {}
        End Try
      End Get
      Set(ByVal Value As Byte())
        Try
          SyncLock Me._thrdObj
            ' The old stream is disposed before the new one is built. If building fails, for
            ' example because Value is Nothing, the handler is left with no payload rather than
            ' the old one.
            If Not Me._Data Is Nothing Then
              Try
                Me._Data.Close()
              Catch ex1 As Exception
              End Try
              Try
                Me._Data.Dispose()
              Catch ex2 As Exception
              End Try
              Me._Data = Nothing
            End If
            Me._Data = New System.IO.MemoryStream(Value)
            Me._NativeType = QuavitoPrgHdrNativeType.Binary
            Me._LastAction = Now
          End SyncLock

        Catch ex As Exception
          Me._LastAction = Now
        End Try
      End Set
    End Property

    Public Property AsciiString() As String
      Get
        Try
          ' Decodes whatever bytes are stored, regardless of the native type they were set with.
          Return New ASCIIEncoding().GetString(Me.Data)
        Catch ex As Exception
          Return String.Empty
        End Try
      End Get
      Set(ByVal Value As String)
        Try
          ' String.Empty & Value turns Nothing into an empty payload. ASCIIEncoding replaces
          ' characters outside ASCII with '?', so such text does not survive the round trip.
          Me.Data = New ASCIIEncoding().GetBytes(String.Empty & Value)
          Me._NativeType = QuavitoPrgHdrNativeType.AsciiStr
        Catch ex As Exception
        End Try
        Me._LastAction = Now
      End Set
    End Property

    Public Property UTF8String() As String
      Get
        Try
          Return New System.Text.UTF8Encoding().GetString(Me.Data)
        Catch ex As Exception
          Return String.Empty
        End Try
      End Get
      Set(ByVal Value As String)
        Try
          Me.Data = New System.Text.UTF8Encoding().GetBytes(String.Empty & Value)
          Me._NativeType = QuavitoPrgHdrNativeType.UTF8String
        Catch ex As Exception
        End Try
        Me._LastAction = Now
      End Set
    End Property

    Public Property UnicodeString() As String
      Get
        Try
          Return New System.Text.UnicodeEncoding().GetString(Me.Data)
        Catch ex As Exception
          Return String.Empty
        End Try
      End Get
      Set(ByVal Value As String)
        Try
          Me.Data = New System.Text.UnicodeEncoding().GetBytes(String.Empty & Value)
          Me._NativeType = QuavitoPrgHdrNativeType.UniCodeString
        Catch ex As Exception
        End Try
        Me._LastAction = Now
      End Set
    End Property

    Public Property Base64String() As String
      Get
        Try
          Return System.Convert.ToBase64String(Me.Data)
        Catch ex As Exception
          Return String.Empty
        End Try
      End Get
      Set(ByVal Value As String)
        Try
          ' Text that is not valid Base64 throws inside the Try. The payload and native type stay
          ' untouched, while LastAction still moves.
          Me.Data = System.Convert.FromBase64String((String.Empty & Value).Trim)
          Me._NativeType = QuavitoPrgHdrNativeType.Base64
        Catch ex As Exception
        End Try
        Me._LastAction = Now
      End Set
    End Property

    '-
    Public ReadOnly Property RawDataSize() As Int64
      Get
        Try
          ' 0 means there is no payload yet; -1 means the stream could not report its length, for
          ' example after it was disposed.
          If Me._Data Is Nothing Then Return 0
          Return Me._Data.Length
        Catch ex As Exception
          Return -1
        End Try
      End Get
    End Property


    '++ Methods
    Public Function GetDataBase64(ByVal Start As Int32, ByVal Count As Int32, ByRef Read As Int32) As String
      Try
        ' Each chunk is encoded on its own. The pieces therefore join into one valid Base64 text
        ' only when every chunk except the last has a length divisible by 3, for example Count
        ' 3072 rather than 1000.
        Return System.Convert.ToBase64String(Me.GetDataBinary(Start, Count, Read))
      Catch ex As Exception
        Return String.Empty
      End Try
    End Function

    Public Function GetDataBinary(ByVal Start As Int32, ByVal Count As Int32, ByRef Read As Int32) As Byte()
      Try
        If Me._NativeType = QuavitoPrgHdrNativeType.BLOB Then
          '-
          Return Me.ReadBlobData(Start, Count, Read)

        Else
          '-
          Dim Buffer(Count - 1) As Byte
          ' Start is an absolute offset into the payload; a Start past the end reads 0 bytes and
          ' returns an empty array.
          Me._Data.Position = Start
          Read = Me._Data.Read(Buffer, 0, Count)

          '-
          If Read = Count Then
            Return Buffer
          Else
            ' Short read at the end: with a 10-byte payload, Start 8 and Count 4, Read is 2 and
            ' only those 2 bytes are returned.
            Dim TmpBuffer(Read - 1) As Byte
            Array.Copy(Buffer, TmpBuffer, Read)
            Return TmpBuffer
          End If

        End If

      Catch ex As Exception
        ' Covers a missing payload or a negative Start. Failure here reports 0 bytes read, whereas
        ' ReadBlobData reports -1.
        Read = 0
        Return New Byte() {}
      End Try
    End Function


    '-
    Public Sub RefreshResultInfo()
      With Me._ResultInfo
        .DataType = Me.DataType
        .NativeDataType = Me._NativeType
        '-
        If Me._NativeType = QuavitoPrgHdrNativeType.BLOB Then
          Try
            ' FileInfo.Length throws when the file is missing, and that case is reported as -1.
            Dim Inf As New System.IO.FileInfo(Me._BlobFile)
            Me._ResultInfo.DataLength = Inf.Length
            Inf = Nothing
          Catch ex As Exception
            .DataLength = -1
          End Try

        Else
          .DataLength = Me.RawDataSize
        End If
        '-
        .TaskNotReady = Not Me.TaskInfo.IsReady
      End With
    End Sub

    Public Function CryptData(ByVal CryptType As String, ByVal Pwd As String) As Boolean
      Dim CrptdExtMmStrm As System.IO.MemoryStream = Nothing
      Try
        '-
        If Me._ResultInfo.IsCrypted Then
          ' Refused once crypted, so the payload is never encrypted twice and its hashes stay
          ' paired with a single encryption.
          Return False
        End If

        '- BLOB data is encrypted when it is read
        If Me._NativeType = QuavitoPrgHdrNativeType.BLOB Then
          ' No bytes change here and no hashes are made; ReadBlobData encrypts each chunk with
          ' this trimmed password as it is read.
          Me._BlobPwd = (String.Empty & Pwd).Trim
          Me._ResultInfo.IsCrypted = True
          Me._ResultInfo.CryptionType = CryptType
          Return True
        End If

        '- Create hash for clear data
        If Not Me.GenHash(True) Then
          ' GenHash(True) works only while IsCrypted is still False, which is why the clear hash
          ' is made before the flag is set below.
          Return False
        End If

        '- Encrypt data
        CrptdExtMmStrm = New System.IO.MemoryStream(KsSvrCrypt.EncryptData(Me._Data.ToArray, KsSvrCrypt.KsSvrMakeKeyS(Pwd)))

        '- Rewrite data
        Dim DataNativeType As QuavitoPrgHdrNativeType = Me._NativeType
        ' The Data setter resets the type to Binary, so the saved type is restored next. Readers
        ' then see the original type on encrypted bytes.
        Me.Data = CrptdExtMmStrm.ToArray
        Me._NativeType = DataNativeType

        '--- Mark the data structrure as crypted
        Me._ResultInfo.IsCrypted = True
        Me._ResultInfo.CryptionType = CryptType

        '--- Create hash for encrypted data
        Dim HashOk As Boolean = Me.GenHash(False)
        ' GenHash(False) above needs IsCrypted already True. The refresh records the encrypted
        ' length, and the result is False if that hash failed, even though the data stays
        ' encrypted.
        Me.RefreshResultInfo()
        Return HashOk

      Catch ex As Exception
        Return False
      Finally
        If Not CrptdExtMmStrm Is Nothing Then
          Try : CrptdExtMmStrm.Close() : Catch : End Try
          Try : CrptdExtMmStrm.Dispose() : Catch : End Try
          CrptdExtMmStrm = Nothing
        End If
      End Try
    End Function

    '''' <summary>
    '''' Ignore Blob
    '''' </summary>
    Public Function GenHash(ByVal IsClearHash As Boolean) As Boolean

      Try
        ' A clear hash may only be taken before encryption and a crypt hash only after it, so each
        ' call fits exactly one state.
        If Me._ResultInfo.IsCrypted And IsClearHash Then Return False
        If Not Me._ResultInfo.IsCrypted And Not IsClearHash Then Return False


        '-
        Dim Hash As New KsSvrHashCodes()
        ' With no in-memory stream this line throws, and the method returns False.
        Hash.DataToHashByteA = Me._Data.ToArray
        '--
        If Hash.ComputeSHA1 Then
          '--- Data Hash
          If IsClearHash Then
            Me._ResultInfo.DataHash = Hash.HashAsBase64
          Else
            '--- Crypt hash
            Me._ResultInfo.CryptHash = Hash.HashAsBase64
          End If
          Return True
        Else
          Return False
        End If

      Catch ex As Exception
        Return False
      End Try
    End Function

    Public Function WriteBlobData(ByVal Strm As System.IO.Stream) As Boolean
      Dim Writer As System.IO.FileStream = Nothing
      Dim Str As String = String.Empty
      Dim DatSiz As Integer = 1
      Dim CurrentAction As String = String.Empty

      '-
      Dim WasEmpty As Boolean = String.IsNullOrEmpty(Me._BlobFile)

      '-
      Try
        CurrentAction = Me._Info.CrntAction
        ' Set before anything can fail, so the handler is in BLOB mode even when the write fails.
        Me._NativeType = QuavitoPrgHdrNativeType.BLOB


        '-
        If String.IsNullOrEmpty(Me._BlobFile) Then
          ' The first call picks a new file; later calls reuse _BlobFile and, through
          ' FileMode.Append, add to its end.
          Str = Me.GetNewFileName
          Me._BlobFile = Str
        Else
          Str = Me._BlobFile
        End If

        '-
        Dim Inf As New System.IO.FileInfo(Str)
        If Not Inf.Directory.Exists Then
          Inf.Directory.Create()
        End If
        Writer = New System.IO.FileStream(Str, System.IO.FileMode.Append, System.IO.FileAccess.Write)
        Inf = Nothing
        Me._Info.CrntAction = "Write BLOB"

        '-
        Do While Strm.Length \ DatSiz > Int32.MaxValue
          DatSiz *= 2
        Loop
        Me._Info.Prg2Max = CInt(Strm.Length \ DatSiz)

        '-
        Dim Buf(1048575) As Byte
        Dim Cnt As Integer = 0

        '-
        Do
          '---
          Cnt = Strm.Read(Buf, 0, 1048576)
          ' Adds to the existing Prg2Crt, which is not reset here. With unit 4, a full 1 MiB read
          ' adds 262,144, and the remainders of short reads are dropped.
          Me._Info.Prg2Crt += Cnt \ DatSiz
          '---
          Writer.Write(Buf, 0, Cnt)
        Loop While Cnt > 0
        Writer.Flush()

        '-
        Me._BlobFile = Str
        Return True

      Catch ex As Exception
        ' Only a file name chosen by this call is forgotten; a name from an earlier call is kept,
        ' together with the data already appended to it.
        If WasEmpty Then
          Me._BlobFile = String.Empty
        End If
        Return False

      Finally
        ' Puts back the action text from before the write, replacing the temporary "Write BLOB"
        ' label.
        Me._Info.CrntAction = CurrentAction
        If Not Writer Is Nothing Then
          Try : Writer.Close() : Catch : End Try
          Try : Writer.Dispose() : Catch : End Try
          Writer = Nothing
        End If
      End Try
    End Function
    '-
    Public Function WriteBlobData(ByVal FileName As String, ByVal DelSource As Boolean) As Boolean
      Dim TgtInf As System.IO.FileInfo
      Dim SrcInf As System.IO.FileInfo
      Dim BlobFileName As String

      '-
      Try
        ' Unlike the stream overload, this always takes a fresh file name and replaces any earlier
        ' _BlobFile.
        BlobFileName = Me.GetNewFileName
        TgtInf = New System.IO.FileInfo(BlobFileName)
        SrcInf = New System.IO.FileInfo(FileName)

        '- Check if exists
        If TgtInf.Exists Then
          Return False
        End If

        If Not TgtInf.Directory.Exists Then
          TgtInf.Directory.Create()
        End If
        If Not SrcInf.Exists Then
          Return False
        End If

        '-
        Me._BlobFile = BlobFileName
        ' CopyTo does not overwrite and throws if the target exists; the catch then clears
        ' _BlobFile.
        SrcInf.CopyTo(BlobFileName)
        Me._NativeType = QuavitoPrgHdrNativeType.BLOB
        '-
        If DelSource Then
          SrcInf.Delete()
        End If
        Return True

      Catch ex As Exception
        Me._BlobFile = String.Empty
        Return False
      End Try
    End Function
    '-
    Public Sub ThrowAbortException()
      ' Task code calls this between steps; the exception unwinds it once an abort has been
      ' requested on the progress record.
      If Me._Info.IsToAbort Then
        Throw New QuavitoTaskAbortException
      End If
    End Sub

    Public Function GetNewFileName() As String
      Return GetNewFileName("")
    End Function
    '-
    Public Function GetNewFileName(ByVal SubDir As String) As String
      Try
        '-
        If String.IsNullOrEmpty(SubDir) Then
          ' A blank argument falls back to TmpFileSubDirectory, and a blank TmpFileSubDirectory
          ' falls back to the default folder.
          If String.IsNullOrEmpty(Me._TmpFileSubDir) Then
            SubDir = cTmpSubDir
          Else
            SubDir = Me._TmpFileSubDir
          End If
        End If
        '-
        Dim FName As String = System.IO.Path.GetFileNameWithoutExtension(System.IO.Path.GetRandomFileName()) & ".BLOB"
        ' SubDir is joined without a separator, so it must end with one, as the default
        ' "QuavitoData\" does.
        Return System.IO.Path.GetTempPath() & SubDir & FName

      Catch ex As Exception
        ' An empty name makes both WriteBlobData overloads fail when they build a FileInfo from
        ' it.
        Return String.Empty
      End Try
    End Function
    '-
    Private Function ReadBlobData(ByVal Start As Int32, ByVal Count As Int32, ByRef Read As Int32) As Byte()
      Dim FStrm As System.IO.FileStream = Nothing
      Dim Mm As System.IO.MemoryStream = Nothing


      Try
        ' The file is opened and closed again for every chunk, so chunks can be read in any order
        ' by offset.
        Dim Inf As New System.IO.FileInfo(Me._BlobFile)
        If Not Inf.Exists Then
          Throw New System.ApplicationException("BLOB-file don't exists (anymore?)")
        End If

        '-
        FStrm = New System.IO.FileStream(Me._BlobFile, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        FStrm.Position = Start
        '-
        Dim Buffer(Count - 1) As Byte
        ' Read counts the clear bytes taken from the file, while an encrypted chunk's length can
        ' differ from it. Callers must therefore advance Start by Read, not by the length of the
        ' returned array.
        Read = FStrm.Read(Buffer, 0, Count)

        '-
        Mm = New System.IO.MemoryStream
        Mm.Write(Buffer, 0, Read)

        '-
        Dim EncBuf As Byte()
        If Me._ResultInfo.IsCrypted Then
          ' Each chunk is encrypted separately, so a receiver has to decrypt chunk by chunk rather
          ' than decrypting the joined data.
          EncBuf = KsSvrCrypt.EncryptData(Mm.ToArray, KsSvrCrypt.KsSvrMakeKeyS(Me._BlobPwd))
        Else
          EncBuf = Mm.ToArray
        End If
        '-
        Inf = Nothing
        Return EncBuf

      Catch ex As Exception
        ' -1 tells a failed BLOB read apart from the 0 bytes of a normal end of file.
        Read = -1
        Return New Byte() {}

      Finally
        If Not FStrm Is Nothing Then
          Try : FStrm.Close() : Catch : End Try
          Try : FStrm.Dispose() : Catch : End Try
          FStrm = Nothing
        End If
        If Not Mm Is Nothing Then
          Try : Mm.Close() : Catch : End Try
          Try : Mm.Dispose() : Catch : End Try
          Mm = Nothing
        End If
      End Try
    End Function

    '++ Types (Enumerations)
    Public Enum QuavitoPrgHdrNativeType
      ''' <summary>
      ''' RefreshResultInfo copies these values into NativeDataType; the dtn names below reuse them
      ''' as aliases.
      ''' </summary>
      Binary = 0
      AsciiStr = 1
      UTF8String = 2
      UniCodeString = 3
      Base64 = 4
      BLOB = 5
      ' a data-base stream that the receiver unpacks record by record (DecodeProgressData)
      DBSTRMUNPACKED = 6
      ' the names the data-server connection (TmxDbSvrConn) reads
      dtnNone = Binary
      dtnTextA = AsciiStr
      dtnTextU8 = UTF8String
      dtnTextU16 = UniCodeString
      dtnBlob = BLOB
      ' the stream that DecodeProgressData writes into its blob file part by part
      dtnBlobFile = DBSTRMUNPACKED
    End Enum


  End Class
End Namespace
