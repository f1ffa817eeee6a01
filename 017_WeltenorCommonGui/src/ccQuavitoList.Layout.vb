Partial Public Class ccQuavitoList

    ''' <summary>
    ''' Index of the first displayed row (the scroll position). Negative values show the list from
    ''' its first row; values past the end are held at the last row by the scrollbar.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property DisplayFromIndex() As Integer
        Get
            Return Me.QuavitoScrlBar.Value
        End Get
        Set(ByVal value As Integer)
            Me.RecalcSizes()
            If value < 0 Or Not Me.QuavitoScrlBar.Visible Then value = 0
            Me.QuavitoScrlBar.Value = value
        End Set
    End Property

    ''' <summary>
    ''' The scroll position under the name the trip sheet (019) reads it by, to restore it later
    ''' through DisplayFromIndex.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property DisplayStartIndex() As Integer
        Get
            Return Me.DisplayFromIndex
        End Get
    End Property

    ''' <summary>
    ''' Draws the list again at once after its cells were changed from outside (as QuavitoRefresh).
    ''' </summary>
    Public Sub RefreshList()
        Me.QuavitoRefresh()
    End Sub

    ''' <summary>
    ''' Number of rows in which an item of a check-box column is checked.
    ''' </summary>
    Public Function GetCheckedRowCount() As Integer
        Dim Cnt As Integer = 0
        For Each Row As QuavitoCcListRow In Me._Data
            For Each Itm As QuavitoCcListItem In Row
                If Itm.Column IsNot Nothing AndAlso Itm.Column.ColumnChecked AndAlso Itm.Checked Then
                    Cnt += 1
                    Exit For
                End If
            Next
        Next
        Return Cnt
    End Function

    ''' <summary>
    ''' Lays out the list from top to bottom: title, header line, data area, footer line. Title,
    ''' header and footer lines are as high as the tallest font plus 4 pixels (at least ItemHeight);
    ''' the data area takes the rest. The scrollbar is shown at the right of the data area only
    ''' when the displayed rows do not fit, and the columns get their Start from the left edge on.
    ''' </summary>
    Private Sub RecalcSizes()
        Try
            Dim LineHeight As Integer = Math.Max(Me.GetFontHeight() + 4, Me._ItemHeight)
            Dim Top As Integer = 0
            Dim Bottom As Integer = Me.ClientSize.Height

            If Me._UseTitle Then
                Me._RectTitle = New Rectangle(0, Top, Me.ClientSize.Width, LineHeight)
                Top += LineHeight
            Else
                Me._RectTitle = Rectangle.Empty
            End If
            If Me._UseHeaders Then
                Me._RectHeader = New Rectangle(0, Top, Me.ClientSize.Width, LineHeight)
                Top += LineHeight
            Else
                Me._RectHeader = Rectangle.Empty
            End If
            If Me._UseFooter Then
                Me._RectFooter = New Rectangle(0, Bottom - LineHeight, Me.ClientSize.Width, LineHeight)
                Bottom -= LineHeight
            Else
                Me._RectFooter = Rectangle.Empty
            End If

            Dim DataHeight As Integer = Math.Max(0, Bottom - Top)
            If Me._ItemHeight > 0 Then
                Me._ShownItemCount = DataHeight \ Me._ItemHeight
            Else
                Me._ShownItemCount = 0
            End If

            Dim DataWidth As Integer = Me.ClientSize.Width
            With Me.QuavitoScrlBar
                If Me._DisplData.Count > Me._ShownItemCount And DataHeight >= .MinimumSize.Height Then
                    .Min = 0
                    .Max = Me._DisplData.Count - 1
                    .ShownItems = Math.Max(1, Me._ShownItemCount)
                    .SetBounds(Me.ClientSize.Width - .Width, Top, .Width, DataHeight)
                    .Visible = True
                    DataWidth -= .Width
                Else
                    .Visible = False
                    If .Value <> 0 Then .Value = 0
                End If
            End With
            Me._RectData = New Rectangle(0, Top, Math.Max(0, DataWidth), DataHeight)

            Dim X As Integer = Me._RectData.X
            For Each Col As QuavitoCcListColumn In Me._Headers
                Col.Start = X
                X += Col.ColumnWidth
            Next
            X = Me._RectData.X
            For Each Col As QuavitoCcListColumn In Me._Footers
                Col.Start = X
                X += Col.ColumnWidth
            Next
        Catch ex As Exception
        End Try
    End Sub

End Class
