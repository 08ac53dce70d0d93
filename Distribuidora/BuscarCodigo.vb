''' <summary>
''' The search dialog the Usuario screen opens: the same grid as BuscadoresGrilla; the picked code
''' comes back in ResultadoBusqueda.CodBuscar.
''' </summary>
Public Class BuscarCodigo
    Inherits BuscadoresGrilla
End Class
