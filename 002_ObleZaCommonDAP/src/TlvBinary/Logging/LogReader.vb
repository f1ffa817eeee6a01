' Loads log entries from a TLV log file into LogItems. ReadLogFile first walks the file header by
' header to record where each TLV starts and how long it is. It then decodes each recorded item by
' tag: trace, exception and plain log tags become built-in entries, and other tags go to the
' optional extender. AllowedTagID, when set, restricts which tags are decoded, and failures are
' kept in OccurredLastException rather than thrown.
Option Explicit On
Option Infer Off


Imports ObleZa.Common.DAP.TlvBinary
Imports ObleZa.Common.DAP.Interfaces
Imports System.IO
Imports ObleZa.Common.DAP.TLV

Namespace TlvBinary.Logging

	''' <summary>
	''' Reader for TLV-Log-files.<para/>
	''' Extended version to external stream-item-reader support.
	''' </summary>
	''' <version>
	''' 20140813: erste Version zum testen / verwenden
	''' </version>
	<Serializable()> Public Class LogReader

		Private mStrFile As String = String.Empty
		Private mExcLast As Exception
		Private mIntAllowedTags() As Integer = Nothing
		''' <summary>
		''' This collection is never cleared, so repeated ReadLogFile calls append to the entries
		''' already loaded.
		''' </summary>
		Private DataCol As New KsGenericCollection(Of LogBasic)

		Private mClsLogExtender As ITlvBinLogEntryExtender

		Public Sub New()
		End Sub
		Public Sub New(ByVal FileName As String)
			Me.FilePathName = FileName
		End Sub

		''' <summary>
		''' Extender for Reading external log-entries.
		''' </summary>
		Public WriteOnly Property LogEntryExtender As ITlvBinLogEntryExtender
			Set(ByVal value As ITlvBinLogEntryExtender)
				Me.mClsLogExtender = value
			End Set
		End Property
		Public Property FilePathName() As String
			Get
				Return mStrFile
			End Get
			Set(ByVal value As String)
				' Concatenating with an empty string turns Nothing into an empty string before
				' trimming.
				mStrFile = (String.Empty + value).Trim()
			End Set
		End Property

		Public ReadOnly Property LogItems As KsGenericCollection(Of LogBasic)
			Get
				Return DataCol
			End Get
		End Property

		Public Property AllowedTagID As Integer()
			Get
				Try
					' A Nothing filter throws here and the catch returns Nothing; otherwise the
					' caller gets a copy, so changing it does not alter the filter.
					Dim IntArr(mIntAllowedTags.Length - 1) As Integer
					Array.ConstrainedCopy(mIntAllowedTags, mIntAllowedTags.GetLowerBound(0), IntArr, 0, mIntAllowedTags.Length)
					Return IntArr
				Catch ex As Exception
					Return Nothing
				End Try
			End Get
			Set(value As Integer())
				If value Is Nothing Then
					Me.mIntAllowedTags = Nothing
				Else
					Try
						Me.mIntAllowedTags = Nothing
						' The filter is stored as a copy; if copying fails it is removed and all
						' tags are read.
						ReDim Me.mIntAllowedTags(value.Length - 1)
						Array.ConstrainedCopy(value, value.GetLowerBound(0), Me.mIntAllowedTags, 0, value.Length)
					Catch ex As Exception
						Me.mIntAllowedTags = Nothing
					End Try
				End If
			End Set
		End Property

		Public ReadOnly Property OccurredLastException() As Exception
			Get
				Return mExcLast
			End Get
		End Property

		Public Function ReadLogFile() As Boolean
			' An empty name keeps the FilePathName already set.
			Return Me.ReadLogFile("")
		End Function
		Public Function ReadLogFile(ByVal FileName As String) As Boolean
			mExcLast = Nothing
			Dim fs As FileStream = Nothing
			Dim tlvInfoCol As KsGenericCollection(Of KsTlvBinInfoEx)
			Dim fileInfo As FileInfo = Nothing

			Try
				FileName = String.Empty & FileName
				If (FileName.Length > 0) Then Me.FilePathName = FileName
				fileInfo = New FileInfo(Me.FilePathName)

				If Not fileInfo.Exists Then
					mExcLast = New FileNotFoundException("Die angegebene Datei konnte nicht gefunden werden", Me.FilePathName)
					Return False
				End If
				fs = New FileStream(Me.FilePathName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
				fs.Position = 0

				tlvInfoCol = New KsGenericCollection(Of KsTlvBinInfoEx)
				Dim tmpData As Byte() = New Byte(8) {}
				Dim num As Integer = 0
				' Each header reports the item's total length, so num jumps from item to item; for
				' example, items of 20 and 12 bytes are found at 0 and 20, and the loop ends at
				' 32.
				While (num < (fs.Length - 1))
					fs.Position = num
					Dim TmpTlv As New KsTlvBinInfoEx(fs, num)
					num += TmpTlv.TotLength
					tlvInfoCol.Add(TmpTlv)
				End While

				For Each TmpTlv As KsTlvBinInfoEx In tlvInfoCol
					If mIntAllowedTags Is Nothing Then
						Select Case TmpTlv.TagID
							Case KsTlvBinBasics.KsTagIdLogTrace
								DataCol.Add(New AppLogTraceEntry(fs, TmpTlv))
							Case KsTlvBinBasics.KsTagIdLogException
								DataCol.Add(New AppLogExceptEntry(fs, TmpTlv))
							Case KsTlvBinBasics.KsTagIdLogItem
								DataCol.Add(New AppLogEntry(fs, TmpTlv))


							' Without a filter, category and level tags are skipped and never
							' reach the extender.
							Case KsTlvBinBasics.KsTagIdLogAppCategory
							Case KsTlvBinBasics.KsTagIdLogAppLevel
							Case KsTlvBinBasics.KsTagIdLogSystemCategory
							Case KsTlvBinBasics.KsTagIdLogSystemLevel

							Case Else
								' The extender reads from the same open file stream, and a Nothing
								' result is dropped.
								If mClsLogExtender IsNot Nothing Then
									Dim NewItem As LogBasic
									NewItem = mClsLogExtender.GetExtItem(fs, TmpTlv)
									If Not NewItem Is Nothing Then DataCol.Add(NewItem)
								End If
						End Select
					Else
						' With a filter, tags outside the array are ignored, while category and
						' level tags listed in it fall through to the extender.
						If Array.IndexOf(mIntAllowedTags, TmpTlv.TagID) > -1 Then
							Select Case TmpTlv.TagID
								Case KsTlvBinBasics.KsTagIdLogTrace
									DataCol.Add(New AppLogTraceEntry(fs, TmpTlv))
								Case KsTlvBinBasics.KsTagIdLogException
									DataCol.Add(New AppLogExceptEntry(fs, TmpTlv))
								Case KsTlvBinBasics.KsTagIdLogItem
									DataCol.Add(New AppLogEntry(fs, TmpTlv))

								Case Else
									If mClsLogExtender IsNot Nothing Then
										Dim NewItem As LogBasic
										NewItem = mClsLogExtender.GetExtItem(fs, TmpTlv)
										If Not NewItem Is Nothing Then DataCol.Add(NewItem)
									End If
							End Select
						End If

					End If
				Next

				Return True
			Catch ex As Exception
				' There is no Return here, so the function yields False, and entries added before
				' the failure stay in LogItems.
				mExcLast = ex
			Finally
				' The file, opened read-only with shared read/write access, is closed on every
				' path once it has been opened.
				If fs IsNot Nothing Then fs.Close()
			End Try
		End Function
	End Class
End Namespace
