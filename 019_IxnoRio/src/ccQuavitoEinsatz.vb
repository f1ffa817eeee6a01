' Paints a time grid on the control. OnPaint draws the hour labels into the row rectangles, then a
' white display area with light-gray lines, then the header texts. All three draw methods read the
' shared rectangle arrays, the header texts and _DrwHlp, which must be filled before painting. A
' missing entry raises an exception that is caught and written to Trace, which ends that method's
' drawing.
Option Strict Off
Option Explicit On 

Imports System.Windows.Forms
Imports Weltenor.Common.Gui
Public Class ccQuavitoEinsatz
    Private Const cCLMWIDTH As Integer = 40

    Private _RowHeight As Integer
    Private _HdrTxt() As String
    ''' <summary>
    ''' DrawHdr reads entries 0 to 7, and DrawGrid uses entries 1 to 7 as the gridded columns.
    ''' </summary>
    Private _RctHdr() As Rectangle
    ''' <summary>
    ''' Needs 25 entries, 0 to 24, one for each hour label.
    ''' </summary>
    Private _RctRow() As Rectangle
    Private _RctDispl As Rectangle

    Private _DrwHlp As QuavitoCciPblcDrawHlep

    Public Sub New()
        MyBase.New()

        ' Der Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        ' DrawGrid fills _RctDispl white after the hour labels are drawn, so any label inside that
        ' area is painted over.
        Call DrawTimes(e.Graphics)
        Call DrawGrid(e.Graphics)
        Call DrawHdr(e.Graphics)

    End Sub
    Private Sub DrawTimes(ByVal Grf As Graphics)
        ' A Nothing argument makes the method create its own Graphics and dispose it in Finally. A
        ' passed-in Graphics belongs to the caller and is left open.
        Dim Disposable As Boolean = Grf Is Nothing
        Try
            If (Disposable) Then Grf = Me.CreateGraphics
            Dim TxtTmeTxt As String = String.Empty
            Dim StrFrmt As Drawing.StringFormat
            ' 0 To 24 gives 25 labels, from "00:00" to "24:00".
            For i As Integer = 0 To 24
                TxtTmeTxt = i.ToString("00") & ":00"
                StrFrmt = _DrwHlp.GetFormatClass(ContentAlignment.MiddleLeft)
                Grf.DrawString(TxtTmeTxt, Font, Brushes.Black, _RctRow(i), StrFrmt)
            Next
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
        Finally
            If (Disposable) Then Grf.Dispose()
        End Try

    End Sub
    Private Sub DrawHdr(ByVal Grf As Graphics)
        Dim Disposable As Boolean = Grf Is Nothing
        Try
            If (Disposable) Then Grf = Me.CreateGraphics
            Dim StrFrmt As Drawing.StringFormat
            For i As Integer = 0 To 7
                StrFrmt = _DrwHlp.GetFormatClass(ContentAlignment.MiddleCenter)
                Grf.DrawString(_HdrTxt(i), Font, Brushes.Black, _RctHdr(i), StrFrmt)
            Next
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
        Finally
            If (Disposable) Then Grf.Dispose()
        End Try

    End Sub

    Private Sub DrawGrid(ByVal Grf As Graphics)
        Dim Disposable As Boolean = Grf Is Nothing
        Try
            If (Disposable) Then Grf = Me.CreateGraphics
            Grf.FillRectangle(Brushes.White, _RctDispl)
            Using LnePen As New Pen(Color.LightGray, 1)
                For i As Integer = 1 To 6
                    ' Six vertical separators at the right edges of header columns 1 to 6 split
                    ' columns 1 to 7, and each runs down to the bottom of row 24.
                    Grf.DrawLine(LnePen, _RctHdr(i).Right, _RctHdr(i).Bottom, _RctHdr(i).Right, _RctRow(24).Bottom)
                Next
                ' Horizontal lines sit under rows 0 to 23, so the bottom of row 24 gets none.
                For i As Integer = 0 To 23
                    Grf.DrawLine(LnePen, _RctHdr(1).Left, _RctRow(i).Bottom, _RctHdr(7).Right, _RctRow(i).Bottom)
                Next
            End Using
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
        Finally
            If (Disposable) Then Grf.Dispose()
        End Try
    End Sub
End Class
