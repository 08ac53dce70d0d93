''' <summary>
''' Lookups and helpers shared by the screens and libraries. Column expressions, table names and
''' where-fields come from the callers and go into the SQL as they are; the looked-up value and
''' the company go in as parameters. The where-field comes first on one line, so a caller's
''' where-field ending in "--" comments out the rest.
''' </summary>
Public Class Funcion

    Private ser As New BD.ABD
    Private serAJ As New BD.ABD_AJ

    ''' <summary>First value of the query on a connection of bd, or Nothing when there is none.</summary>
    Private Function Primero(ByVal bd As BD.ABD, ByVal sql As String, ByVal valor As Object, Optional ByVal empresa As Object = Nothing) As Object
        Dim cnn As SqlConnection = bd.Abrir()
        Try
            Dim cmd As New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@valor", If(valor, DBNull.Value))
            If empresa IsNot Nothing Then cmd.Parameters.AddWithValue("@empresa", empresa)
            Dim resultado As Object = cmd.ExecuteScalar()
            If IsDBNull(resultado) Then Return Nothing
            Return resultado
        Finally
            bd.Cerrar(cnn)
        End Try
    End Function

    Private Function Consulta(ByVal campo As String, ByVal tabla As String, ByVal campoWhere As String) As String
        Return "select " & campo & " from " & tabla & " where " & campoWhere & " = @valor and CODEMPRESA = @empresa"
    End Function

    ''' <summary>Highest campo of tabla plus 1 (1 for an empty table), on the caller's open connection.</summary>
    Public Function MaximoMas1(ByVal campo As String, ByVal tabla As String, ByVal cnn As SqlConnection) As Long
        Dim cmd As New SqlCommand("select isnull(max(" & campo & "),0)+1 from " & tabla, cnn)
        Return CLng(cmd.ExecuteScalar())
    End Function

    ''' <summary>The key campo of the row whose campoWhere is valor, or 0.</summary>
    Public Function Validar_Tabla(ByVal campo As String, ByVal tabla As String, ByVal campoWhere As String, ByVal valor As Object, ByVal empresa As Object) As Long
        Dim resultado As Object = Primero(ser, Consulta(campo, tabla, campoWhere), valor, empresa)
        If resultado Is Nothing Then Return 0
        Return CLng(resultado)
    End Function

    ''' <summary>campo of the row whose campoWhere is valor, as text without the padding of a char column, or "0".</summary>
    Public Function Descripcion_Tabla(ByVal campo As String, ByVal tabla As String, ByVal campoWhere As String, ByVal valor As Object, ByVal empresa As Object) As String
        Dim resultado As Object = Primero(ser, Consulta(campo, tabla, campoWhere), valor, empresa)
        If resultado Is Nothing Then Return "0"
        Return RTrim(CStr(resultado))
    End Function

    ''' <summary>
    ''' Descripcion_Tabla on IXSATOR_INTERCAMBIO. Its tables have no company column, so empresa
    ''' takes no part.
    ''' </summary>
    Public Function Descripcion_Tabla2(ByVal campo As String, ByVal tabla As String, ByVal campoWhere As String, ByVal valor As Object, ByVal empresa As Object) As String
        Dim resultado As Object = Primero(serAJ, "select " & campo & " from " & tabla & " where " & campoWhere & " = @valor", valor)
        If resultado Is Nothing Then Return "0"
        Return CStr(resultado)
    End Function

    ''' <summary>
    ''' Puts into etiqueta the campoDescripcion of the code typed in caja and returns "0"; a blank
    ''' box clears etiqueta. For a code that does not exist it clears etiqueta and returns the
    ''' message to show.
    ''' </summary>
    Public Function descripcion_rango(ByVal caja As TextBox, ByVal etiqueta As Label, ByVal campoNumero As String, ByVal tabla As String, ByVal campoDescripcion As String, ByVal empresa As Object) As String
        etiqueta.Text = ""
        If caja.Text.Trim = "" Then Return "0"
        Dim descripcion As Object = Primero(ser, Consulta(campoDescripcion, tabla, campoNumero), caja.Text.Trim, empresa)
        If descripcion Is Nothing Then Return "No existe el código ingresado."
        etiqueta.Text = CStr(descripcion)
        Return "0"
    End Function

    ''' <summary>The expression expr over the rows of tabla whose campo is valor, as text, or "0".</summary>
    Public Function DescripcionALVIREN_Tabla(ByVal expr As String, ByVal tabla As String, ByVal campo As String, ByVal valor As Object) As String
        Dim resultado As Object = Primero(ser, "select " & expr & " from " & tabla & " where " & campo & " = @valor", valor)
        If resultado Is Nothing Then Return "0"
        Return CStr(resultado)
    End Function

    Public Function DescripcionRAQUEL_Tabla(ByVal expr As String, ByVal tabla As String, ByVal campo As String, ByVal valor As Object) As String
        Return DescripcionALVIREN_Tabla(expr, tabla, campo, valor)
    End Function

    ''' <summary>campo as NUMCODIGO of the rows whose campoWhere is valor, in table "Table".</summary>
    Public Function DsRecorrerTabla(ByVal campo As String, ByVal tabla As String, ByVal campoWhere As String, ByVal valor As Object, ByVal empresa As Object) As DataSet
        Dim ds As New DataSet
        Dim cnn As SqlConnection = ser.Abrir()
        Try
            Dim cmd As New SqlCommand(Consulta(campo & " as NUMCODIGO", tabla, campoWhere), cnn)
            cmd.Parameters.AddWithValue("@valor", If(valor, DBNull.Value))
            cmd.Parameters.AddWithValue("@empresa", If(empresa, DBNull.Value))
            Dim da As New SqlDataAdapter(cmd)
            da.Fill(ds)
        Finally
            ser.Cerrar(cnn)
        End Try
        Return ds
    End Function

    ''' <summary>True when the company has the system numbered codigo.</summary>
    Public Function SistemasExiste(ByVal codigo As String, ByVal empresa As Long) As Boolean
        Return Validar_Tabla("CODSISTEMAS", "SISTEMAS", "NUMSISTEMAS", codigo, empresa) > 0
    End Function

    ''' <summary>Adds the system codigo / descripcion to the company, recorded as made by usuario now.</summary>
    Public Function InsertarSistemas(ByVal usuario As Long, ByVal empresa As Long, ByVal codigo As String, ByVal descripcion As String) As Boolean
        Dim cnn As SqlConnection = ser.Abrir()
        Try
            Dim cmd As New SqlCommand("INSERT INTO SISTEMAS(CODSISTEMAS, CODEMPRESA, NUMSISTEMAS, DESSISTEMAS, USUARIO, FECGRA) " & _
                "VALUES (@codigo, @empresa, @numero, @descripcion, @usuario, GETDATE())", cnn)
            cmd.Parameters.AddWithValue("@codigo", MaximoMas1("CODSISTEMAS", "SISTEMAS", cnn))
            cmd.Parameters.AddWithValue("@empresa", empresa)
            cmd.Parameters.AddWithValue("@numero", If(codigo, ""))
            cmd.Parameters.AddWithValue("@descripcion", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@usuario", usuario)
            Return cmd.ExecuteNonQuery() > 0
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>True when the module codigo exists.</summary>
    Public Function ModulosExiste(ByVal codigo As String, ByVal valor As String, ByVal texto As String) As Boolean
        Return Primero(ser, "select CODMODULO from MODULOS where CODMODULO = @valor", codigo) IsNot Nothing
    End Function

    ''' <summary>
    ''' The colour a CONFIGURACION.COLORn text names: "R,G,B", "Color [A=255, R=12, G=34, B=56]",
    ''' "Color [Red]", a colour name such as "Red", or the hex ARGB that Color.Name gives for an
    ''' unnamed colour ("ff0c2238"). "" or Nothing gives the empty colour (all components 0).
    ''' </summary>
    Private Function ColorDe(ByVal texto As String) As Color
        texto = Trim(texto)
        Dim numeros As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(texto, "\d+")
        If texto.Contains(",") AndAlso numeros.Count >= 3 Then
            Return Color.FromArgb(CInt(numeros(numeros.Count - 3).Value), CInt(numeros(numeros.Count - 2).Value), CInt(numeros(numeros.Count - 1).Value))
        End If
        If texto.StartsWith("Color [") Then texto = texto.Substring(7).TrimEnd("]"c)
        If System.Text.RegularExpressions.Regex.IsMatch(texto, "^[0-9a-fA-F]{8}$") Then Return Color.FromArgb(Convert.ToInt32(texto, 16))
        Return Color.FromName(texto)
    End Function

    Public Function ColorRed(ByVal texto As String) As Integer
        Return ColorDe(texto).R
    End Function

    Public Function ColorGreen(ByVal texto As String) As Integer
        Return ColorDe(texto).G
    End Function

    Public Function ColorBlue(ByVal texto As String) As Integer
        Return ColorDe(texto).B
    End Function

End Class
