Option Explicit On

'A flat button that draws its glyph (Image) over a frame:
'UnPressedImage normally, PressedImage while the mouse holds it down.
Public Class ButtonFlat
    Inherits Button

    Private UnPressed As Image

    Public Property PressedImage As Image

    Public Property UnPressedImage As Image
        Get
            Return UnPressed
        End Get
        Set(ByVal Value As Image)
            UnPressed = Value
            Me.BackgroundImage = Value
        End Set
    End Property
    '----------------------------------------------------------------------
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Left Then Me.BackgroundImage = PressedImage
        MyBase.OnMouseDown(e)
    End Sub
    '----------------------------------------------------------------------
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.BackgroundImage = UnPressed
        MyBase.OnMouseUp(e)
    End Sub
End Class
