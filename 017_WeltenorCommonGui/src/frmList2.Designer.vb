Imports System.ComponentModel
Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmList2
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ComboList = New Weltenor.Common.Gui.ccQuavitoList
        Me.SuspendLayout()
        '
        'ComboList
        '
        Me.ComboList.ColumnSpace = 15
        Me.ComboList.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.ComboList.EnterIsDblClick = True
        Me.ComboList.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.ComboList.FooterFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.ComboList.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.ComboList.ImageList = Nothing
        Me.ComboList.ItemHeight = 20
        Me.ComboList.Location = New System.Drawing.Point(0, 0)
        Me.ComboList.MinimumSize = New System.Drawing.Size(150, 120)
        Me.ComboList.Name = "ComboList"
        Me.ComboList.SearchCaseSensitive = False
        Me.ComboList.SearchHeader = Nothing
        Me.ComboList.SearchWrap = True
        Me.ComboList.SelectedIndex = -1
        Me.ComboList.SelectedRow = Nothing
        Me.ComboList.Size = New System.Drawing.Size(250, 204)
        Me.ComboList.TabIndex = 0
        Me.ComboList.Text = "CcQuavitoList1"
        Me.ComboList.UseFooter = True
        Me.ComboList.UseHeader = True
        Me.ComboList.UseTitle = True
        Me.ComboList.WithMouseHover = True
        '
        'frmList2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(494, 366)
        Me.Controls.Add(Me.ComboList)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmList2"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "frmList2"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ComboList As Weltenor.Common.Gui.ccQuavitoList
End Class
