''' <summary>
''' A button whose right edge, while ShowSplit is set, is a split arrow that drops its
''' ContextMenuStrip down below it. A click anywhere else is a plain Click.
''' </summary>
Public Class SplitButton
    Inherits Button

    Private Const SplitWidth As Integer = 18
    Private _showSplit As Boolean

    Public Property ShowSplit As Boolean
        Get
            Return _showSplit
        End Get
        Set(value As Boolean)
            _showSplit = value
            Invalidate()
        End Set
    End Property

    Private Function InSplit(p As Point) As Boolean
        Return _showSplit AndAlso ClientRectangle.Contains(p) AndAlso p.X >= Width - SplitWidth
    End Function

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        If e.Button = MouseButtons.Left AndAlso InSplit(e.Location) AndAlso ContextMenuStrip IsNot Nothing Then
            ContextMenuStrip.Show(Me, New Point(0, Height))
        Else
            MyBase.OnMouseDown(e)
        End If
    End Sub

    Protected Overrides Sub OnClick(e As EventArgs)
        If Not InSplit(PointToClient(Cursor.Position)) Then MyBase.OnClick(e)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        If Not _showSplit Then Return
        Dim x = Width - SplitWidth, y = Height \ 2
        e.Graphics.DrawLine(SystemPens.ButtonShadow, x, 4, x, Height - 5)
        e.Graphics.FillPolygon(SystemBrushes.ControlText, {New Point(x + 5, y - 2), New Point(x + 13, y - 2), New Point(x + 9, y + 2)})
    End Sub
End Class
