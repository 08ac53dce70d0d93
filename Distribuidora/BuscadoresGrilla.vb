''' <summary>
''' The search dialog behind MdBuscador.Buscar_Tabla: a grid over Principal.NombretablaBus with the
''' code, number and description columns Principal.CodigoBus, NumCodigoBus and DescripcionBus
''' (and any opCampo1-4), filtered by the typed text and by sentencia_where. A sentencia_where
''' ending in "=" (e.g. "CODEMPRESA = ") takes Principal.EmpCodigo. OK leaves the picked row in
''' ResultadoBusqueda.
''' </summary>
Public Class BuscadoresGrilla

    Public Titulo_Buscador As String = ""
    ''' <summary>
    ''' Appended after the description filter inside AND ( ... ), so OR conditions in it cannot
    ''' widen the text search.
    ''' </summary>
    Public sentencia_where As String = ""
    Public group_by As String = ""
    Public having As String = ""
    ''' <summary>
    ''' Each non-empty opCampo adds a CAMPO1 to CAMPO4 column, headed by the matching opCampoText
    ''' and copied into ResultadoBusqueda on OK.
    ''' </summary>
    Public opCampo1, opCampo2, opCampo3, opCampo4 As String
    Public opCampo1Text, opCampo2Text, opCampo3Text, opCampo4Text As String
    ''' <summary>
    ''' Seeds the search box before the first load.
    ''' </summary>
    Public PrimerasPalabras As String = ""
    Public ResultadoBusqueda As New parametros

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub BuscadoresGrilla_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Titulo_Buscador <> "" Then Me.Text = Titulo_Buscador
        txtBuscar.Text = PrimerasPalabras
        ' This explicit call covers an empty PrimerasPalabras, since assigning unchanged text
        ' fires no TextChanged.
        Cargar()
    End Sub

    Private Sub txtBuscar_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBuscar.TextChanged
        ' Every keystroke queries the database again on a new connection.
        Cargar()
    End Sub

    Private Sub Cargar()
        Dim ser As New BD.ABD
        Dim cnn As SqlClient.SqlConnection = ser.Abrir()
        Dim opCampos() As String = {opCampo1, opCampo2, opCampo3, opCampo4}
        Dim opTextos() As String = {opCampo1Text, opCampo2Text, opCampo3Text, opCampo4Text}
        Dim cmd As New SqlClient.SqlCommand("", cnn)
        ' NUMERO is the visible code, while CODIGO stays hidden in the grid as the row key.
        Dim sql As String = "SELECT " & CodigoBus & " AS CODIGO, " & NumCodigoBus & " AS NUMERO, " & DescripcionBus & " AS DESCRIPCION"
        For i As Integer = 0 To 3
            If opCampos(i) <> "" Then sql &= ", " & opCampos(i) & " AS CAMPO" & (i + 1)
        Next
        ' Both sides are upper-cased, so typing "ab" binds "%AB%" and matches any description
        ' containing it in any case.
        sql &= " FROM " & NombretablaBus & " WHERE UPPER(" & DescripcionBus & ") LIKE @BUSCAR"
        If sentencia_where.Trim <> "" Then
            sql &= " AND (" & sentencia_where
            If sentencia_where.Trim.EndsWith("=") Then
                sql &= " @CODEMPRESA"
                cmd.Parameters.AddWithValue("@CODEMPRESA", EmpCodigo)
            End If
            sql &= ")"
        End If
        If group_by <> "" Then sql &= " GROUP BY " & group_by
        If having <> "" Then sql &= " HAVING " & having
        ' Sorts by the third column, DESCRIPCION.
        sql &= " ORDER BY 3"

        cmd.CommandText = sql
        cmd.Parameters.AddWithValue("@BUSCAR", "%" & txtBuscar.Text.ToUpper & "%")
        Dim dt As New DataTable
        Dim da As New SqlClient.SqlDataAdapter(cmd)
        da.Fill(dt)
        ser.Cerrar(cnn)

        grilla.DataSource = dt
        grilla.Columns("CODIGO").Visible = False
        grilla.Columns("NUMERO").HeaderText = "Código"
        grilla.Columns("DESCRIPCION").HeaderText = "Descripción"
        For i As Integer = 0 To 3
            If opCampos(i) <> "" Then grilla.Columns("CAMPO" & (i + 1)).HeaderText = opTextos(i)
        Next
    End Sub

    Private Sub cmdAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click, grilla.DoubleClick
        ' With an empty grid, nothing is returned and the dialog stays open.
        If grilla.CurrentRow Is Nothing Then Exit Sub
        Dim fila As DataRowView = grilla.CurrentRow.DataBoundItem
        ResultadoBusqueda.CodigoBuscar = fila("CODIGO").ToString.Trim
        ' Val reads the leading digits, so a non-numeric code gives 0.
        ResultadoBusqueda.CodBuscar = Val(ResultadoBusqueda.CodigoBuscar)
        ResultadoBusqueda.NumeroBuscar = fila("NUMERO").ToString.Trim
        ResultadoBusqueda.DescripcionBuscar = fila("DESCRIPCION").ToString.Trim
        If opCampo1 <> "" Then ResultadoBusqueda.Campo1 = fila("CAMPO1").ToString.Trim
        If opCampo2 <> "" Then ResultadoBusqueda.Campo2 = fila("CAMPO2").ToString.Trim
        If opCampo3 <> "" Then ResultadoBusqueda.Campo3 = fila("CAMPO3").ToString.Trim
        If opCampo4 <> "" Then ResultadoBusqueda.Campo4 = fila("CAMPO4").ToString.Trim
        ' Assigning DialogResult closes the form when it is shown modally.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

End Class
