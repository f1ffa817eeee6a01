' Computes an MD5 or SHA-family digest over a stored byte buffer and exposes the result as bytes,
' text, hex or Base64. Use is stateful and ordered: set the input through one of the DataToHash
' setters, call a Compute method, then read a HashAs property. The setters and most getters catch
' their own errors into LastException, resetting it on each call. The Compute methods report
' failure only through their Boolean return.
Imports System.Text
Imports System.Security.Cryptography

Namespace Security
Public Class KsSvrHashCodes

  Private mBytData() As Byte
  Private mBytHash() As Byte
  Private mExcept As Exception = Nothing

  Public WriteOnly Property DataToHashByteA() As Byte()
    Set(ByVal value As Byte())
      Try
        mExcept = Nothing
        ReDim mBytData(value.Length - 1)
        ' If value is Nothing, value.Length throws before ReDim runs, so the previous input stays
        ' in place and the error goes to LastException.
        value.CopyTo(mBytData, value.GetLowerBound(0))
      Catch ex As Exception
        mExcept = ex
      End Try
    End Set
  End Property

  'fuellt BytData mit den Bytes des Strings Value (Unicode-Kodierung)
  Public WriteOnly Property DataToHashAscStr() As String
    Set(ByVal value As String)
      ' The text is encoded as UTF-16 with UnicodeEncoding, the same as DataToHashUCString, so
      ' both setters give identical bytes for the same string.
      Try
        mExcept = Nothing
        Dim enc As New UnicodeEncoding
        'Limits werden festgelegt
        ReDim mBytData(enc.GetByteCount(value) - 1)
        mBytData = enc.GetBytes(value)
      Catch ex As Exception
        mExcept = ex
      End Try
    End Set
  End Property

  'fuellt BytData mit den Bytes des Strings Value im Unicode-Zeichensatz
  Public WriteOnly Property DataToHashUCString() As String
    Set(ByVal value As String)
      Try
        mExcept = Nothing
        Dim enc As New UnicodeEncoding
        ReDim mBytData(enc.GetByteCount(value) - 1)
        mBytData = enc.GetBytes(value)
      Catch ex As Exception
        mExcept = ex
      End Try
    End Set
  End Property

  Public ReadOnly Property HashAsByteA() As Byte()
    Get
      Try
        mExcept = Nothing
        ' Returns a copy, so callers cannot change the stored hash. Before any Compute call,
        ' mBytHash is Nothing and this returns Nothing.
        Dim result(mBytHash.Length - 1) As Byte
        mBytHash.CopyTo(result, 0)
        Return result
      Catch ex As Exception
        mExcept = ex
        Return Nothing
      End Try
    End Get
  End Property

  'wandelt mBytHash in einen ASCII-String um
  ReadOnly Property HashAsAsciiStr() As String
    Get
      Try
        mExcept = Nothing
        Dim ascEnc As New ASCIIEncoding
        ' Raw digest bytes above 127 are not valid ASCII and do not round-trip through this
        ' string.
        Return ascEnc.GetString(mBytHash, 0, mBytHash.Length)
      Catch ex As Exception
        mExcept = ex
        Return ""
      End Try
    End Get
  End Property

  Public ReadOnly Property HashAsUCString() As String
    Get
      Try
        mExcept = Nothing
        Dim ucEnc As New UnicodeEncoding
        ' Pairs of hash bytes are read as UTF-16 code units, so odd lengths such as SHA1's 20
        ' bytes split evenly, but arbitrary bytes may form invalid characters.
        Return ucEnc.GetString(mBytHash, 0, mBytHash.Length)
      Catch ex As Exception
        mExcept = ex
        Return ""
      End Try
    End Get
  End Property

  ReadOnly Property HashAsHexStr() As String
    Get
      Try
        mExcept = Nothing
        Dim myStrHash As String = ""
        For i As Integer = mBytHash.GetLowerBound(0) To mBytHash.GetUpperBound(0)
          ' Hex gives uppercase without leading zeros, so the padding makes 0x0A become "0A". A
          ' 16-byte MD5 hash yields 32 characters.
          myStrHash += Hex(mBytHash(i)).PadLeft(2, "0"c)
        Next
        Return myStrHash
      Catch ex As Exception
        mExcept = ex
        Return ""
      End Try
    End Get
  End Property

  Public ReadOnly Property HashAsBase64() As String
    Get
      ' This getter has no catch, so reading it before any Compute call lets Convert throw on the
      ' Nothing array.
      Return Convert.ToBase64String(mBytHash)
    End Get
  End Property

    Public Function ComputeMD5() As Boolean
        Const cfuncName As String = "ComputeMD5"
        Dim ret As Boolean = True
        Try
            Dim md5Hasher As New MD5CryptoServiceProvider
            ' The digest is 16 bytes for MD5, 20 for SHA1, 32 for SHA256, 48 for SHA384 and 64 for
            ' SHA512. A Nothing input makes ComputeHash throw, which returns False here.
            Dim tBytHash() As Byte = md5Hasher.ComputeHash(mBytData)
            ReDim mBytHash(tBytHash.Length - 1)
            tBytHash.CopyTo(mBytHash, 0)
        Catch ex As Exception
            ' Failures in the Compute methods do not set mExcept, so HasException does not reflect
            ' them.
            ret = False
        End Try
        Return ret
    End Function 'ComputeMD5

    Public Function ComputeSHA1() As Boolean
        Const cfuncName As String = "ComputeSHA1"
        Dim ret As Boolean = True
        Try
            Dim shaHasher As New SHA1CryptoServiceProvider
            Dim tBytHash() As Byte = shaHasher.ComputeHash(mBytData)
            ReDim mBytHash(tBytHash.Length - 1)
            tBytHash.CopyTo(mBytHash, 0)
        Catch ex As Exception
            ret = False
        End Try
        Return ret
    End Function 'ComputeSHA1

    Public Function ComputeSHA256() As Boolean
        Const cfuncName As String = "ComputeSHA256"
        Dim ret As Boolean = True
        Try
            Dim shaHasher As New SHA256Managed
            Dim tBytHash() As Byte = shaHasher.ComputeHash(mBytData)
            ReDim mBytHash(tBytHash.Length - 1)
            tBytHash.CopyTo(mBytHash, 0)
        Catch ex As Exception
            ret = False
        End Try
        Return ret
    End Function 'ComputeSHA256

    Public Function ComputeSHA384() As Boolean
        Const cfuncName As String = "ComputeSHA384"
        Dim ret As Boolean = True
        Try
            Dim shaHasher As New SHA384Managed
            Dim tBytHash() As Byte = shaHasher.ComputeHash(mBytData)
            ReDim mBytHash(tBytHash.Length - 1)
            tBytHash.CopyTo(mBytHash, 0)
        Catch ex As Exception
            ret = False
        End Try
        Return ret
    End Function 'ComputeSHA384

    Public Function ComputeSHA512() As Boolean
        Const cfuncName As String = "ComputeSHA512"
        Dim ret As Boolean = True
        Try
            Dim shaHasher As New SHA512Managed
            Dim tBytHash() As Byte = shaHasher.ComputeHash(mBytData)
            ReDim mBytHash(tBytHash.Length - 1)
            tBytHash.CopyTo(mBytHash, 0)
        Catch ex As Exception
            ret = False
        End Try
        Return ret
    End Function 'ComputeSHA512

  ReadOnly Property LastException() As Exception
    Get
      Return mExcept
    End Get
  End Property

  ''' <summary>
  ''' Reflects only the most recent setter or getter that resets mExcept.
  ''' </summary>
  ReadOnly Property HasException() As Boolean
    Get
      Return Not (mExcept Is Nothing)
    End Get
  End Property

  Sub New()
    mExcept = Nothing
  End Sub
End Class
End Namespace
