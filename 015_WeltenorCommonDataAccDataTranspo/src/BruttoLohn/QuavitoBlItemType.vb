' Holds one item-type record of thirteen values: an ID, a name, seven Use flags, a
' NotBefore/NotAfter date window, and an edit flag and a delete flag. It converts the record to
' and from a KsDataRow and, through that row, a one-line data string. ToKsRow writes each value
' under a name from the constants below, and FromKsRow looks fields up by the same names compared
' without case. ToDataString and FromDataString only wrap the row methods with ToDataLine and
' FromDataLine. Reading goes through the property setters, so loaded names are trimmed and loaded
' dates are clamped, just as with direct assignment.
Imports Weltenor.Common.Tools.Misc
Imports ObleZa.ToolBase

Namespace BruttoLohn
  <Serializable()> _
  Public Class QuavitoBlItemType

#Region " Constants "

    ''' <summary>
    ''' Each name is used by both ToKsRow and FromKsRow. Changing a string changes the stored field
    ''' name, and rows written under the old name are then silently skipped on read.
    ''' </summary>
    Private Const cNmeID As String = "ID"
    Private Const cNmeBez As String = "Bez"
    Private Const cNmeUseInt As String = "UseInt"
    Private Const cNmeUseMon As String = "UseMoney"
    Private Const cNmeUseDteS As String = "UseDteS"
    Private Const cNmeUseDteE As String = "UseDteE"
    Private Const cNmeUseStr As String = "UseStr"
    Private Const cNmeUseBool As String = "UseBool"
    Private Const cNmeUseBin As String = "UseBin"
    Private Const cNmeNotBef As String = "NotBefore"
    Private Const cNmeNotAft As String = "NotAfer"
    Private Const cNmeToEdit As String = "IsToEdit"
    Private Const cNmeDel As String = "Deleted"

#End Region


#Region " Properties & Co "

    Private _ID As Integer = 0
    Private _Bez As String = String.Empty
    Private _UseInt As Boolean
    Private _UseMoney As Boolean
    Private _UseDteS As Boolean
    Private _UseDteE As Boolean
    Private _UseStr As Boolean
    Private _UseBool As Boolean
    Private _UseBin As Boolean
    Private _NotBefore As Date = #1/1/2000#
    Private _NotAfter As Date = #1/1/2100#
    Private _IsToEdit As Boolean
    Private _Deleted As Boolean

    Public Property ID As Integer
      Get
        Return _ID
      End Get
      Set(value As Integer)
        _ID = value
      End Set
    End Property

    Public Property Bez As String
      Get
        Return _Bez
      End Get
      Set(value As String)
        ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so the
        ' name is never Nothing: Nothing gives "" and "  Bonus " gives "Bonus".
        _Bez = (String.Empty & value).Trim
      End Set
    End Property

    Public Property UseInteger As Boolean
      Get
        Return _UseInt
      End Get
      Set(value As Boolean)
        _UseInt = value
      End Set
    End Property

    Public Property UseMoney As Boolean
      Get
        Return _UseMoney
      End Get
      Set(value As Boolean)
        _UseMoney = value
      End Set
    End Property

    Public Property UseDateStart As Boolean
      Get
        Return _UseDteS
      End Get
      Set(value As Boolean)
        _UseDteS = value
      End Set
    End Property

    Public Property UseDateEnd As Boolean
      Get
        Return _UseDteE
      End Get
      Set(value As Boolean)
        _UseDteE = value
      End Set
    End Property

    Public Property UseString As Boolean
      Get
        Return _UseStr
      End Get
      Set(value As Boolean)
        _UseStr = value
      End Set
    End Property

    Public Property UseBoolean As Boolean
      Get
        Return _UseBool
      End Get
      Set(value As Boolean)
        _UseBool = value
      End Set
    End Property

    Public Property UseBinary As Boolean
      Get
        Return _UseBin
      End Get
      Set(value As Boolean)
        _UseBin = value
      End Set
    End Property

    Public Property NotBefore As Date
      Get
        Return _NotBefore
      End Get
      Set(value As Date)
        ' Clamps the value into 1 Jan 1900 to 1 Jan 2100 before storing it. Any date in 1850 is
        ' stored as 1 Jan 1900, any date in 2150 as 1 Jan 2100, and dates inside the range are
        ' kept unchanged.
        Select Case value
          Case Is < #1/1/1900# : value = #1/1/1900#
          Case Is > #1/1/2100# : value = #1/1/2100#
        End Select
        _NotBefore = value
      End Set
    End Property

    Public Property NotAfter As Date
      Get
        Return _NotAfter
      End Get
      Set(value As Date)
        Select Case value
          Case Is < #1/1/1900# : value = #1/1/1900#
          Case Is > #1/1/2100# : value = #1/1/2100#
        End Select
        _NotAfter = value
      End Set
    End Property

    Public Property IsToEdit As Boolean
      Get
        Return _IsToEdit
      End Get
      Set(value As Boolean)
        _IsToEdit = value
      End Set
    End Property

    Public Property IsDeleted As Boolean
      Get
        Return _Deleted
      End Get
      Set(value As Boolean)
        _Deleted = value
      End Set
    End Property

