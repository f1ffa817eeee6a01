' Hash algorithm choices, hashing states and progress callback types; the state enum also carries
' alias names bound to the same values.
Imports System
Imports System.IO

Namespace FileHandling
Public Enum KsFileHashModes
    NoHash = 0
    SHA1 = 1
    SHA256 = 2
    SHA384 = 3
    SHA512 = 4
    ''' <summary>
    ''' MD5 at 10 and the block variants at 20 and 21 leave gaps, so the codes are not contiguous.
    ''' </summary>
    MD5 = 10
    KsSHA1Blk = 20
    KsSHA2Blk = 21
End Enum

Public Enum KsFileHashStates
    Unknown = 0
    StartHash = 1
    Hashing = 2
    HashCompleted = 3
    Aborted = 10
    Disposed = 98
    [Error] = 99
    ' Names KsFileHash reports the same states under.
    Starting = StartHash
    Progress = Hashing
    Finished = HashCompleted
    Abbruch = Aborted
    ''' <summary>
    ''' AbbruchExt equals Disposed (98), not Aborted (10).
    ''' </summary>
    AbbruchExt = Disposed
End Enum


#Region " Event Arguments for reporting File Hash Hashing The Hash "
Public Delegate Sub KsFileHashProgressDelegate(ByRef Progress As KsFileHashProgressEventArgs)
Public Delegate Sub KsFileHashProgressEventHandler(ByVal Sender As Object, ByRef E As KsFileHashProgressEventArgs)

#End Region
End Namespace
