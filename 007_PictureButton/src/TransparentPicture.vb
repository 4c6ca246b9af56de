''' <summary>
''' A picture that lets whatever lies beneath it show through: it paints no background of its own,
''' only its Image, stretched over the control.
''' </summary>
Public Class TransparentPicture
    Inherits Control

    Private _image As Image

    Public Property Image() As Image
        Get
            Return _image
        End Get
        Set(ByVal value As Image)
            _image = value
            Invalidate()
        End Set
    End Property

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            cp.ExStyle = cp.ExStyle Or &H20 ' WS_EX_TRANSPARENT: the controls beneath are painted first
            Return cp
        End Get
    End Property

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        ' No background, so the picture beneath shows around the image.
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        If (_image IsNot Nothing) Then
            e.Graphics.DrawImage(_image, ClientRectangle)
        End If
        MyBase.OnPaint(e)
    End Sub

End Class
