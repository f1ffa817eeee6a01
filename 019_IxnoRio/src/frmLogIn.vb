' Login dialog that builds two server connections from network settings and user input. The caller
' assigns QuavitoNwSettings, which fills the year list and enables the login button, while
' QuavitoInitialize sets up that list's columns. The login button first opens a QuavitoDbSvrConn,
' and only when that succeeds opens a QuavitoDallavel connection, trying several URL schemes and
' ports in turn. The chosen work year and client id are then stored on the first connection, and
' both connections are read back through the properties. A toggle button switches between a
' compact height and an extended height that shows the year list.
Imports Weltenor.Common
Imports Weltenor.Common.Gui
Imports Weltenor.Server.Clients
Imports Weltenor.Comm.DALLAVEL

Partial Public Class frmLogIn

#Region "Konstanten"
  ''' <summary>
  ''' Form height in compact mode, applied on load and when the options are collapsed; cHeightExt is
  ''' the height with the year list shown.
  ''' </summary>
  Private Const cHeightNorm As Int32 = 240
  Private Const cHeightExt As Int32 = 407

#End Region
#Region "Deklarationen"

  ''' <summary>
  ''' Created on demand by the login button and reset to Nothing when the user login fails, so a
  ''' Nothing value after closing means no database connection was made.
  ''' </summary>
  Private _DataConn As QuavitoDbSvrConn
  ''' <summary>
  ''' Set only after a successful user login; stays Nothing if every endpoint attempt fails.
  ''' </summary>
  Private _DallavelConn As QuavitoDallavel

  Private _NwSetts As NwSettings         'Standardeinstellungen für das Netzwerk.
  Private _FirstCall As Boolean = True   'Um einige Funktionen beim ersten call als Aktivierung zu unterdrücken !
  Private _IsInternal As Boolean = False 'Kennung: Interne Zuweisung bei Hintergrundfarbe 
  Private _Extended As Boolean = False   'Erweitere Dialogform um Optionen

#End Region
#Region "Initialisierungen"

#Region "Objekt-Initialisierung"
  Public Sub New()
    InitializeComponent()

  End Sub

#End Region

  ''' <summary>
  ''' Applies the theme background and adds the two list headers. The year column is fixed at 70
  ''' pixels and the status column takes the rest of the list's client width. Rows added by the
  ''' QuavitoNwSettings setter carry one cell per header, in this order.
  ''' </summary>
  Friend Sub QuavitoInitialize()
    'Oberflächz initialisieren !
    BackColor = quavitoGuiColors.CtrlWindowBackground

    Dim mColumn As New QuavitoCcListColumn
    With mColumn
      .ColumnWidth = 70
      .ColumnName = "year"
      .ColumnDataType = quavitoCciListDataTypes.quavitoCciListTypeString
      .HeaderAlignment = ContentAlignment.MiddleLeft
      .RowAlignment = ContentAlignment.MiddleLeft
      .HeaderFont = Font
      .Text = "Jahr"
      .ColumnChecked = False
    End With
    lstYear.Headers.Add(mColumn)

    mColumn = New QuavitoCcListColumn
    With mColumn
      .ColumnWidth = lstYear.ClientRectangle.Width - 70
      .ColumnName = "state"
      .ColumnDataType = quavitoCciListDataTypes.quavitoCciListTypeString
      .HeaderAlignment = ContentAlignment.MiddleLeft
      .RowAlignment = ContentAlignment.MiddleLeft
      .HeaderFont = Font
      .Text = "Status"
      .ColumnChecked = False
    End With
    lstYear.Headers.Add(mColumn)
  End Sub


