Option Explicit On
Option Infer On
Option Strict On


Imports System.IO
Imports System.Runtime.CompilerServices

Namespace FileHandling
''' <summary>
''' Close helpers that never throw. Each step runs in its own Try, so a failing Flush still leads to
''' Close and Dispose. If several steps fail, only the last exception is kept.
''' </summary>
Public Class FileHelp

    ''' <summary>
    ''' Reset at the start of every CloseFile call, so it only reflects the most recent call.
    ''' </summary>
    Private _LastExcpt As Exception = Nothing

    Public ReadOnly Property LastException As Exception
        Get
            Return _LastExcpt
        End Get
    End Property

    Public ReadOnly Property HasException As Boolean
        Get
            Return (Not _LastExcpt Is Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Datei-Klasse nach den Flush, Close, und Dispose Befehlen als 
    ''' Gesamtpaket definiert.
    ''' </summary>
    ''' <param name="FS"></param>
    ''' <returns>True, wenn ok</returns>
    ''' <remarks>Exceptions werden nicht geworfen, aber gespeichert 
    ''' und über die Objekt-Eigenschaften LastException und HasException
    ''' zur Verfügung gestellrt!
    ''' </remarks>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function CloseFile(ByRef FS As System.IO.FileStream) As Boolean

        Dim ret As Boolean = True
        ' The Synchronized attribute locks this instance, so concurrent calls cannot overwrite
        ' each other's LastException mid-call.
        _LastExcpt = Nothing


        ' Nothing counts as already closed: the result is True and LastException stays empty.
        If FS Is Nothing Then Return True

        ' Locking the stream itself makes other code that locks the same object wait until closing
        ' has finished.
        SyncLock FS

            Try
                ' Flush is skipped for streams that cannot be written, e.g. read-only ones.
                If FS.CanWrite Then
                    FS.Flush()
                End If
            Catch ex As Exception
                _LastExcpt = ex
                ret = False
            End Try

            Try
                FS.Close()
            Catch ex As Exception
                _LastExcpt = ex
                ret = False
            End Try

            Try
                FS.Dispose()
            Catch ex As Exception
                _LastExcpt = ex
                ret = False
            End Try

        End SyncLock

        Return ret

    End Function

    ''' <summary>
    ''' Stream-Klasse nach den Flush, Close, und Dispose Befehlen als 
    ''' Gesamtpaket definiert.
    ''' </summary>
    ''' <param name="Strm"></param>
    ''' <returns>True, wenn ok</returns>
    ''' <remarks>Exceptions werden nicht geworfen, aber gespeichert 
    ''' und über die Objekt-Eigenschaften LastException und HasException
    ''' zur Verfügung gestellrt!
    ''' </remarks>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function CloseFile(ByRef Strm As System.IO.Stream) As Boolean

        Dim ret As Boolean = True
        _LastExcpt = Nothing


        If Strm Is Nothing Then Return True

        SyncLock Strm

            Try
                If Strm.CanWrite Then
                    Strm.Flush()
                End If
            Catch ex As Exception
                _LastExcpt = ex
                ret = False
            End Try

            Try
                Strm.Close()
            Catch ex As Exception
                _LastExcpt = ex
                ret = False
            End Try

            Try
                Strm.Dispose()
            Catch ex As Exception
                _LastExcpt = ex
                ret = False
            End Try

        End SyncLock

        Return ret

    End Function

    ''' <summary>
    ''' StreamREADER-Klasse nach dem Close und Dispose Befehlen als 
    ''' Gesamtpaket definiert.
    ''' </summary>
    ''' <param name="SR"></param>
    ''' <returns>True, wenn ok</returns>
    ''' <remarks>Exceptions werden nicht geworfen, aber gespeichert 
    ''' und über die Objekt-Eigenschaften LastException und HasException
    ''' zur Verfügung gestellrt!
    ''' </remarks>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function CloseFile(ByRef SR As System.IO.StreamReader) As Boolean

        ' Readers hold no pending output, so there is no flush step, only Close and Dispose.
        Dim ret As Boolean = True
        _LastExcpt = Nothing

        If SR Is Nothing Then Return True

        SyncLock SR

            Try
                SR.Close()
            Catch ex As Exception
                _LastExcpt = ex
                ret = False
            End Try

            Try
                SR.Dispose()
            Catch ex As Exception
                _LastExcpt = ex
                ret = False
            End Try

        End SyncLock

        Return ret

    End Function

    ''' <summary>
    ''' StreamWRITER-Klasse nach den Flush, Close, und Dispose Befehlen als 
    ''' Gesamtpaket definiert.
    ''' </summary>
    ''' <param name="SW"></param>
    ''' <returns>True, wenn ok</returns>
    ''' <remarks>Exceptions werden nicht geworfen, aber gespeichert 
    ''' und über die Objekt-Eigenschaften LastException und HasException
    ''' zur Verfügung gestellrt!
    ''' </remarks>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function CloseFile(ByRef SW As System.IO.StreamWriter) As Boolean

        Dim ret As Boolean = True
        _LastExcpt = Nothing

        If SW Is Nothing Then Return True

        SyncLock SW

            Try
                ' Flush pushes buffered characters into the base stream; it is skipped when the
                ' base stream cannot be written.
                If (SW.BaseStream.CanWrite) Then
                    SW.Flush()
                End If
            Catch ex As Exception
                _LastExcpt = ex
                ret = False
            End Try

            Try
                SW.Close()
            Catch ex As Exception
                _LastExcpt = ex
                ret = False
            End Try

            Try
                SW.Dispose()
            Catch ex As Exception
                _LastExcpt = ex
                ret = False
            End Try

        End SyncLock

        Return ret

    End Function

    ''' <summary>
    ''' StringREADER-Klasse nach dem Close und Dispose Befehlen als 
    ''' Gesamtpaket definiert.
    ''' </summary>
    ''' <param name="SR"></param>
    ''' <returns>True, wenn ok</returns>
    ''' <remarks>Exceptions werden nicht geworfen, aber gespeichert 
    ''' und über die Objekt-Eigenschaften LastException und HasException
    ''' zur Verfügung gestellrt!
    ''' </remarks>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function CloseFile(ByRef SR As System.IO.StringReader) As Boolean

        Dim ret As Boolean = True
        _LastExcpt = Nothing

        If SR Is Nothing Then Return True

        SyncLock SR

            Try
                SR.Close()
            Catch ex As Exception
                _LastExcpt = ex
                ret = False
            End Try

            Try
                SR.Dispose()
            Catch ex As Exception
                _LastExcpt = ex
                ret = False
            End Try

        End SyncLock

        Return ret

    End Function

    ''' <summary>
    ''' StringWRITER-Klasse nach den Flush, Close, und Dispose Befehlen als 
    ''' Gesamtpaket definiert.
    ''' </summary>
    ''' <param name="SW"></param>
    ''' <returns>True, wenn ok</returns>
    ''' <remarks>Exceptions werden nicht geworfen, aber gespeichert 
    ''' und über die Objekt-Eigenschaften LastException und HasException
    ''' zur Verfügung gestellrt!
    ''' </remarks>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function CloseFile(ByRef SW As System.IO.StringWriter) As Boolean

        Dim ret As Boolean = True
        _LastExcpt = Nothing

        If SW Is Nothing Then Return True

        SyncLock SW

            Try
                ' Flushed without a CanWrite check, since StringWriter exposes none.
                SW.Flush()
            Catch ex As Exception
                _LastExcpt = ex
                ret = False
            End Try

            Try
                SW.Close()
            Catch ex As Exception
                _LastExcpt = ex
                ret = False
            End Try

            Try
                SW.Dispose()
            Catch ex As Exception
                _LastExcpt = ex
                ret = False
            End Try

        End SyncLock

        Return ret

    End Function


End Class
End Namespace
