''' <summary>
''' The row picked in a search dialog (BuscadoresGrilla, BuscarCodigo), as MdBuscador and Usuario
''' read it back.
''' </summary>
Public Class parametros
    Public CodBuscar As Long
    Public CodigoBuscar As String
    Public NumeroBuscar As String
    Public DescripcionBuscar As String
    Public Campo1 As String
    Public Campo2 As String
    Public Campo3 As String
    Public Campo4 As String
End Class
