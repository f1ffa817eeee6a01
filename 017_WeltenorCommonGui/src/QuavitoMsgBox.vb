Option Explicit On
Option Infer Off
Option Strict On

Public Class QuavitoMsgBox

#Region " Show only info message without buttons "


    '''<summary>Shows info dialog without buttons, width of text up to 500x500 pixel.</summary>
    Public Shared Sub Show(ByVal Text As String)
        ' All three buttons stay hidden as set in the designer, so this dialog offers no button to
        ' close it.
        Using myMsg As frmMsg = New frmMsg
        With myMsg
            .ShowInTaskbar = False
            ' Text goes to the message body through frmMsg's TextChanged handler.
            .Text = Text
            .Title = "Systemmeldung"
            .UcQuavitoMsg1.QuavitoSymbol = ucQuavitoMsg.SymbolMode.None
            .ShowDialog()
        End With
        End Using
    End Sub

    '''<summary>Shows info dialog without buttons, width of text up to 500x500 pixel.</summary>
    Public Shared Sub Show(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal Text As String)
        Using myMsg As frmMsg = New frmMsg
        With myMsg
            .ShowInTaskbar = False
            .Text = Text
            .Title = "Systemmeldung"
            .UcQuavitoMsg1.QuavitoSymbol = ucQuavitoMsg.SymbolMode.None
            If Owner Is Nothing Then
                .ShowDialog()
            Else
                .ShowDialog(Owner)
            End If
        End With
        End Using
    End Sub

#End Region

