' Turns a ContentAlignment value into a new StringFormat with matching horizontal and vertical
' placement, so that text drawn with Graphics.DrawString can follow a control's alignment setting.
Option Explicit On
Option Strict On

Public Class QuavitoCciPblcDrawHlep

#Region "Private constants"

#End Region

#Region "Public interface for drawing"

    ''' <summary>
    ''' Each call returns a fresh StringFormat, which the caller owns and should dispose. Alignment
    ''' sets the horizontal position and LineAlignment the vertical one, where Near means left or
    ''' top and Far means right or bottom.
    ''' </summary>
    Public Function GetFormatClass(ByVal Format As ContentAlignment) As StringFormat
        Try
            Dim format_new As New StringFormat
            ' A value that matches none of the nine cases, such as a combined flag value, keeps
            ' the defaults Near and Near, which places text at the top left.
            Select Case Format
                Case ContentAlignment.BottomCenter
                    format_new.Alignment = StringAlignment.Center
                    format_new.LineAlignment = StringAlignment.Far
                Case ContentAlignment.BottomLeft
                    format_new.Alignment = StringAlignment.Near
                    format_new.LineAlignment = StringAlignment.Far
                Case ContentAlignment.BottomRight
                    format_new.Alignment = StringAlignment.Far
                    format_new.LineAlignment = StringAlignment.Far
                Case ContentAlignment.MiddleCenter
                    format_new.Alignment = StringAlignment.Center
                    format_new.LineAlignment = StringAlignment.Center
                Case ContentAlignment.MiddleLeft
                    format_new.Alignment = StringAlignment.Near
                    format_new.LineAlignment = StringAlignment.Center
                Case ContentAlignment.MiddleRight
                    format_new.Alignment = StringAlignment.Far
                    format_new.LineAlignment = StringAlignment.Center
                Case ContentAlignment.TopCenter
                    format_new.Alignment = StringAlignment.Center
                    format_new.LineAlignment = StringAlignment.Near
                Case ContentAlignment.TopLeft
                    format_new.Alignment = StringAlignment.Near
                    format_new.LineAlignment = StringAlignment.Near
                Case ContentAlignment.TopRight
                    format_new.Alignment = StringAlignment.Far
                    format_new.LineAlignment = StringAlignment.Near
            End Select
            Return format_new
        Catch ex As Exception
            ' If building the format throws, the caller still gets a usable default format.
            Return New StringFormat
        End Try
    End Function

#End Region

End Class
