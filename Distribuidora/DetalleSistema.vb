''' <summary>
''' Stores a system's code, name and location as three string properties, and each construction also
''' registers the new instance in a shared list.
''' </summary>
Public Class DetalleSistema
    Private vCodigo As String
    Private vNombre As String
    Private vUbicacion As String
    ''' <summary>
    ''' Holds weak references to constructed DetalleSistema instances; it is private, and entries
    ''' for collected instances are removed on construction.
    ''' </summary>
    Private Shared dm As ArrayList
    Public Sub New()
        If dm Is Nothing Then
            dm = New ArrayList
        End If
        ' Walks backwards so RemoveAt never shifts an index still to be visited; with three
        ' entries, removing index 2 leaves 0 and 1 in place.
        For i As Integer = dm.Count - 1 To 0 Step -1
            If Not CType(dm(i), WeakReference).IsAlive Then
                dm.RemoveAt(i)
            End If
        Next
        ' A weak reference does not keep this instance from being garbage collected.
        dm.Add(New WeakReference(Me))
    End Sub
    Public Property CodigoSistema() As String
        Get
            Return vCodigo
        End Get
        Set(ByVal Value As String)
            vCodigo = Value
        End Set
    End Property
    Public Property NombreSistema() As String
        Get
            Return vNombre
        End Get
        Set(ByVal Value As String)
            vNombre = Value
        End Set
    End Property
    Public Property Ubicacion() As String
        Get
            Return vUbicacion
        End Get
        Set(ByVal Value As String)
            vUbicacion = Value
        End Set
    End Property
End Class
