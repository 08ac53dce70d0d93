''' <summary>
''' The report viewer Principal declares (Principal.Ver); nothing opens it.
''' </summary>
Public Class VerInformes
    Inherits System.Windows.Forms.Form
End Class
