Option Explicit On

'A progress bar that shows its Text centred over the bar, in ForeColor.
Public Class ProgressBarText
    Inherits ProgressBar

    ''' <summary>
    ''' UserPaint hands all drawing to OnPaint below. AllPaintingInWmPaint and OptimizedDoubleBuffer
    ''' skip the separate background erase and draw off-screen, so the bar and text are painted in
    ''' one pass without flicker.
    ''' </summary>
    Public Sub New()
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
    End Sub
    '----------------------------------------------------------------------
    Public Sub UpdateValueText(ByVal Value As Integer, ByVal Text As String)
        Me.Value = Value
        Me.Text = Text
        ' Invalidate queues one repaint, so the new fill width and the new text always appear
        ' together.
        Me.Invalidate()
    End Sub
    '----------------------------------------------------------------------
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim r As Rectangle = Me.ClientRectangle

        e.Graphics.FillRectangle(SystemBrushes.Control, r)
        ' The fill width is the fraction of the range reached. For example, Minimum 0, Maximum
        ' 200, Value 50 and a width of 120 gives 120 * 50 / 200 = 30 pixels. The "/" divides as a
        ' Double, and CInt then rounds to a whole pixel.
        e.Graphics.FillRectangle(SystemBrushes.GradientActiveCaption, r.X, r.Y, _
            CInt(r.Width * (Me.Value - Me.Minimum) / (Me.Maximum - Me.Minimum)), r.Height)
        ControlPaint.DrawBorder3D(e.Graphics, r, Border3DStyle.SunkenOuter)
        ' The text is drawn last so it stays readable on top of both the filled and the empty
        ' part.
        TextRenderer.DrawText(e.Graphics, Me.Text, Me.Font, r, Me.ForeColor, _
            TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
    End Sub
End Class
