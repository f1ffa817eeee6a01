' A user control that shows a client's communication entries (telephone, fax, mobile and e-mail)
' in two text boxes per kind, and loads and saves them through a gateway object.
' QuavitoInitControl must run first: it stores the gateway, makes this control its owner, fetches
' the rows with GetCommData and passes them to FillData. Each filled text box keeps its source row
' in Tag. During filling, that Tag marks the box as taken; on save, it separates edited existing
' rows from new entries. The save handler collects the changed rows, sends them, and on success
' reloads the boxes; otherwise it restores the snapshotted row values.
Option Explicit On
Option Strict On

Imports ObleZa.Common.Server.Data
Imports Weltenor.Common.Gui

Partial Public Class ucCltComms
    ''' <summary>
    ''' Stays Nothing until QuavitoInitControl assigns it; GetCommData and the save handler both
    ''' call through it.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

#Region " Konstanten "
  ''' <summary>
  ''' Field names read by FillData and written by GetCommResultData.
  ''' </summary>
  Private Const cCMMDTAFLDNME As String = "CommData"
  Private Const cCMMTYPFLDNME As String = "CommTypeID"

  ''' <summary>
  ''' Type IDs that select the text box pair in FillData and are written back by GetEntryType.
  ''' </summary>
  Private Const cCMMID_MAIL As Integer = 9
  Private Const cCMMID_TELE As Integer = 1
  Private Const cCMMID_FAX  As Integer = 2
  Private Const cCMMID_HNDY As Integer = 3
#End Region

#Region " Membervariablen "
  Private _FirstCall As Boolean = True
#End Region

#Region " Constructor + Destructor "
  Public Sub New()
    MyBase.New()

    InitializeComponent()

    MyBase.BackColor = quavitoGuiColors.CtrlWindowBackground
  End Sub
#End Region

#Region " Properties "
  ' Steuert den DurchsichtModus
  Private _DrawIntern As Boolean = False
  ''' <summary>
  ''' The setter ignores the value passed in, so the control always keeps the window background
  ''' colour.
  ''' </summary>
  Public Overrides Property BackColor() As System.Drawing.Color
    Get
      Return MyBase.BackColor
    End Get
    Set(ByVal value As System.Drawing.Color)
      MyBase.BackColor = quavitoGuiColors.CtrlWindowBackground
    End Set
  End Property

#End Region

#Region " Methods "
  ''' <summary>
  ''' Returns True even when the fetch fails or returns nothing; in that case the boxes stay empty.
  ''' </summary>
  Friend Function QuavitoInitControl(GtwAcc As QuavitoGateWayAccess) As Boolean
    Dim x As Boolean = Nothing
    Dim CommData As KsDataRowSet = Nothing

    Try
      x = True
      _GtwAcc = GtwAcc
      _GtwAcc.OwnerControl = Me

      If GetCommData(CommData) Then
        FillData(CommData)
      End If
            
    Catch ex As Exception
      x = False

    End Try

    Return x
  End Function

  ' Zeichenevent
  Private Sub me_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
    Try
      ' The rectangle is inset by one pixel per side so the 2-pixel pen stays inside the client
      ' area; a 100x50 client gives a rectangle at (1,1) of size 98x48.
      Dim rc As Rectangle = Me.ClientRectangle
      rc.X += 1
      rc.Y += 1
      rc.Height -= 2
      rc.Width -= 2
      Using pn As New Pen(quavitoGuiColors.CtrlBorder, 2)
        e.Graphics.DrawRectangle(pn, rc)
      End Using

    Catch ex As Exception
    Finally
      _DrawIntern = False
    End Try
  End Sub