#End Region


#Region " My Way To Exchange Data "

    ''' <summary>
    ''' Builds a new row holding all thirteen fields in a fixed order and reports success through
    ''' the ByRef IsOk. Any exception yields Nothing with IsOk False, so callers must check IsOk
    ''' before using the row.
    ''' </summary>
    Public Function ToKsRow(ByRef IsOk As Boolean) As ObleZa.Common.Server.Data.KsDataRow

      Try

        IsOk = True

        Dim Row As New ObleZa.Common.Server.Data.KsDataRow

        ' Each AddField result is assigned in turn to the flag's BoolVal, after TriggerTrue is set
        ' False. IsOk takes BoolVal once all thirteen fields are added.
        With New FlgBoolean(True)

          .TriggerTrue = False

          .BoolVal = Row.AddField(cNmeID, ID)
          .BoolVal = Row.AddField(cNmeBez, Bez)
          .BoolVal = Row.AddField(cNmeUseInt, UseInteger)
          .BoolVal = Row.AddField(cNmeUseMon, UseMoney)
          .BoolVal = Row.AddField(cNmeUseDteS, UseDateStart)
          .BoolVal = Row.AddField(cNmeUseDteE, UseDateEnd)
          .BoolVal = Row.AddField(cNmeUseStr, UseString)
          .BoolVal = Row.AddField(cNmeUseBool, UseBoolean)
          .BoolVal = Row.AddField(cNmeUseBin, UseBinary)
          .BoolVal = Row.AddField(cNmeNotBef, NotBefore)
          .BoolVal = Row.AddField(cNmeNotAft, NotAfter)
          .BoolVal = Row.AddField(cNmeToEdit, IsToEdit)
          .BoolVal = Row.AddField(cNmeDel, IsDeleted)

          IsOk = .BoolVal

        End With

        Return Row

      Catch ex As Exception

        IsOk = False
        Return Nothing

      End Try

    End Function

    ''' <summary>
    ''' Copies every field whose name matches a constant into the matching property. Fields with
    ''' other names are ignored, and properties with no field keep their current values, so calling
    ''' this on a used object merges rather than resets.
    ''' </summary>
    Public Function FromKsRow(Row As ObleZa.Common.Server.Data.KsDataRow) As Boolean

      Try

        FromKsRow = True

        ' Fields are numbered from 1 to FieldCount. A Nothing row throws here, and the outer
        ' handler returns False.
        For i As Integer = 1 To Row.FieldCount

          With Row.Field(i)

            ' A getter that throws skips only that field: the property keeps its earlier value,
            ' the loop goes on, and the method can still return True.
            Try

              Select Case .Name.ToLower

                Case cNmeBez.ToLower : Bez = .GetString

                Case cNmeDel.ToLower : IsDeleted = .GetBoolean

                Case cNmeID.ToLower : ID = .GetInt32

                Case cNmeNotAft.ToLower : NotAfter = .GetDateTime

                Case cNmeNotBef.ToLower : NotBefore = .GetDateTime

                Case cNmeToEdit.ToLower : IsToEdit = .GetBoolean

                Case cNmeUseBin.ToLower : UseBinary = .GetBoolean

                Case cNmeUseBool.ToLower : UseBoolean = .GetBoolean

                Case cNmeUseDteE.ToLower : UseDateEnd = .GetBoolean

                Case cNmeUseDteS.ToLower : UseDateStart = .GetBoolean

                Case cNmeUseInt.ToLower : UseInteger = .GetBoolean

                Case cNmeUseMon.ToLower : UseMoney = .GetBoolean

                Case cNmeUseStr.ToLower : UseString = .GetBoolean

              End Select

            Catch ex As Exception

              Continue For

            End Try

          End With

        Next i

      Catch ex As Exception

        Return False

      End Try

    End Function

    ''' <summary>
    ''' IsOk ends True only when ToKsRow built the row and ToDataLine gave a non-empty line.
    ''' Otherwise an empty string comes back.
    ''' </summary>
    Public Function ToDataString(ByRef IsOk As Boolean) As String

      Try

        IsOk = True

        Dim Row As ObleZa.Common.Server.Data.KsDataRow = ToKsRow(IsOk)

        If Not IsOk Then
          Return String.Empty
        End If

        Dim Line As String = Row.ToDataLine

        IsOk = Not String.IsNullOrEmpty(Line)

        Return Line

      Catch ex As Exception

        IsOk = False
        Return String.Empty

      End Try

    End Function

    ''' <summary>
    ''' A parse failure returns False before any property changes. A parsed row can still update
    ''' some properties, skip others and return True.
    ''' </summary>
    Public Function FromDataString(Data As String) As Boolean

      Try

        FromDataString = True

        Dim Row As New ObleZa.Common.Server.Data.KsDataRow

        If Not Row.FromDataLine(Data) Then

          Return False

        End If

        Return FromKsRow(Row)

      Catch ex As Exception

        Return False

      End Try

    End Function

#End Region

  End Class
End Namespace
