<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ccQuavitoList
    Inherits Control

    'Control overrides dispose to clean up the component list.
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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Private WithEvents QuavitoScrlBar As New ccQuavitoScrollbarV

    Private WithEvents txtNbr As New ccQuavitoTextBoxDec
    Private WithEvents txtDte As New ccQuavitoTextBoxDate
    Private WithEvents txtTme As New ccQuavitoTextBoxTime
    Private WithEvents txtTxt As New ccQuavitoTextBox
    Private DummyBox As New TextBox

End Class
