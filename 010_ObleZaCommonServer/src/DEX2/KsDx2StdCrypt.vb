' Implements IKsDx2CryptionInterf with four memory streams. Bytes are appended to an encode or
' decode input, and DataEncode or DataDecode runs KsSvrCrypt over the whole input with a 32-byte
' key derived from the Key string. The output is read back as bytes, Base64 or UTF-8 text. The
' expected order is Clear, one or more AddDataTo... calls, DataEncode or DataDecode, then
' GetEncodedData or GetDecodedData; calling a later step first meets a Nothing stream and returns
' False. GetCodeChkData and ChkData stand apart, producing and comparing a Base64 SHA-1 hash of
' clear data.
Imports System.IO
Imports System.Text
Imports ObleZa.Common.Server.Security

Namespace DEX2
    Public Class KsDx2StdCrypt : Implements IKsDx2CryptionInterf
        ''' <summary>
        ''' The crypt key 
        ''' </summary>
        Private _Key As String

        'These objects are shared between server and client, but an instance
        'for theire own clean interface
        Private _Data2Dec As MemoryStream
        ''' <summary>
        ''' Result streams are replaced on every DataEncode or DataDecode and released by Clear,
        ''' while input streams are created by the first Add call after a Clear.
        ''' </summary>
        Private _DecResult As MemoryStream
        Private _Data2Enc As MemoryStream
        Private _EncResult As MemoryStream


        Public Sub New()
            _Key = String.Empty
        End Sub

        ''' <summary>
        ''' Goes through the Key setter, so the key is trimmed and Nothing becomes empty.
        ''' </summary>
        Public Sub New(ByVal xKey As String)
            _Key = String.Empty
            'The simpliest way to initialize this object:
            Key = xKey
        End Sub

        Public Function AddDataToDecode(ByVal Data() As Byte) As Boolean Implements IKsDx2CryptionInterf.AddDataToDecode
            Try
                AddDataToDecode = True
                ' Each call appends to the same stream, so adding "ab" and then "cd" decodes
                ' "abcd"; only Clear starts a new input. A Nothing array throws and returns False.
                If _Data2Dec Is Nothing Then _Data2Dec = New MemoryStream
                _Data2Dec.Write(Data, 0, Data.Length)
            Catch ex As Exception
                AddDataToDecode = False
            End Try
        End Function

        Public Function AddDataToDecode(ByVal Data As String, ByVal AsBase64 As Boolean) As Boolean Implements IKsDx2CryptionInterf.AddDataToDecode
            Try
                If AsBase64 Then
                    ' Base64 input is decoded to bytes first, so invalid Base64 returns False;
                    ' otherwise the text is taken as UTF-8 bytes.
                    Return (AddDataToDecode(Convert.FromBase64String(Data)))
                Else
                    Return (AddDataToDecode((New UTF8Encoding).GetBytes(Data)))
                End If
            Catch ex As Exception
                AddDataToDecode = False
            End Try
        End Function

        Public Function AddDataToEncode(ByVal Data() As Byte) As Boolean Implements IKsDx2CryptionInterf.AddDataToEncode
            Try
                AddDataToEncode = True
                If _Data2Enc Is Nothing Then _Data2Enc = New MemoryStream
                _Data2Enc.Write(Data, 0, Data.Length)
            Catch ex As Exception
                AddDataToEncode = False
            End Try
        End Function

        Public Function AddDataToEncode(ByVal Data As String, ByVal AsBase64 As Boolean) As Boolean Implements IKsDx2CryptionInterf.AddDataToEncode
            Try
                If AsBase64 Then
                    Return (AddDataToEncode(Convert.FromBase64String(Data)))
                Else
                    Return (AddDataToEncode((New UTF8Encoding).GetBytes(Data)))
                End If
            Catch ex As Exception
                AddDataToEncode = False
            End Try
        End Function

        Public Function DataDecode() As Boolean Implements IKsDx2CryptionInterf.DataDecode
            Try
                ' With no data added, _Data2Dec is Nothing and the call returns False.
                Return (DecryptData(_Data2Dec.ToArray))
            Catch ex As Exception
                Return (False)
            End Try
        End Function

        Public Function DataDecode(ByVal Key As String) As Boolean Implements IKsDx2CryptionInterf.DataDecode
            Try
                ' The key passed here replaces the stored Key and stays in effect for later calls.
                Me.Key = Key
                Return (DecryptData(_Data2Dec.ToArray))
            Catch ex As Exception
                Return (False)
            End Try
        End Function

        Public Function DataEncode() As Boolean Implements IKsDx2CryptionInterf.DataEncode
            Try
                Return (EncryptData(_Data2Enc.ToArray))
            Catch ex As Exception
                Return (False)
            End Try
        End Function

        Public Function DataEncode(ByVal Key As String) As Boolean Implements IKsDx2CryptionInterf.DataEncode
            Try
                Me.Key = Key
                Return (EncryptData(_Data2Enc.ToArray))
            Catch ex As Exception
                Return (False)
            End Try
        End Function

        Public Function GetDecodedData(ByRef Data() As Byte) As Boolean Implements IKsDx2CryptionInterf.GetDecodedData
            Try
                ' Returns False before any successful DataDecode or after Clear, when _DecResult
                ' is Nothing.
                Data = _DecResult.ToArray
                Return (True)
            Catch ex As Exception
                Return (False)
            End Try
        End Function

        Public Function GetDecodedData(ByRef Data As String, ByVal AsBase64 As Boolean) As Boolean Implements IKsDx2CryptionInterf.GetDecodedData
            Try
                If AsBase64 Then
                    Data = Convert.ToBase64String(_DecResult.ToArray)
                Else
                    Data = (New UTF8Encoding).GetString(_DecResult.ToArray)
                End If
                Return (True)
            Catch ex As Exception
                Return (False)
            End Try
        End Function

        Public Function GetEncodedData(ByRef Data() As Byte) As Boolean Implements IKsDx2CryptionInterf.GetEncodedData
            Try
                Data = _EncResult.ToArray
                Return (True)
            Catch ex As Exception
                Return (False)
            End Try
        End Function

        Public Function GetEncodedData(ByRef Data As String, ByVal AsBase64 As Boolean) As Boolean Implements IKsDx2CryptionInterf.GetEncodedData
            Try
                If AsBase64 Then
                    Data = Convert.ToBase64String(_EncResult.ToArray)
                Else
                    Data = (New UTF8Encoding).GetString(_EncResult.ToArray)
                End If
                Return (True)
            Catch ex As Exception
                Return (False)
            End Try
        End Function

        Public Function GetCodeChkData(ByVal ClearData As String) As String Implements IKsDx2CryptionInterf.GetCodeChkData
            Try
                Return (GetCodeChkData((New UTF8Encoding).GetBytes(ClearData)))
            Catch ex As Exception
                Return (String.Empty)
            End Try
        End Function

        ''' <summary>
        ''' SHA-1 yields 20 bytes, so a successful result is a 28-character Base64 string; on an
        ''' exception an empty string comes back.
        ''' </summary>
        Public Function GetCodeChkData(ByVal ClearData() As Byte) As String Implements IKsDx2CryptionInterf.GetCodeChkData
            Try
                'Creates a SHA1-Cryptor and computes the hash on the given data
                Dim hasher As New System.Security.Cryptography.SHA1Managed
                With hasher
                    Dim hash As Byte() = .ComputeHash(ClearData)
                    'Convert hash  to a b64str
                    Return Convert.ToBase64String(hash)
                End With
            Catch ex As Exception
                Return (String.Empty)
            End Try
        End Function

        Public Function ChkData(ByVal ClearData As String, ByVal CheckData As String) As Boolean Implements IKsDx2CryptionInterf.ChkData
            Try
                Return (ChkData((New UTF8Encoding).GetBytes(ClearData), CheckData))
            Catch ex As Exception
                Return (False)
            End Try
        End Function

        Public Function ChkData(ByVal ClearData() As Byte, ByVal CheckData As String) As Boolean Implements IKsDx2CryptionInterf.ChkData
            Try
                ' Recomputes the hash of the clear data and compares the Base64 text exactly; a
                ' Nothing CheckData throws and returns False.
                Return (CheckData.Equals(GetCodeChkData((ClearData))))
            Catch ex As Exception
                Return (False)
            End Try
        End Function

        ''' <summary>
        ''' Enc and Dec choose which input and output pair to release. Each stream is disposed in
        ''' its own Try, so a failure on one does not stop the rest. In these single-line Ifs the
        ''' colon-joined statements all belong to the Then part.
        ''' </summary>
        Public Sub Clear(ByVal Enc As Boolean, ByVal Dec As Boolean) Implements IKsDx2CryptionInterf.Clear
            If Dec Then
                Try
                    If Not _Data2Dec Is Nothing Then _Data2Dec.Close() : _Data2Dec.Dispose() : _Data2Dec = Nothing
                Catch ex As Exception
                End Try
                Try
                    If Not _DecResult Is Nothing Then _DecResult.Close() : _DecResult.Dispose() : _DecResult = Nothing
                Catch ex As Exception
                End Try
            End If
            If Enc Then
                Try
                    If Not _Data2Enc Is Nothing Then _Data2Enc.Close() : _Data2Enc.Dispose() : _Data2Enc = Nothing
                Catch ex As Exception
                End Try
                Try
                    If Not _EncResult Is Nothing Then _EncResult.Close() : _EncResult.Dispose() : _EncResult = Nothing
                Catch ex As Exception
                End Try
            End If
        End Sub

        Public Property Key() As String Implements IKsDx2CryptionInterf.Key
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into "", so an unset key has
                ' length 0 and makes both crypt steps return False.
                _Key = (String.Empty & value).Trim
            End Set
            Get
                Return (_Key)
            End Get
        End Property


        ''' <summary>
        ''' Returns True only after the result stream has been replaced, and an empty Key returns
        ''' False before anything changes. If KsSvrCrypt throws, the old result has already been
        ''' released, so GetEncodedData fails afterwards too.
        ''' </summary>
        Private Function EncryptData(ByVal Data As Byte()) As Boolean
            Try
                EncryptData = True

                'Some security checks
                If Key.Length = 0 Then Return (False)

                'The hash is calculated with this lines
                Dim HashObj As New System.Security.Cryptography.SHA1Managed
                ' The key text is hashed as UTF-16 bytes, whereas the data passed in through the
                ' string overloads is UTF-8.
                Dim Hash() As Byte = HashObj.ComputeHash((New System.Text.UnicodeEncoding).GetBytes(Key))
                'The key is a simple hash with 32 Bytes (=256 Bit)
                Dim CryptKey(31) As Byte
                Hash.CopyTo(CryptKey, 0)
                ' The 20 hash bytes h0..h19 fill positions 0 to 19, and the first 12 are repeated
                ' in positions 20 to 31, giving h0..h19 followed by h0..h11.
                Array.Copy(Hash, 0, CryptKey, 20, 12)
                'Encrypt the data
                If Not _EncResult Is Nothing Then
                    _EncResult.Close() : _EncResult.Dispose() : _EncResult = Nothing
                End If
                _EncResult = New MemoryStream(KsSvrCrypt.EncryptData(Data, CryptKey))
            Catch ex As Exception
                Return (False)
            End Try
        End Function

        Private Function DecryptData(ByVal Data As Byte()) As Boolean
            Try
                DecryptData = True

                'Some security checks
                If Key.Length = 0 Then Return (False)

                'The hash is calculated with this lines
                Dim HashObj As New System.Security.Cryptography.SHA1Managed
                ' Derives the key exactly as EncryptData does, so the same Key string yields the
                ' same 32 bytes for decryption.
                Dim Hash() As Byte = HashObj.ComputeHash((New System.Text.UnicodeEncoding).GetBytes(Key))
                'The key is a simple hash with 32 Bytes (=256 Bit)
                Dim CryptKey(31) As Byte
                Hash.CopyTo(CryptKey, 0)
                Array.Copy(Hash, 0, CryptKey, 20, 12)
                'Decrypt the data
                If Not _DecResult Is Nothing Then
                    _DecResult.Close() : _DecResult.Dispose() : _DecResult = Nothing
                End If
                _DecResult = New MemoryStream(KsSvrCrypt.DecryptData(Data, CryptKey))
            Catch ex As Exception
                Return (False)
            End Try
        End Function
    End Class
End Namespace