#Region " Gui "
  ''' <summary>
  ''' Data is always assigned: the fetched set on success, or an empty set with a False result when
  ''' the gateway call fails, has no result, or throws.
  ''' </summary>
  Private Function GetCommData(ByRef Data As KsDataRowSet) As Boolean
    Dim x As Boolean

    Try
      x = True
      With _GtwAcc
        If .GetCltCommList() Then
          If .HasResult Then
            data = CType(.Result, KsDataRowSet)
          Else
            Data = New KsDataRowSet
            x = False
          End If
        Else
          Data = New KsDataRowSet
          x = False
        End If
      End With

    Catch ex As Exception
      data = New KsDataRowSet
      x = False

    End Try

    Return x
  End Function

  ''' <summary>
  ''' The first row of a type goes to box 1 and the second to box 2. Further rows of that type are
  ''' dropped, and a row without a type field keeps type 0 and matches no case. Boxes that already
  ''' have a Tag are skipped, so the caller must clear them beforehand.
  ''' </summary>
  Private Function FillData(Data As KsDataRowSet) As Boolean
    Dim x As Boolean
    Try
      x = True
      Dim dr As KsDataRow = Nothing
      Dim iCommType As Integer = Nothing
      Dim sCommData As String = String.Empty

      ' Rows are indexed from 1 to RowCount, so an empty set skips the loop.
      For i As Integer = 1 To Data.RowCount
        dr = Data.Row(i)
        iCommType = Nothing
        sCommData = String.Empty

        If dr.ContainsField(cCMMTYPFLDNME) Then
          iCommType = CInt(dr.Field(cCMMTYPFLDNME).GetInt32)
        End If
        If dr.ContainsField(cCMMDTAFLDNME) Then
          sCommData = dr.Field(cCMMDTAFLDNME).GetString
        End If
        Select Case iCommType
          Case cCMMID_TELE
            If quavitoTxtTel1.Tag Is Nothing Then
              quavitoTxtTel1.Text = sCommData
              quavitoTxtTel1.Tag = dr
            ElseIf quavitoTxtTel2.Tag Is Nothing Then
              quavitoTxtTel2.Text = sCommData
              quavitoTxtTel2.Tag = dr
            End If
          Case cCMMID_FAX
            If quavitoTxtFax1.Tag Is Nothing Then
              quavitoTxtFax1.Text = sCommData
              quavitoTxtFax1.Tag = dr
            ElseIf quavitoTxtFax2.Tag Is Nothing Then
              quavitoTxtFax2.Text = sCommData
              quavitoTxtFax2.Tag = dr
            End If
          Case cCMMID_HNDY
            If quavitoTxtHdy1.Tag Is Nothing Then
              quavitoTxtHdy1.Text = sCommData
              quavitoTxtHdy1.Tag = dr
            ElseIf quavitoTxtHdy2.Tag Is Nothing Then
              quavitoTxtHdy2.Text = sCommData
              quavitoTxtHdy2.Tag = dr
            End If
          Case cCMMID_MAIL
            If quavitoTxtMail1.Tag Is Nothing Then
              quavitoTxtMail1.Text = sCommData
              quavitoTxtMail1.Tag = dr
            ElseIf quavitoTxtMail2.Tag Is Nothing Then
              quavitoTxtMail2.Text = sCommData
              quavitoTxtMail2.Tag = dr
            End If
        End Select
      Next
    Catch ex As Exception
      x = False
    End Try

    Return x
  End Function

  ''' <summary>
  ''' Only direct children of the control are cleared.
  ''' </summary>
  Private Sub ClearMask()
    For Each Ctrl As Control In Me.Controls
      If TypeOf Ctrl Is ccQuavitoTextBox Then
        With CType(Ctrl, ccQuavitoTextBox)
          .Text = String.Empty
          .Tag = Nothing
        End With
      End If
    Next
  End Sub

  ''' <summary>
  ''' A box with text and no Tag becomes a new row with ID -1 and its type and label taken from the
  ''' box. A tagged box whose text differs from its row gets that row changed in place and added.
  ''' For example, Tel1 tagged with "123" and edited to "456" yields its own row, now holding "456",
  ''' while an empty untagged Fax2 is skipped.
  ''' </summary>
  Private Function GetCommResultData(ByRef Data As KsDataRowSet) As Boolean
    Dim x As Boolean

    Try
      x = True
      Data = New KsDataRowSet()

      For Each Ctrl As Control In Me.Controls

        If TypeOf Ctrl Is ccQuavitoTextBox Then
          With CType(Ctrl, ccQuavitoTextBox)
            If Not String.IsNullOrEmpty(.Text) And .Tag Is Nothing Then
              'hier diese Dateneingabe als neuen Datensatz übernehmen
              Dim drNew As KsDataRow = New KsDataRow()
              With drNew
                .AddField("ID", -1)
                .AddField(cCMMTYPFLDNME, GetEntryType(CType(Ctrl, ccQuavitoTextBox)))
                .AddField("CommType", "")
                .AddField("EntryName", GetEntryName(CType(Ctrl, ccQuavitoTextBox)))
                .AddField(cCMMDTAFLDNME, CType(Ctrl, ccQuavitoTextBox).Text)
                .AddField("Title", "")
              End With
              Data.AddRow(drNew)
            ElseIf Not .Tag Is Nothing Then
              Dim dr As KsDataRow = CType(.Tag, KsDataRow)
              If Not dr.Field(cCMMDTAFLDNME).GetString() = .Text Then
                ' This writes into the row held in Tag, which is why the save handler snapshots
                ' the original values first.
                dr.Field(cCMMDTAFLDNME).Value = .Text
                Data.AddRow(dr)
              End If
            End If
          End With
        End If

      Next

    Catch ex As Exception
      Data = New KsDataRowSet
      x = False
    End Try

    Return x
  End Function

  ''' <summary>
  ''' Returns "?" for a box that is not one of the eight known ones.
  ''' </summary>
  Private Function GetEntryName(ByVal TB As ccQuavitoTextBox) As String
    Dim s As String = "?"

    Select Case True
      Case TB.Equals(quavitoTxtFax1)
        s = "Telefax 1"
      Case TB.Equals(quavitoTxtFax2)
        s = "Telefax 2"
      Case TB.Equals(quavitoTxtHdy1)
        s = "Mobil 1"
      Case TB.Equals(quavitoTxtHdy2)
        s = "Mobil 2"
      Case TB.Equals(quavitoTxtMail1)
        s = "eMail 1"
      Case TB.Equals(quavitoTxtMail2)
        s = "eMail 2"
      Case TB.Equals(quavitoTxtTel1)
        s = "Telefon 1"
      Case TB.Equals(quavitoTxtTel2)
        s = "Telefon 2"
      Case Else
    End Select

    Return s
  End Function

  ''' <summary>
  ''' Returns 0 for an unknown box, a type that FillData ignores.
  ''' </summary>
  Private Function GetEntryType(ByVal TB As ccQuavitoTextBox) As Integer
    Dim i As Integer = 0

    Select Case True
      Case TB.Equals(quavitoTxtFax1), _
           TB.Equals(quavitoTxtFax2)
        i = cCMMID_FAX
      Case TB.Equals(quavitoTxtHdy1), _
           TB.Equals(quavitoTxtHdy2)
        i = cCMMID_HNDY
      Case TB.Equals(quavitoTxtMail1), _
           TB.Equals(quavitoTxtMail2)
        i = cCMMID_MAIL
      Case TB.Equals(quavitoTxtTel1), _
           TB.Equals(quavitoTxtTel2)
        i = cCMMID_TELE
      Case Else
    End Select

    Return i
  End Function

  Private Sub btnSave_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgs) Handles btnSave.QuavitoCtrlEvent
    ' Holds each tagged row with its CommData string from before GetCommResultData overwrites it.
    Dim OldData As New List(Of KeyValuePair(Of KsDataRow, String))
    Dim Saved As Boolean = False
    Try
      Dim CommData As KsDataRowSet = Nothing

      For Each Ctrl As Control In Me.Controls
        If TypeOf Ctrl Is ccQuavitoTextBox AndAlso Not Ctrl.Tag Is Nothing Then
          Dim drOld As KsDataRow = CType(Ctrl.Tag, KsDataRow)
          OldData.Add(New KeyValuePair(Of KsDataRow, String)(drOld, drOld.Field(cCMMDTAFLDNME).GetString()))
        End If
      Next

      If GetCommResultData(CommData) Then
        ' When nothing changed, nothing is sent and Saved stays False; the restore then writes
        ' back the unchanged values.
        If CommData.RowCount > 0 Then
          If _GtwAcc.SetCltCommData(CommData) = True Then
            Saved = True
            ' Clearing before the refill is required, or the old Tags would block FillData and the
            ' fresh rows would be dropped.
            If GetCommData(CommData) Then
              ClearMask()
              FillData(CommData)
            End If
          End If
        End If

      End If

    Catch ex As Exception
      QuavitoMsgBox.ShowError(Me, "Fehler bei der Datenspeicherung", "Die Kommunikationsdaten konnten nicht gespeichert werden.", "ucCltComms.btnSave", ex, ucQuavitoMsg.SymbolMode.Error)
    Finally
      ' Saved is set as soon as the gateway accepts the data, so a failed reload afterwards does
      ' not roll back. A rejection, an exception or an empty change set restores every snapshotted
      ' value.
      If Not Saved Then
        For Each kv As KeyValuePair(Of KsDataRow, String) In OldData
          kv.Key.Field(cCMMDTAFLDNME).Value = kv.Value
        Next
      End If
    End Try
  End Sub

#End Region

#End Region

End Class
