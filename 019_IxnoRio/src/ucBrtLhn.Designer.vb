Imports System.Windows.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucBrtLhn
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.QuavitoTab = New Weltenor.Common.Gui.ccQuavitoTabBar
        Me.SuspendLayout()
        '
        'QuavitoTab
        '
        Me.QuavitoTab.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.QuavitoTab.ItemWidth = 130
        Me.QuavitoTab.Location = New System.Drawing.Point(3, 3)
        Me.QuavitoTab.MaximumSize = New System.Drawing.Size(26000, 70)
        Me.QuavitoTab.MinimumSize = New System.Drawing.Size(130, 70)
        Me.QuavitoTab.Name = "QuavitoTab"
        Me.QuavitoTab.Size = New System.Drawing.Size(994, 70)
        Me.QuavitoTab.TabIndex = 0
        Me.QuavitoTab.Text = "CcQuavitoTabBar1"
        '
        'ucBrtLhn
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.QuavitoTab)
        Me.Name = "ucBrtLhn"
        Me.Size = New System.Drawing.Size(1000, 690)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents QuavitoTab As Weltenor.Common.Gui.ccQuavitoTabBar

    Private WithEvents BrtLhnErstlg As New ucChldBrtLErst

    Private WithEvents BrtLhnPrint As New ucChldBrtLPrn

    Private WithEvents BrtLhnEditNeu As New ucChldBL2erst

    Private WithEvents BrtLhnAusgEdt As New ucChldBrtAusgEdit

End Class
