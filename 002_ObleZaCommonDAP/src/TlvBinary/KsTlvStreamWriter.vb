' Writes serialized TLV items one after another to a stream held for the writer's lifetime. That
' stream is an in-memory buffer by default, a caller's stream, or a file opened for append or
' truncation. Each write appends the item's bytes at the current position and reports failure as
' False instead of throwing. GetBuffer reads the result back only for a plain MemoryStream, and
' Dispose flushes and closes the stream.
Option Explicit On
Option Infer Off

Imports System.IO
Imports ObleZa.Common.DAP.TlvBinary

Namespace TlvBinary
	''' <summary>
	''' streamwriter für TLV-Objekte
	''' </summary>
	<Serializable()> Public Class KsTlvStreamWriter
		Implements IDisposable

		Private MyStream As Stream
		Private disposedValue As Boolean = False

		Public Sub New()
			Me.MyStream = New MemoryStream
		End Sub
		Public Sub New(ByVal TlvStream As Stream)
			Me.MyStream = TlvStream
		End Sub
		''' <summary>
		''' An existing file is either appended to or truncated to empty; otherwise its folder is
		''' created if needed and CreateNew makes the file.
		''' </summary>
		Public Sub New(ByVal FileName As String, ByVal Append As Boolean)
			Dim fi As New FileInfo(FileName)
			Dim tmpFs As FileStream
			If fi.Exists Then
				If Append Then
					tmpFs = New FileStream(FileName, FileMode.Append)
				Else
					tmpFs = New FileStream(FileName, FileMode.Truncate)
				End If
			Else
				If Not fi.Directory.Exists Then fi.Directory.Create()
				tmpFs = New FileStream(FileName, FileMode.CreateNew)
			End If
			Me.MyStream = tmpFs
		End Sub

		Public Sub Flush()
			Me.MyStream.Flush()
		End Sub
		Public Sub Close()
			Me.MyStream.Close()
		End Sub

		Public ReadOnly Property Position As Long
			Get
				Return Me.MyStream.Position
			End Get
		End Property

		''' <summary>
		''' Schreibt einen TLV-Block in den Stream
		''' </summary>
		Public Function Write(ByVal Tlv As KsTlvBinBase) As Boolean
			Try
				' Exactly TotalLength bytes of GetTlvBytes are written, so both must agree on the
				' item's size.
				Me.MyStream.Write(Tlv.GetTlvBytes, 0, Tlv.TotalLength)
				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function
		Public Function WriteTLVs(ByVal TlvCol As KsGenericCollection(Of KsTlvBinBase)) As Boolean
			Try
				Dim Tlv As KsTlvBinBase
				' Items before a failing one stay written when False is returned.
				For Each Tlv In TlvCol
					Me.MyStream.Write(Tlv.GetTlvBytes, 0, Tlv.TotalLength)
				Next
				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Gibt eine Kopie des MemoryStream-Puffers zurück, falls es sich um einen solchen handelt
		''' </summary>
		Public Function GetBuffer() As Byte()
			' The exact type is compared, so a class derived from MemoryStream or a file stream
			' yields Nothing.
			If MyStream.GetType Is GetType(MemoryStream) Then
				Return DirectCast(MyStream, MemoryStream).ToArray
			Else
				Return Nothing
			End If
		End Function

		Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
			If Not Me.disposedValue Then
				If disposing Then
					If Me.MyStream IsNot Nothing Then
						If Me.MyStream.CanWrite Then Me.MyStream.Flush()
						Me.MyStream.Close()
						Me.MyStream.Dispose()
					End If
				End If
			End If
			' The writer is marked disposed even when disposing is False, so a later Dispose(True)
			' does nothing.
			Me.disposedValue = True
		End Sub

		Public Overloads Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
	End Class
End Namespace