#End Region
#Region "Properties"

  Friend Property QuavitoDataConn() As QuavitoDbSvrConn
    Get
      Return _DataConn
    End Get
    Set(ByVal value As QuavitoDbSvrConn)
      _DataConn = value
    End Set
  End Property

  ''' <summary>
  ''' Read-only because only the login handler creates or clears this connection.
  ''' </summary>
  Friend ReadOnly Property DallavelConn() As QuavitoDallavel
    Get
      Return _DallavelConn
    End Get
  End Property

  Friend Property QuavitoNwSettings() As NwSettings
    Get
      Return _NwSetts
    End Get
    Set(ByVal value As NwSettings)
      ' Fills the year list from next year down to 2010, newest first. With the current year as N,
      ' the rows are N+1 "noch nicht angelegt", N "in Bearbeitung", then N-1 down to 2010
      ' "abgeschlossen", giving N-2008 rows. Each assignment appends rows to whatever the list
      ' already holds. Any exception is swallowed.
      Try
        _NwSetts = value
        txtCltId.Text = _NwSetts.CltId
        'Liste der in Frage kommenden Jahre erstellen. 
        Dim iTmp As Integer = Now.Year + 1
        Dim mRow As QuavitoCcListRow
        While iTmp >= 2010
          mRow = lstYear.Rows.Add
          mRow.Add(iTmp.ToString("0000"))
          Select Case iTmp
            Case Is < Now.Year
              mRow.Add("abgeschlossen")
            Case Now.Year
              mRow.Add("in Bearbeitung")
            Case Is > Now.Year
              mRow.Add("noch nicht angelegt")
          End Select
          iTmp -= 1
        End While

        ' Selects the row whose parsed year equals the current year; with the list built above it
        ' is found at index 1.
        For I As Integer = 0 To lstYear.Rows.Count - 1
          If Now.Year = Int32.Parse(lstYear.Rows(I).ListItem(0).Value, Globalization.CultureInfo.InvariantCulture) Then
            lstYear.SelectedIndex = I
            Exit For
          End If
        Next
        lstYear.Refresh()

        ' Login stays disabled without settings; when a client id is already known, focus goes
        ' straight to the user name field.
        If _NwSetts Is Nothing Then
          BtnLogIn.Enabled = False
        Else
          BtnLogIn.Enabled = True
          txtCltId.Text = _NwSetts.CltId
          If txtCltId.Text.Length > 0 Then
            txtUsrNme.Focus()
          Else
            txtCltId.Focus()
          End If
        End If

      Catch ex As Exception

      End Try
    End Set
  End Property


#End Region

#Region "Steuerelement-Handler"

  ''' <summary>
  ''' Forces the form back to the theme color whenever anything changes it, and copies that color to
  ''' each direct child control. Setting BackColor here raises this event again, so _IsInternal
  ''' makes the nested call return at once; Finally clears the flag even on error.
  ''' </summary>
  Private Sub frmLogIn_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.BackColorChanged
    Try
      If _IsInternal Then Return
      _IsInternal = True
      BackColor = quavitoGuiColors.CtrlWindowBackground

      For Each ctrl As Control In Controls
        Try
          ctrl.BackColor = BackColor
        Catch ex As Exception
        End Try
      Next

    Catch ex As Exception

    Finally
      _IsInternal = False
    End Try
  End Sub
  Private Sub frmLogIn_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
    ' Enter and Escape are handled only while one of the two buttons has focus, so they do not
    ' interfere with typing in the text fields. Both keys are routed through the buttons'
    ' QuavitoClickExtern.
    If Not (ActiveControl Is btnCancel OrElse ActiveControl Is BtnLogIn) Then Return
    Select Case e.KeyCode
      Case Keys.Enter
        BtnLogIn.QuavitoClickExtern()
        e.Handled = True
      Case Keys.Escape
        btnCancel.QuavitoClickExtern()
        e.Handled = True
    End Select

  End Sub

  Private Sub FrmLogIn_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
    ' Focus is placed only on the first activation, so switching back to the dialog later does not
    ' pull the caret out of the field the user was in.
    If _FirstCall Then
      _FirstCall = False
      If txtCltId.Text.Length > 0 Then
        txtUsrNme.Focus()
      Else
        txtCltId.Focus()
      End If
    End If
  End Sub

  Private Sub FrmLogIn_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
    Try
      _DataConn = Nothing
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' The dialog always opens collapsed with the year list hidden, whatever the designer layout.
  ''' </summary>
  Private Sub frmLogIn_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    BackColor = quavitoGuiColors.CtrlWindowBackground
    Height = cHeightNorm
    lstYear.Visible = False
  End Sub

#Region "Button-Definition"


  ''' <summary>
  ''' Abbruch des Vorgangs ! 
  ''' </summary>
  ''' <param name="Sender"></param>
  ''' <param name="e"></param>
  ''' <remarks>
  ''' </remarks>
  Private Sub btnCancel_QuavitoCtrlEvent(ByVal Sender As System.Object, ByVal e As QuavitoGuiCommonEventArgs) Handles btnCancel.QuavitoCtrlEvent
    DialogResult = DialogResult.Cancel
    Me.Close()
  End Sub

  ''' <summary>
  '''  Starten der Login-Prozedur mit allem 
  ''' </summary>
  ''' <param name="Sender"></param>
  ''' <param name="e"></param>
  ''' <remarks>
  ''' </remarks>
  Private Sub BtnLogIn_QuavitoCtrlEvent(ByVal Sender As System.Object, ByVal e As QuavitoGuiCommonEventArgs) Handles BtnLogIn.QuavitoCtrlEvent
    ' Connection parameters come from the network settings; the log file is set only when
    ' prmUseLogFile is on and cleared otherwise.
    If _DataConn Is Nothing Then _DataConn = New QuavitoDbSvrConn
    With _DataConn
      If _NwSetts.prmUseLogFile Then
        .LogFileName = _NwSetts.LogFileName
      Else
        .LogFileName = String.Empty
      End If
      .RemoteIP = _NwSetts.InitialSvr.Address
      .RemPort = _NwSetts.InitialSvr.Port
      .WaitForReadyTime = 5
      .WaitForRespTime = 10
      .ConnectionRetryIntervall = 5

      ' On failure with a "gwerror" result, the fault is shown to the user. Status codes 1013 and
      ' 1009 return early with focus on the user name or password field, keeping the dialog open
      ' for another try. Any other failure clears _DataConn and falls through to close the dialog
      ' with OK.
      If Not .UserLogIn(txtUsrNme.Text, txtCltId.Text, txtPwd.Text) Then
        If _DataConn.ResultDataType.ToLower = "gwerror" Then
          Dim mQuavitoFault As New QuavitoCommonRetCode(_DataConn.ResultData)
          Try
            QuavitoMsgBox.ShowHint(Me, mQuavitoFault.ToString(4), "Verbindungsfehler", ucQuavitoMsg.SymbolMode.Failure)
          Catch ex As Exception
          End Try

          If mQuavitoFault.StatusCode = 1013 Then
            txtUsrNme.Focus()
            Return
          ElseIf mQuavitoFault.StatusCode = 1009 Then
            txtPwd.Focus()
            Return
          End If
        End If
        _DataConn = Nothing

      Else
        _DallavelConn = New QuavitoDallavel
        _DallavelConn.UseOldVersion = False

        ' The -loc argument is matched case-insensitively after trimming, but it is ignored when
        ' the server address begins with "gtw1." or "gtw2.".
        Dim bIsLoc As Boolean = False
        Dim lArgs() As String = Environment.GetCommandLineArgs
        For Each sArg As String In lArgs
          If sArg.ToLower.Trim.Equals("-loc") Then
            bIsLoc = True
            Exit For
          End If
        Next
        bIsLoc = bIsLoc And Not (_NwSetts.InitialSvr.Address.ToLower.StartsWith("gtw1.") Or _NwSetts.InitialSvr.Address.ToLower.StartsWith("gtw2."))

        With _DallavelConn
          .ExternalSoftware = "Weltenor Progressive Data Client"
          .ExternalSoftwareVersion = My.Application.Info.Version.ToString(4)
          .Timeout = 10000                          'Beim ersten Anmelden schneller aufgeben !
          .UserCompany = txtCltId.Text
          .UserName = txtUsrNme.Text
          .UserPwd = txtPwd.Text
          ' In local mode only plain HTTP on port 25565 is tried. Otherwise the order is HTTPS on
          ' the default port, then HTTP on port 25580, then HTTP on the default port, and the
          ' first successful LogIn wins. If all attempts fail, the connection is disposed and set
          ' to Nothing, and the dialog still returns OK.
          If bIsLoc Then
            .AvailableBaseURI = "HTTP://" & _NwSetts.InitialSvr.Address & ":25565/Api/IsAvailable"
            .BaseURI = "HTTP://" & _NwSetts.InitialSvr.Address & ":25565/Api/Extern"
            If Not .LogIn Then
              .Dispose()
              _DallavelConn = Nothing
            End If
          Else
            .AvailableBaseURI = "HTTPS://" & _NwSetts.InitialSvr.Address & "/Api/IsAvailable"
            .BaseURI = "HTTPS://" & _NwSetts.InitialSvr.Address & "/Api/Extern"
            If Not .LogIn Then
              'Oder über den 25580 -Server!
              .AvailableBaseURI = "HTTP://" & _NwSetts.InitialSvr.Address & ":25580/Api/IsAvailable"
              .BaseURI = "HTTP://" & _NwSetts.InitialSvr.Address & ":25580/Api/Extern"
              If Not .LogIn Then
                .AvailableBaseURI = "HTTP://" & _NwSetts.InitialSvr.Address & "/Api/IsAvailable"
                .BaseURI = "HTTP://" & _NwSetts.InitialSvr.Address & "/Api/Extern"
                If Not .LogIn Then
                  .Dispose()
                  _DallavelConn = Nothing
                End If
              End If
            End If
          End If
        End With
        ' In extended mode the work year comes from the selected row. A year below 2010 falls back
        ' to parsing the list text, and a failed parse or any exception, such as no selected row,
        ' uses the current year. Compact mode always uses the current year.
        If _Extended Then
          Try
            _DataConn.UserWorkYear = Int32.Parse(lstYear.SelectedRow.ListItem(0).Value, Globalization.CultureInfo.InvariantCulture)
            If _DataConn.UserWorkYear < 2010 Then
              If Not Int32.TryParse(lstYear.Text, _DataConn.UserWorkYear) Then
                _DataConn.UserWorkYear = Now.Year
              End If
            End If
          Catch ex As Exception
            _DataConn.UserWorkYear = Now.Year
          End Try
        Else
          _DataConn.UserWorkYear = Now.Year
        End If
        _DataConn.UserCompany = txtCltId.Text
      End If
    End With

    DialogResult = DialogResult.OK
    Me.Close()
  End Sub

  ''' <summary>
  ''' Erweiterte Kommunikationsdaten anzeigen ! 
  ''' </summary>
  ''' <param name="Sender"></param>
  ''' <param name="e"></param>
  ''' <remarks>
  ''' </remarks>
  Private Sub btnExtend_QuavitoCtrlEvent(ByVal Sender As System.Object, ByVal e As QuavitoGuiCommonEventArgs) Handles btnExtend.QuavitoCtrlEvent
    ' Toggles between the two heights, swapping the button caption, arrow direction and year list
    ' visibility. _Extended flips afterwards, so it also decides where the login handler reads the
    ' work year from.
    If _Extended Then
      btnExtend.Text = "mehr ..."
      btnExtend.QuavitoArrowMode = ccQuavitoButton.QuavitoCciMoveArrow.VDown
      lstYear.Visible = False
      Me.Height = cHeightNorm
    Else
      btnExtend.Text = "weniger ..."
      btnExtend.QuavitoArrowMode = ccQuavitoButton.QuavitoCciMoveArrow.VUp
      lstYear.Visible = True
      Me.Height = cHeightExt
    End If
    _Extended = Not _Extended
    Refresh()
  End Sub

#End Region

  ''' <summary>
  ''' Draws a 2-pixel border in the theme border color. The rectangle is moved in by one pixel and
  ''' shrunk by two, so the thick pen stays within the client area.
  ''' </summary>
  Private Sub frmLogIn_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
    Try
      Dim mRect As Rectangle = ClientRectangle
      mRect.X += 1
      mRect.Y += 1
      mRect.Height -= 2
      mRect.Width -= 2
      Using mPen As New Pen(quavitoGuiColors.CtrlBorder, 2.0F)
        e.Graphics.DrawRectangle(mPen, mRect)
      End Using
    Catch ex As Exception
    End Try
  End Sub

#End Region

End Class
