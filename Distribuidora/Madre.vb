''' <summary>
''' Holds, in its resources (Madre.resx), the images frmMensaje takes for its skin; none are there,
''' so frmMensaje shows no images.
''' </summary>
Public Class Madre
    Inherits System.Windows.Forms.Form
End Class
