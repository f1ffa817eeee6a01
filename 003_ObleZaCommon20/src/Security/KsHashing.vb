' Computes SHA-1, SHA-512 and MD5 digests of a byte array, a slice of one, or a stream, and
' returns each digest as a Base64 string. Each algorithm has overloads with and without a ByRef
' IsOk flag. The flagless ones forward to the flagged ones, which do the work. No state is kept
' between calls, because every call creates its own algorithm object. Failures never escape as
' exceptions: they come back as an empty string with IsOk set to False.
#Region " Import "
Imports System.IO
Imports System.Security.Cryptography
#End Region

Namespace Security
Public Class KsHashing

    Public Function GetSHA1Hash(ByVal Data() As Byte) As String

        ' Passing Nothing to a ByRef Boolean hands over a temporary False, so the flag is
        ' discarded and an empty result is the caller's only sign of failure.
        Return Me.GetSHA1Hash(Data, Nothing)

    End Function

    ''' <summary>
    ''' IsOk is set to True before hashing, so it stays True only if ComputeHash finishes. Any
    ''' exception, such as one for a null Data, is caught and turned into IsOk False and
    ''' String.Empty.
    ''' </summary>
    Public Function GetSHA1Hash(ByVal Data() As Byte,
                                ByRef IsOk As Boolean) As String

        Try

            IsOk = True

            Dim sha1Mgd As New SHA1Managed

            ' A SHA-1 digest is 20 bytes, which Base64 encodes as 28 characters ending in one '='.
            GetSHA1Hash = Convert.ToBase64String(sha1Mgd.ComputeHash(Data))

        Catch ex As Exception

            '> Fehler kann ignoriert werden
            IsOk = False
            GetSHA1Hash = String.Empty

        End Try

    End Function

    Public Function GetSHA1Hash(ByVal Data() As Byte,
                                ByVal Offset As Integer,
                                ByVal Count As Integer) As String

        Return Me.GetSHA1Hash(Data, Offset, Count, Nothing)

    End Function

    ''' <summary>
    ''' Only Data(Offset) through Data(Offset + Count - 1) are hashed. For example, Offset 4 with
    ''' Count 10 on a 20-byte array hashes bytes 4 to 13. A range that runs past the array makes
    ''' ComputeHash throw, which ends in the empty-string path.
    ''' </summary>
    Public Function GetSHA1Hash(ByVal Data() As Byte,
                                ByVal Offset As Integer,
                                ByVal Count As Integer,
                                ByRef IsOk As Boolean) As String

        Try

            IsOk = True

            Dim sha1Mgd As New SHA1Managed

            GetSHA1Hash = Convert.ToBase64String(sha1Mgd.ComputeHash(Data, Offset, Count))

        Catch ex As Exception

            '> Fehler kann ignoriert werden
            IsOk = False
            GetSHA1Hash = String.Empty

        End Try

    End Function

    Public Function GetSHA1Hash(ByVal Data As Stream) As String

        Return Me.GetSHA1Hash(Data, Nothing)

    End Function

    ''' <summary>
    ''' ComputeHash reads from the stream's current position to its end, so the caller must rewind
    ''' the stream before hashing it again or reading it from the start.
    ''' </summary>
    Public Function GetSHA1Hash(ByVal Data As Stream,
                                ByRef IsOk As Boolean) As String

        Try

            IsOk = True

            Dim sha1Mgd As New SHA1Managed

            GetSHA1Hash = Convert.ToBase64String(sha1Mgd.ComputeHash(Data))

        Catch ex As Exception

            '> Fehler kann ignoriert werden
            IsOk = False
            GetSHA1Hash = String.Empty

        End Try

    End Function

    Public Function GetSHA512Hash(ByVal Data() As Byte) As String

        Return Me.GetSHA512Hash(Data, Nothing)

    End Function

    Public Function GetSHA512Hash(ByVal Data() As Byte,
                                  ByRef IsOk As Boolean) As String

        Try

            IsOk = True

            Dim sha2Mgd As New SHA512Managed

            ' A SHA-512 digest is 64 bytes, which Base64 encodes as 88 characters ending in '=='.
            GetSHA512Hash = Convert.ToBase64String(sha2Mgd.ComputeHash(Data))

        Catch ex As Exception

            '> Fehler kann ignoriert werden
            IsOk = False
            GetSHA512Hash = String.Empty

        End Try

    End Function

    Public Function GetSHA512Hash(ByVal Data() As Byte,
                                  ByVal Offset As Integer,
                                  ByVal Count As Integer) As String

        Return Me.GetSHA512Hash(Data, Offset, Count, Nothing)

    End Function

    Public Function GetSHA512Hash(ByVal Data() As Byte,
                                  ByVal Offset As Integer,
                                  ByVal Count As Integer,
                                  ByRef IsOk As Boolean) As String

        Try

            IsOk = True

            Dim sha2Mgd As New SHA512Managed

            GetSHA512Hash = Convert.ToBase64String(sha2Mgd.ComputeHash(Data, Offset, Count))

        Catch ex As Exception

            '> Fehler kann ignoriert werden
            IsOk = False
            GetSHA512Hash = String.Empty

        End Try

    End Function

    Public Function GetSHA512Hash(ByVal Data As Stream) As String

        Return Me.GetSHA512Hash(Data, Nothing)

    End Function

    Public Function GetSHA512Hash(ByVal Data As Stream,
                                  ByRef IsOk As Boolean) As String

        Try

            IsOk = True

            Dim sha2Mgd As New SHA512Managed

            GetSHA512Hash = Convert.ToBase64String(sha2Mgd.ComputeHash(Data))

        Catch ex As Exception

            '> Fehler kann ignoriert werden
            IsOk = False
            GetSHA512Hash = String.Empty

        End Try

    End Function

    Public Function GetMD5Hash(ByVal Data() As Byte) As String

        Return Me.GetMD5Hash(Data, Nothing)

    End Function

    Public Function GetMD5Hash(ByVal Data() As Byte,
                               ByRef IsOk As Boolean) As String

        Try

            IsOk = True

            ' Using disposes the provider even when ComputeHash throws. A failure still reaches
            ' the Catch afterwards.
            Using md5Mgd As New MD5CryptoServiceProvider

            ' An MD5 digest is 16 bytes, which Base64 encodes as 24 characters ending in '=='.
            GetMD5Hash = Convert.ToBase64String(md5Mgd.ComputeHash(Data))
            End Using

        Catch ex As Exception

            '> Fehler kann ignoriert werden
            IsOk = False
            GetMD5Hash = String.Empty

        End Try

    End Function

    Public Function GetMD5Hash(ByVal Data() As Byte,
                               ByVal OffSet As Integer,
                               ByVal Count As Integer) As String

        Return Me.GetMD5Hash(Data, OffSet, Count, Nothing)

    End Function

    ''' <summary>
    ''' OffSet and Count follow the same slice rule as the SHA overloads, and an out-of-range pair
    ''' likewise yields String.Empty with IsOk False.
    ''' </summary>
    Public Function GetMD5Hash(ByVal Data() As Byte,
                               ByVal OffSet As Integer,
                               ByVal Count As Integer,
                               ByRef IsOk As Boolean) As String

        Try

            IsOk = True

            Using md5Mgd As New MD5CryptoServiceProvider

            GetMD5Hash = Convert.ToBase64String(md5Mgd.ComputeHash(Data, OffSet, Count))
            End Using

        Catch ex As Exception

            '> Fehler kann ignoriert werden
            IsOk = False
            GetMD5Hash = String.Empty

        End Try

    End Function

End Class
End Namespace
