''' <summary>
''' Connections to the management database (catalog MIVOLIX). The server is the IpMaquina
''' setting of ElriVo.xml, next to this library.
''' </summary>
Public Class ABD

    Protected Overridable ReadOnly Property Catalogo() As String
        Get
            Return "MIVOLIX"
        End Get
    End Property

    Private Function Cadena() As String
        Dim servidor As String = ""
        Dim xmlDoc As New XmlDocument
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(IO.Path.Combine(IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location), "ElriVo.xml"))
        For Each xmlNode As XmlNode In xmlDoc.Item("configuration").Item("Usuario")
            If xmlNode.Name = "add" AndAlso xmlNode.Attributes.GetNamedItem("key").Value = "IpMaquina" Then
                servidor = xmlNode.Attributes.GetNamedItem("value").Value
            End If
        Next
        Return "Data Source=" & servidor & ";Initial Catalog=" & Catalogo & ";User ID=elrivo;Password=elrivo;Encrypt=False"
    End Function

    ''' <summary>Opens the given connection; one already open stays as it is.</summary>
    Public Sub Abrir(ByRef conn As SqlConnection)
        If conn Is Nothing Then conn = New SqlConnection
        If conn.State = ConnectionState.Open Then Exit Sub
        conn.ConnectionString = Cadena()
        conn.Open()
    End Sub

    ''' <summary>A new open connection on each call.</summary>
    Public Function Abrir() As SqlConnection
        Dim conn As SqlConnection = Nothing
        Abrir(conn)
        Return conn
    End Function

    Public Sub Cerrar(ByVal conn As SqlConnection)
        If conn IsNot Nothing AndAlso conn.State <> ConnectionState.Closed Then conn.Close()
    End Sub

End Class

''' <summary>Connections to the exchange database (catalog IXSATOR_INTERCAMBIO).</summary>
Public Class ABD_AJ
    Inherits ABD

    Protected Overrides ReadOnly Property Catalogo() As String
        Get
            Return "IXSATOR_INTERCAMBIO"
        End Get
    End Property

End Class