#Region " Show hint messages "


    ''' <summary>Shows a hint with an OK button</summary>
    Public Shared Sub ShowHint(ByVal Text As String, ByVal Title As String)
        ShowHint(Nothing, Text, Title, "", QuavitoCciButtonTypes.Normal, ucQuavitoMsg.SymbolMode.None)
    End Sub

    ''' <summary>Shows a hint with an OK button</summary>
    Public Shared Sub ShowHint(ByVal Text As String, ByVal Title As String, ByVal Symbol As ucQuavitoMsg.SymbolMode)
        ShowHint(Nothing, Text, Title, "", QuavitoCciButtonTypes.Normal, Symbol)
    End Sub


    ''' <summary>Shows a hint with an OK button</summary>
    Public Shared Sub ShowHint(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal Text As String, ByVal Title As String)
        ShowHint(Owner, Text, Title, "", QuavitoCciButtonTypes.Normal, ucQuavitoMsg.SymbolMode.None)
    End Sub


    ''' <summary>Shows a hint with an OK button</summary>
    Public Shared Sub ShowHint(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal Text As String, ByVal Title As String, ByVal Symbol As ucQuavitoMsg.SymbolMode)
        ShowHint(Owner, Text, Title, "", QuavitoCciButtonTypes.Normal, Symbol)
    End Sub


    ''' <summary>Show the Okay Modal Message</summary>
    ''' <param name="Owner">The owner of the message wich is focus disabled while the message is showing up.<example>Can also be Null!</example></param>
    ''' <param name="Text">The message itself which should be displayed</param>
    ''' <param name="Title">The message's title.<example>If Null the specified title "System Message" is taken as title.</example></param>
    ''' <param name="Symbol">The symbol which should be shown with the message.</param>
    Public Shared Sub ShowHint(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal Text As String, ByVal Title As String, ByVal BtnText As String, ByVal BtnType As QuavitoCciButtonTypes, ByVal Symbol As ucQuavitoMsg.SymbolMode)
        Using myMsg As frmMsg = New frmMsg
        With myMsg

            ' Only button 2 is used, so pressing OK closes the dialog with No. This Sub discards
            ' that result.
            .UcQuavitoMsg1.Button1visible = False
            .UcQuavitoMsg1.Button2visible = True
            .UcQuavitoMsg1.Button3visible = False

            .ShowInTaskbar = False
            .Text = Text
            ' A title of Nothing or "" falls back to "Systemmeldung". A whitespace-only title
            ' passes this check and the Title setter trims it to empty.
            If String.IsNullOrEmpty(Title) Then
                .Title = "Systemmeldung"
            Else
                .Title = Title
            End If
            ' With no button text, BtnType is ignored and a Moving-type OK button is used.
            If String.IsNullOrEmpty(BtnText) Then
                .UcQuavitoMsg1.Button2Text = "OK"
                .UcQuavitoMsg1.Button2Type = QuavitoCciButtonTypes.Moving
            Else
                .UcQuavitoMsg1.Button2Text = BtnText
                .UcQuavitoMsg1.Button2Type = BtnType
            End If
            .UcQuavitoMsg1.QuavitoSymbol = Symbol
            If Owner Is Nothing Then
                .ShowDialog()
            Else
                ' CenterParent is set only with an owner. Without one, the form keeps the default
                ' start position of Windows Forms.
                .StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
                .ShowDialog(Owner)
            End If
        End With
        End Using
    End Sub


#End Region

#Region " Shows modal messagebox to confirm something with yes and no buttons "


    ''' <summary>Shows a notification dialog with choice yes no.</summary>
    Public Shared Function ShowYesNo(ByVal Text As String, ByVal Title As String) As MsgBoxResult
        Return ShowYesNo(Nothing, Text, Title, ucQuavitoMsg.SymbolMode.None)
    End Function

    ''' <summary>Shows a notification dialog with choice yes no.</summary>
    Public Shared Function ShowYesNo(ByVal Text As String, ByVal Title As String, ByVal Symbol As ucQuavitoMsg.SymbolMode) As MsgBoxResult
        Return ShowYesNo(Nothing, Text, Title, Symbol)
    End Function

    ''' <summary>Shows a notification dialog with choice yes no.</summary>
    Public Shared Function ShowYesNo(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal Text As String, ByVal Title As String) As MsgBoxResult
        Return ShowYesNo(Owner, Text, Title, ucQuavitoMsg.SymbolMode.None)
    End Function

    ''' <summary>Shows a notification dialog with choice yes no.</summary>
    Public Shared Function ShowYesNo(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal Text As String, ByVal Title As String, ByVal Symbol As ucQuavitoMsg.SymbolMode) As MsgBoxResult
        Dim myRes As MsgBoxResult
        Using myMsg As frmMsg = New frmMsg

        With myMsg
            .UcQuavitoMsg1.Button1visible = True
            .UcQuavitoMsg1.Button2visible = True
            .UcQuavitoMsg1.Button3visible = False

            .ShowInTaskbar = False
            .Text = Text
            If String.IsNullOrEmpty(Title) Then
                .Title = "Systemmeldung"
            Else
                .Title = Title
            End If

            ' Ja is button 1 and Nein is button 2, giving Yes and No. Cancel comes only from
            ' closing the dialog without a button.
            .UcQuavitoMsg1.Button1Text = "Ja"
            .UcQuavitoMsg1.Button1Type = QuavitoCciButtonTypes.OK
            .UcQuavitoMsg1.Button2Text = "Nein"
            .UcQuavitoMsg1.Button2Type = QuavitoCciButtonTypes.Delete

            .UcQuavitoMsg1.QuavitoSymbol = Symbol

            If Owner Is Nothing Then
                Select Case .ShowDialog()
                    Case Windows.Forms.DialogResult.Yes
                        myRes = MsgBoxResult.Yes

                    Case Windows.Forms.DialogResult.No
                        myRes = MsgBoxResult.No

                    Case Windows.Forms.DialogResult.Cancel
                        myRes = MsgBoxResult.Cancel
                End Select
            Else
                .StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
                Select Case .ShowDialog(Owner)
                    Case Windows.Forms.DialogResult.Yes
                        myRes = MsgBoxResult.Yes

                    Case Windows.Forms.DialogResult.No
                        myRes = MsgBoxResult.No

                    Case Windows.Forms.DialogResult.Cancel
                        myRes = MsgBoxResult.Cancel
                End Select
            End If
        End With
        End Using

        Return myRes
    End Function


#End Region

#Region " Shows Warning Dialog With Buttons "

    ''' <summary>Shows message box with the given symbol and up to three buttons</summary>
    ''' <param name="Owner">Form which should be lock while msgBox is shown</param>
    ''' <param name="Text">The message to be displayed</param>
    ''' <param name="Title">The message's title</param>
    ''' <returns>One of these MsgBoxResults [Yes, No, Cancel]</returns>
    ''' <remarks>If no button text is specified, a single OK button is shown</remarks>
    Public Shared Function ShowInfo(ByVal Owner As System.Windows.Forms.IWin32Window,
                                    ByVal Text As String, ByVal Title As String,
                                    ByVal Symbol As ucQuavitoMsg.SymbolMode,
                                    ByVal Btn1Text As String,
                                    ByVal Btn1Mode As QuavitoCciButtonTypes,
                                    ByVal Btn2Text As String,
                                    ByVal Btn2Mode As QuavitoCciButtonTypes,
                                    ByVal Btn3Text As String,
                                    ByVal Btn3Mode As QuavitoCciButtonTypes) As MsgBoxResult
        Dim myRes As MsgBoxResult
        Using myMsg As frmMsg = New frmMsg
        With myMsg
            ' When no text is given, one OK on button 1 is shown and the result is Yes. Buttons 2
            ' and 3 stay hidden as set in the designer, and all BtnMode values are ignored.
            If (String.IsNullOrEmpty(Btn1Text)) And
                (String.IsNullOrEmpty(Btn2Text)) And
                (String.IsNullOrEmpty(Btn3Text)) Then
                .UcQuavitoMsg1.Button1visible = True
                .UcQuavitoMsg1.Button1Text = "OK"
                .UcQuavitoMsg1.Button1Type = QuavitoCciButtonTypes.OK
            Else
                ' An empty text hides its button and ignores its mode. The result still depends on
                ' the button's position, so a lone Btn3 yields Cancel.
                If String.IsNullOrEmpty(Btn1Text) Then
                    .UcQuavitoMsg1.Button1visible = False
                Else
                    With .UcQuavitoMsg1.btn1
                        .Visible = True
                        .Text = Btn1Text
                        .QuavitoButtonType = Btn1Mode
                    End With
                End If

                If String.IsNullOrEmpty(Btn2Text) Then
                    .UcQuavitoMsg1.Button2visible = False
                Else
                    With .UcQuavitoMsg1.btn2
                        .Visible = True
                        .Text = Btn2Text
                        .QuavitoButtonType = Btn2Mode
                    End With
                End If

                If String.IsNullOrEmpty(Btn3Text) Then
                    .UcQuavitoMsg1.Button3visible = False
                Else
                    With .UcQuavitoMsg1.btn3
                        .Visible = True
                        .Text = Btn3Text
                        .QuavitoButtonType = Btn3Mode
                    End With
                End If
            End If

            .ShowInTaskbar = False
            .Text = Text
            If String.IsNullOrEmpty(Title) Then
                .Title = "Systemmeldung"
            Else
                .Title = Title
            End If

            .UcQuavitoMsg1.QuavitoSymbol = Symbol

            ' Closing the dialog without a button gives Cancel. Any other DialogResult leaves
            ' myRes at 0, which is no named MsgBoxResult.
            If Owner Is Nothing Then
                Select Case .ShowDialog()
                    Case Windows.Forms.DialogResult.Yes
                        myRes = MsgBoxResult.Yes
                    Case Windows.Forms.DialogResult.No
                        myRes = MsgBoxResult.No
                    Case Windows.Forms.DialogResult.Cancel
                        myRes = MsgBoxResult.Cancel
                End Select
            Else
                .StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
                Select Case .ShowDialog(Owner)
                    Case Windows.Forms.DialogResult.Yes
                        myRes = MsgBoxResult.Yes

                    Case Windows.Forms.DialogResult.No
                        myRes = MsgBoxResult.No

                    Case Windows.Forms.DialogResult.Cancel
                        myRes = MsgBoxResult.Cancel
                End Select
            End If
        End With
        End Using

        Return myRes
    End Function


#End Region

#Region " Okay Error Message Not In Color But Newly Done "


    ''' <summary>Shows Error message box</summary>
    ''' <param name="Title">Error message's title</param>
    ''' <param name="Msg">The message text itself which should be displayed</param>
    ''' <param name="Source">Errors source if available</param>
    ''' <param name="Excpt">The exception if evaluated</param>
    ''' <remarks>Can be called with all parameters nothing, but should be defined at least Title</remarks>
    Public Overloads Shared Sub ShowError(ByVal Title As String, ByVal Msg As String, ByVal Source As String, ByVal Excpt As Exception)
        ShowError(Nothing, Title, Msg, Source, Excpt, ucQuavitoMsg.SymbolMode.None)
    End Sub


    ''' <summary>Shows error message box</summary>
    ''' <param name="Owner">Disables the owner while messagebox is shown</param>
    ''' <param name="Title">The messagebox' title</param>
    ''' <param name="Msg">The message text itself which should be displayed</param>
    ''' <param name="Source">Errors source if available</param>
    ''' <param name="Excpt">The exception if evaluated</param>
    ''' <param name="Symbol">The message symbol</param>
    ''' <remarks>Can be called with all parameters nothing, but should be defined at least Title</remarks>
    Public Overloads Shared Sub ShowError(ByVal Owner As System.Windows.Forms.IWin32Window, Optional ByVal Title As String = Nothing, Optional ByVal Msg As String = Nothing, Optional ByVal Source As String = Nothing, Optional ByVal Excpt As Exception = Nothing, Optional ByVal Symbol As ucQuavitoMsg.SymbolMode = ucQuavitoMsg.SymbolMode.None)
        Try
            Using myMsg As frmMsg = New frmMsg
            With myMsg

                .ShowInTaskbar = False
                ' None is replaced, so an error dialog always shows the ARZrot symbol unless
                ' another symbol is passed.
                If Symbol = ucQuavitoMsg.SymbolMode.None Then Symbol = ucQuavitoMsg.SymbolMode.ARZrot
                If String.IsNullOrEmpty(Title) Then
                    .Title = "Fehlermeldung (System)"
                Else
                    .Title = Title
                End If

                ' Nothing becomes "" before trimming. Only CR and LF are stripped at both ends,
                ' not spaces, so an inner blank line stays.
                Msg = (String.Empty & Msg).Trim((ControlChars.CrLf & ControlChars.CrLf).ToCharArray)
                ' The blank line is added only when a source or exception section will follow it.
                If (Excpt Is Nothing = False) Or (String.IsNullOrEmpty(Source) = False) Then
                    Msg &= (ControlChars.CrLf & ControlChars.CrLf)
                End If

                If String.IsNullOrEmpty(Source) = False Then
                    ' CR, LF, colon and space are stripped at both ends, so a source such as
                    ' "Modul: " does not double the colon after "Fehlerquelle".
                    Source = Source.Trim((ControlChars.CrLf & ControlChars.CrLf & ": ").ToCharArray)
                    Msg &= "Fehlerquelle: " & Source & ControlChars.CrLf
                End If

                If Excpt Is Nothing = False Then
                    Msg &= "Fehlertyp: [" & Excpt.GetType.Name & "]" & ControlChars.CrLf &
                        "Fehlermeldung:" & ControlChars.CrLf &
                        "--------------------------------------" & ControlChars.CrLf &
                        Excpt.Message
                End If
                ' This removes the trailing line break after the source line. Example: empty Msg
                ' and Source "X" give "Fehlerquelle: X". Without an exception it would end in
                ' CrLf.
                Msg = Msg.Trim(ControlChars.CrLf.ToCharArray)

                ' This is reached only when Msg, Source and Excpt were all empty or Nothing.
                If String.IsNullOrEmpty(Msg) Then
                    .Text = "Es wurden keine Daten zum Fehler übergeben." & ControlChars.CrLf & ControlChars.CrLf &
                        "Weitere Informationen sind nicht verfügbar!"
                Else
                    .Text = Msg
                End If

                With .UcQuavitoMsg1
                    .QuavitoSymbol = Symbol
                    .Button1visible = False
                    .Button3visible = False
                    .Button2Text = "OK"
                    .Button2Type = QuavitoCciButtonTypes.Delete
                    .Button2visible = True
                End With

                If Owner Is Nothing Then
                    ' Unlike the other methods, an ownerless error dialog is placed at the screen
                    ' centre explicitly.
                    .StartPosition = Windows.Forms.FormStartPosition.CenterScreen
                    .ShowDialog()
                Else
                    .StartPosition = Windows.Forms.FormStartPosition.CenterParent
                    .ShowDialog(Owner)
                End If

            End With
            End Using
        Catch ex As Exception
            ' This fallback uses the standard message box, with the exception type in its caption.
            ' Here Title is the named argument of MsgBox, not this method's Title.
            MsgBox(ex.Message, MsgBoxStyle.Critical, Title:="INTERNAL ERROR! [" & ex.GetType.Name & "]")
        End Try
    End Sub


#End Region

End Class
