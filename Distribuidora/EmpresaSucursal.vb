Imports SentImport.Importar
Imports SentExportar.Exportar
Imports SentVentas.Ventas
Imports System.Data.OleDb

Public Class EmpresaSucursal
    Dim objExportar As New SentExportar.Exportar
    Dim objVentas As New SentVentas.Ventas

    Dim CargarDatos As Boolean = True

    Dim dtCodigo, dtDescripcion As DataTable

    Dim AA, MM, DD, HH, MIN, FECHA, condiciones As String
    Dim cantidad_registros As Integer

    Dim Linea, EstadoDetalle As Integer

    'VARIABLES DE COLORES
    Dim Color1, Color2 As String
    Dim temp01, temp02, temp03, temp04, temp05, temp06, temp07, temp08, temp09, temp10, temp11, temp12, temp13, temp14, temp15, temp16 As String
    Dim AUX As String
    '--------------------------------------------------
    '**************************************************
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Me.Refresh()

        Color1 = "Ivory"
        Color2 = "DarkSeaGreen"

    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim brush As Drawing.Brush

        Try

            ' A minimised window has an empty client rectangle, for which LinearGradientBrush
            ' throws; the empty Catch keeps painting from failing, and Finally disposes the brush
            ' only when it was created.
            brush = New Drawing2D.LinearGradientBrush(Me.ClientRectangle, Color.Ivory, Color.DarkSeaGreen, Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(brush, Me.ClientRectangle)

        Catch
        Finally

            If Not (brush Is Nothing) Then
                brush.Dispose()
            End If

        End Try
    End Sub

    Private Sub EmpresaSucursal_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Repaints the whole form so the diagonal gradient is redrawn for the new size.
        Me.Refresh()
    End Sub
    Private Sub Configuraciones()
        Dim EnsambladoActual As Reflection.Assembly
        Dim RutaXml As System.IO.FileInfo


        'Ruta del ensamblado actual
        Dim RutaEnsamblado As String


        'Ruta del fichero de configuración XML en tiempo de ejecución
        Dim RutaFicheroXmlCompilado As String

        EnsambladoActual = System.Reflection.Assembly.GetExecutingAssembly()
        'Ruta completa del ensamblado actual
        RutaEnsamblado = EnsambladoActual.Location
        'Ruta del fichero de configuración XML
        RutaFicheroXmlCompilado = RutaEnsamblado
        'Obtenemos la ruta completa del fichero de configuración XML
        RutaFicheroXmlCompilado = System.IO.Path.GetDirectoryName(RutaEnsamblado)

        'Acudiendo al objeto FileInfo
        'Obtenemos las propiedades del fichero XML

        RutaXml = New System.IO.FileInfo(RutaFicheroXmlCompilado + "\ElriVo.xml")
        'Entramos dentro del elemento add
        'a través del objeto XmlDocument de la siguiente forma
        'Cargamos el documento
        Dim XmlDoc As New System.Xml.XmlDocument()
        XmlDoc.Load(RutaXml.FullName)
        ' Reads the window state saved under configuration/Usuario in ElriVo.xml next to the
        ' assembly, keyed by the form's Name; "1" maximises, any other value restores normal, and
        ' no entry leaves the designer state.
        For Each item As System.Xml.XmlNode In XmlDoc("configuration")("Usuario")
            If item.Name = "add" Then
                If item.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If item.Attributes.GetNamedItem("value").Value = "1" Then
                        WindowState = FormWindowState.Maximized
                    Else
                        WindowState = FormWindowState.Normal
                    End If
                End If
            End If
        Next
    End Sub
    Private Sub EmpresaSucursal_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim EnsambladoActual As Reflection.Assembly
        Dim RutaXml As System.IO.FileInfo

        'Ruta del ensamblado actual
        Dim RutaEnsamblado As String
        'Ruta del fichero de configuración XML en tiempo de ejecución
        Dim RutaFicheroXmlCompilado As String

        Dim itemroot As System.Xml.XmlNode
        EnsambladoActual = System.Reflection.Assembly.GetExecutingAssembly()
        'Ruta completa del ensamblado actual
        RutaEnsamblado = EnsambladoActual.Location
        'Ruta del fichero de configuración XML
        RutaFicheroXmlCompilado = RutaEnsamblado
        'Obtenemos la ruta completa del fichero de configuración XML
        RutaFicheroXmlCompilado = System.IO.Path.GetDirectoryName(RutaEnsamblado)
        'Obtenemos la ruta completa del fichero de configuración XML
        'Acudiendo al objeto FileInfo
        'Obtenemos las propiedades del fichero XML

        RutaXml = New System.IO.FileInfo(RutaFicheroXmlCompilado + "\ElriVo.xml")
        'Entramos dentro del elemento add
        'a través del objeto XmlDocument de la siguiente forma
        'Cargamos el documento
        Dim XmlDoc As New System.Xml.XmlDocument()
        XmlDoc.Load(RutaXml.FullName)
        Dim Encontrado As Boolean = False
        For Each item As System.Xml.XmlNode In XmlDoc("configuration")("Usuario")

            If item.Name = "add" Then
                If item.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    Encontrado = True
                    If WindowState = FormWindowState.Maximized Then
                        item.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        item.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
            End If
            itemroot = item
        Next
        ' With no entry for this form, the last child under Usuario is cloned as a template, so at
        ' least one node with key and value attributes must exist there; the new entry always
        ' starts as "0" whatever the current state.
        If Encontrado = False Then
            'Podríamos hacer también una copia y borrar el último
            Dim ItemX As System.Xml.XmlNode
            ItemX = itemroot.Clone()
            ItemX.Attributes.GetNamedItem("key").Value = Me.Name.ToString
            ItemX.Attributes.GetNamedItem("value").Value = "0"
            XmlDoc("configuration")("Usuario").InsertAfter(ItemX, itemroot)
        End If
        XmlDoc.Save(RutaXml.FullName)

    End Sub

    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim keyascii As Short = CShort(Asc(e.KeyChar))
        ' Escape (27) closes the form, which runs FormClosing and saves the list.
        If keyascii = 27 Then Me.Close()
    End Sub

    Private Sub Limpiar()
        ' Tag 0 marks "no branch resolved", which AgregarDetalle checks.
        TextBox1.Tag = 0
        TextBox1.Text = ""
        TextBox2.Text = ""
        Label3.Text = ""
        EstadoDetalle = 0
        Linea = 0
        ' Both tables are created in Texto, which must run first.
        dtCodigo.Rows.Clear()
        dtDescripcion.Rows.Clear()
        TextBox1.Focus()
    End Sub
    Private Sub Texto()
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")
        MakeTable()

        Label1.Text = "Sucursal"
        Label2.Text = "Código AJ"
        Label4.Text = "Listado de Sucursales a exportar"
        Label5.Text = "Sucursal - Código Empresa AJ"
        Button1.Text = "Agregar"
        Button2.Text = "Eliminar"
        Button3.Text = "Cancelar"

        Tool1.SetToolTip(Button1, "Agregar la Sucursal cargada")
        Tool1.SetToolTip(Button2, "Eliminar la Sucursal seleccionada")
        Tool1.SetToolTip(Button3, "Cancelar carga")
        AddHandler KeyPress, AddressOf Salir
    End Sub
    ''' <summary>
    ''' The list is written to CodigoAJ.xml on every close, including a close by Escape.
    ''' </summary>
    Private Sub EmpresaSucursal_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'Eliminamos todo el fichero XML
        GuardarTodo()
    End Sub

    Private Sub EmpresaSucursal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Order matters: Texto creates the tables that Limpiar and Cargar_Sucursal use, and
        ' Configuraciones applies the saved window state last.
        Texto()
        Limpiar()
        Cargar_Sucursal()
        Principal.AsignarEventos(Me)
        Configuraciones()

    End Sub
    Private Sub Cargar_Sucursal()
        dtCodigo.Rows.Clear()
        dtCodigo = objExportar.Dt_Recorrer_Sucursal(Principal.EmpCodigo)
        If dtCodigo.Rows.Count > 0 Then
            For a As Integer = 0 To dtCodigo.Rows.Count - 1
                Dim Codigo As String
                Codigo = dtCodigo.Rows(a).Item("NUMSUCURSAL")
                Dim EnsambladoActual As Reflection.Assembly
                Dim RutaXml As System.IO.FileInfo

                'Ruta del ensamblado actual
                Dim RutaEnsamblado As String


                'Ruta del fichero de configuración XML en tiempo de ejecución
                Dim RutaFicheroXmlCompilado As String

                EnsambladoActual = System.Reflection.Assembly.GetExecutingAssembly()
                'Ruta completa del ensamblado actual
                RutaEnsamblado = EnsambladoActual.Location
                'Ruta del fichero de configuración XML
                RutaFicheroXmlCompilado = RutaEnsamblado
                'Obtenemos la ruta completa del fichero de configuración XML
                RutaFicheroXmlCompilado = System.IO.Path.GetDirectoryName(RutaEnsamblado)
                'Obtenemos la ruta completa del fichero de configuración XML
                'Acudiendo al objeto FileInfo
                'Obtenemos las propiedades del fichero XML

                RutaXml = New System.IO.FileInfo(RutaFicheroXmlCompilado + "\CodigoAJ.xml")
                'Entramos dentro del elemento add
                'a través del objeto XmlDocument de la siguiente forma
                'Cargamos el documento
                Dim XmlDoc As New System.Xml.XmlDocument()
                ' The file is reloaded for every branch row; a missing CodigoAJ.xml throws here,
                ' outside the inner Try.
                XmlDoc.Load(RutaXml.FullName)
                For Each item As System.Xml.XmlNode In XmlDoc("codigos")
                    If item.Name = "add" Then
                        ' Only branches of the current company that also have a
                        ' "SUCURSAL-<number>" entry in CodigoAJ.xml are listed; entries for other
                        ' numbers are ignored.
                        If item.Attributes.GetNamedItem("key").Value = "SUCURSAL-" + Codigo.Trim Then
                            Try
                                ' Each stored entry goes through the same checks as a manual add,
                                ' so an entry with an empty or zero code is refused with a message
                                ' instead of loaded.
                                AgregarDetalleNuevo()
                                TextBox1.Text = Codigo
                                TextBox1.Tag = dtCodigo.Rows(a).Item("CODSUCURSAL")
                                TextBox2.Text = item.Attributes.GetNamedItem("value").Value
                                Label3.Text = Principal.funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", TextBox1.Tag, Principal.EmpCodigo)

                                AgregarDetalle()
                            Catch ex As Exception
                                MsgBox(ex.Message)
                            End Try
                        End If
                    End If
                Next
            Next a
        End If
        dtCodigo.Dispose()
    End Sub
    Private Sub MakeTable()
        ' The table name must stay "dtDescripcion", because the grid style in MakeStyle maps to
        ' that name; under any other name the grid ignores the style and shows every column.
        dtDescripcion = New DataTable("dtDescripcion")

        dtDescripcion.Clear()
        'columna linea
        Dim col6 As New DataColumn("LIN", GetType(Long))
        'columna clave de la sucursal
        Dim col5 As New DataColumn("CODSUCURSAL", GetType(String))
        'columna numero de la sucursal
        Dim col1 As New DataColumn("NUMSUCURSAL", GetType(String))
        'columna descripcion de la sucursal
        Dim col2 As New DataColumn("DESSUCURSAL", GetType(String))
        'columna código de empresa AJ
        Dim col3 As New DataColumn("CODIGOAJ", GetType(String))

        ' LIN holds the 1-based position of the row, and Linea indexes Rows(Linea - 1) from it;
        ' rows are only appended or rebuilt from the file, so LIN always equals position + 1.
        dtDescripcion.Columns.Add(col6)
        dtDescripcion.Columns.Add(col5)
        dtDescripcion.Columns.Add(col1)
        dtDescripcion.Columns.Add(col2)
        dtDescripcion.Columns.Add(col3)

    End Sub
    ''' <summary>
    ''' The grid shows LIN, branch number, description and AJ code; CODSUCURSAL stays in the table
    ''' but has no column style, so it is hidden.
    ''' </summary>
    Private Sub MakeStyle()
        '''''''' creando el datagrid

        Dim ts As New DataGridTableStyle
        ' Must equal the table name set in MakeTable, or this style is not applied.
        ts.MappingName = "dtDescripcion"

        '' Establecemos y validamos algunas propiedades de nuestro grid
        ts.AlternatingBackColor = Color.LightGray
        ts.AllowSorting = False
        ts.ReadOnly = True

        '' Cargamos nuestras columnas
        Dim Col0 As New DataGridTextBoxColumn
        ' LIN has to stay the first grid column, since the mouse handler reads the row number from
        ' column 0.
        Col0.MappingName = "LIN"
        Col0.HeaderText = "Nº"
        Col0.Width = 50
        ts.GridColumnStyles.Add(Col0)

        Dim col1 As New DataGridTextBoxColumn
        col1.MappingName = "NUMSUCURSAL"
        col1.HeaderText = "Sucursal"
        col1.Width = 70
        ts.GridColumnStyles.Add(col1)

        col1 = New DataGridTextBoxColumn
        col1.MappingName = "DESSUCURSAL"
        col1.HeaderText = "Descripción"
        col1.Width = 150
        ts.GridColumnStyles.Add(col1)

        col1 = New DataGridTextBoxColumn
        col1.MappingName = "CODIGOAJ"
        col1.HeaderText = "Código"
        col1.Width = 50
        ts.GridColumnStyles.Add(col1)

        '' Agrega el estilo del datagrid del formulario
        ts.SelectionBackColor = Color.PaleGreen
        dgSucursalEmpresa.ReadOnly = True
        dgSucursalEmpresa.TableStyles.Clear()
        dgSucursalEmpresa.TableStyles.Add(ts)

    End Sub
    Private Sub MakeDataSet()

        'Se ejecutara cuando se produzca la edicion de una linea ya existente
        If EstadoDetalle = 2 Then
            ' EstadoDetalle 2 means edit: row Linea - 1 is overwritten in place, its LIN is kept,
            ' and the edit state is reset.
            dtDescripcion.Rows(Linea - 1).Item("CODSUCURSAL") = TextBox1.Tag
            dtDescripcion.Rows(Linea - 1).Item("NUMSUCURSAL") = TextBox1.Text
            dtDescripcion.Rows(Linea - 1).Item("DESSUCURSAL") = Label3.Text
            dtDescripcion.Rows(Linea - 1).Item("CODIGOAJ") = TextBox2.Text

            Linea = 0
            EstadoDetalle = 0
        Else
            Dim fila As Integer
            ' New rows get LIN = current count + 1; with 3 rows the new one gets 4 and lands at
            ' index 3.
            fila = (dtDescripcion.Rows.Count) + 1
            Dim row As DataRow = dtDescripcion.NewRow
            row.Item("LIN") = fila
            dtDescripcion.Rows.Add(row)
            dtDescripcion.Rows(fila - 1).Item("CODSUCURSAL") = TextBox1.Tag
            dtDescripcion.Rows(fila - 1).Item("NUMSUCURSAL") = TextBox1.Text
            dtDescripcion.Rows(fila - 1).Item("DESSUCURSAL") = Label3.Text
            dtDescripcion.Rows(fila - 1).Item("CODIGOAJ") = TextBox2.Text

        End If

    End Sub
    Private Sub AgregarDetalle()

        'VERIFICAMOS QUE EL CAMPO NUMERO DE SUCURSAL NO ESTE SIN DATOS
        If TextBox1.Text.Trim.Length = 0 Then
            Principal.Mensaje("No ha ingresado la Sucursal")
            TextBox1.Focus()
            Exit Sub
        End If

        'VERIFICAMOS QUE EL CAMPO NUMERO DE SUCURSAL NO ESTE SIN DATOS
        If TextBox1.Tag = 0 Then
            Principal.Mensaje("No ha ingresado la Sucursal correctamente")
            TextBox1.Focus()
            Exit Sub
        End If

        'VERIFICAMOS QUE EL CAMPO Descripcion Sucursal NO ESTE SIN DATOS
        If Label3.Text.Trim.Length = 0 Then
            Principal.Mensaje("No ha ingresado la Sucursal correctamente")
            TextBox1.Focus()
            Exit Sub
        End If

        'verificamos que el campo código AJ no este vacio
        If TextBox2.Text.Trim.Length = 0 Then
            Principal.Mensaje("No ha ingresado el Código de Empresa AJ")
            TextBox2.Focus()
            Exit Sub
        End If
        ' Val reads the leading number, so "0" or "000" is rejected here as well as in
        ' TextBox2_Validated.
        If Val(TextBox2.Text) <= 0 Then
            Principal.Mensaje("No ha ingresado un código válido")
            TextBox2.Text = ""
            TextBox2.Focus()
            Exit Sub
        End If
        ' Validation failures above return before this Try and keep the user's input; from here on
        ' Finally always rebinds the grid, selects the last row and clears the inputs, even if
        ' adding fails.
        Try
            ' Outside edit mode, entering a branch already in the list switches to editing that
            ' row, so each branch number appears once; if several rows match, the last one wins.
            If dtDescripcion.Rows.Count > 0 And EstadoDetalle = 0 Then

                For a As Integer = 0 To dtDescripcion.Rows.Count - 1
                    If dtDescripcion.Rows(a).Item("NUMSUCURSAL") = TextBox1.Text.Trim Then
                        Linea = a + 1
                        EstadoDetalle = 2
                    End If
                Next a

            End If

            MakeDataSet()
            MakeStyle()


        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' An empty table unbinds the grid and drops its style.
            If dtDescripcion.Rows.Count <> 0 Then

                dgSucursalEmpresa.DataSource = dtDescripcion
                Dim row As Integer = dtDescripcion.Rows.Count - 1
                Dim currentCell As New DataGridCell(row, 0)
                dgSucursalEmpresa.CurrentCell = currentCell

            Else

                dgSucursalEmpresa.TableStyles.Clear()
                dgSucursalEmpresa.DataSource = Nothing

            End If

            AgregarDetalleNuevo()

        End Try
    End Sub
    Private Sub AgregarDetalleNuevo()
        TextBox1.Text = ""
        TextBox1.Tag = 0
        TextBox2.Text = ""
        Label3.Text = ""

        TextBox1.Focus()
    End Sub
    Private Sub dgSucursalEmpresa_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgSucursalEmpresa.MouseUp
        Try
            ' The row number comes from the LIN cell, not the grid row index, and feeds Linea for
            ' editing and deleting; any error here is ignored and the inputs stay as they were.
            Dim dg As DataGrid = CType(sender, DataGrid)

            '' Efectua el test para comprobar en qué posición el usuario
            '' ha hecho click con el ratón
            Dim ht As DataGrid.HitTestInfo = dg.HitTest(e.X, e.Y)

            '' Obtiene el número de línea correspondiente al DataGrid original
            Linea = dgSucursalEmpresa.Item(ht.Row, 0)

            '' Selecciona la fila
            dgSucursalEmpresa.Select(ht.Row)
            CargarLinea()

        Catch
        Finally

        End Try
    End Sub
    Public Sub CargarLinea()
        TextBox1.Tag = dtDescripcion.Rows(Linea - 1).Item("CODSUCURSAL")
        TextBox1.Text = dtDescripcion.Rows(Linea - 1).Item("NUMSUCURSAL")
        Label3.Text = dtDescripcion.Rows(Linea - 1).Item("DESSUCURSAL")
        TextBox2.Text = dtDescripcion.Rows(Linea - 1).Item("CODIGOAJ")
        TextBox1.Focus()
        ' Edit mode: the next Agregar overwrites row Linea - 1 instead of appending.
        EstadoDetalle = 2
    End Sub

    Private Sub TextBox1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox2.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox2.Focus()
                e.Handled = True
        End Select
    End Sub
    Private Sub TextBox2_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox1.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox1.Focus()
                e.Handled = True

        End Select
    End Sub
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim keyascii As Long = CLng(Asc(e.KeyChar))
        ' Characters missing from Principal.StringCadena become 0 and are discarded, so Enter (13)
        ' and "*" (42) only act if that string contains them.
        If InStr(Principal.StringCadena, Chr(keyascii)) = 0 Then keyascii = 0
        Select Case keyascii
            Case 13
                TextBox2.Focus()
            Case 42
                ' "*" opens the branch lookup; a key of 0 means nothing was picked and the fields
                ' keep their values.
                MdBuscador.Buscar_Tabla("SUCURSAL", "DESSUCURSAL", "CODSUCURSAL", "NUMSUCURSAL", "Buscar Sucursal", "CODSUCURSALPERTENECE is null and CODEMPRESA = ", "", "", "", "", "", "", "", "", "", "", "")
                If MdBuscador.Campo_clave_tablas <> 0 Then
                    TextBox1.Tag = MdBuscador.Campo_clave_tablas
                    TextBox1.Text = MdBuscador.Campo_numero_tablas
                    Label3.Text = MdBuscador.Campo_descripcion_tablas
                End If
                e.Handled = True
            Case 0
                e.Handled = True
        End Select
    End Sub
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim keyascii As Long = CLng(Asc(e.KeyChar))
        ' Only digits and Enter get through; Enter moves on to the Agregar button.
        If InStr("0123456789" + vbCr, Chr(keyascii)) = 0 Then keyascii = 0
        Select Case keyascii
            Case 13
                Button1.Focus()
                e.Handled = True
            Case 0
                e.Handled = True
        End Select
    End Sub
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        If TextBox1.Text.Trim.Length > 0 Then
            ' Quotes in the typed number are doubled before going into the filter text; a result
            ' of 0 means no matching branch.
            TextBox1.Tag = Principal.funcion.Validar_Tabla("CODSUCURSAL", "SUCURSAL", "NUMSUCURSAL = '" & TextBox1.Text.Trim.Replace("'", "''") & "' and CODSUCURSALPERTENECE is null --", "", "")
            If TextBox1.Tag = 0 Then
                Principal.Mensaje("No existe el código ingresado.")
                TextBox1.Text = ""
                Label3.Text = ""
                TextBox1.Focus()
                Exit Sub
            Else
                ' The typed text is replaced by the stored branch number, so the list and the file
                ' use the database spelling.
                TextBox1.Text = Principal.funcion.Descripcion_Tabla("NUMSUCURSAL", "SUCURSAL", "CODSUCURSAL", TextBox1.Tag, Principal.EmpCodigo)
                Label3.Text = Principal.funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", TextBox1.Tag, Principal.EmpCodigo)
            End If
        Else
            TextBox1.Text = ""
            TextBox1.Tag = 0
            Label3.Text = ""
        End If
    End Sub
    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        If TextBox2.Text.Trim.Length > 0 Then
            ' Val makes "0" or "00" non-positive, and those are cleared.
            If Val(TextBox2.Text.Trim) > 0 Then
            Else
                Principal.Mensaje("No es un válido el código ingresado para Código de Empresa.")
                TextBox2.Text = ""
            End If
        Else
        End If
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        AgregarDetalle()
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        EliminarLinea()
    End Sub
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Clears the input fields and the edit state; rows already in the list stay as they are.
        AgregarDetalleNuevo()
        EstadoDetalle = 0
        Linea = 0
    End Sub

    Private Sub GuardarTodo()
        ' With no rows the file is left as it is; deletions reach the file through EliminarLinea
        ' instead.
        If dtDescripcion.Rows.Count > 0 Then

            Dim EnsambladoActual As Reflection.Assembly
            Dim RutaXml As System.IO.FileInfo

            'Ruta del ensamblado actual
            Dim RutaEnsamblado As String
            'Ruta del fichero de configuración XML en tiempo de ejecución
            Dim RutaFicheroXmlCompilado As String


            EnsambladoActual = System.Reflection.Assembly.GetExecutingAssembly()
            'Ruta completa del ensamblado actual
            RutaEnsamblado = EnsambladoActual.Location
            'Ruta del fichero de configuración XML
            RutaFicheroXmlCompilado = RutaEnsamblado
            'Obtenemos la ruta completa del fichero de configuración XML
            RutaFicheroXmlCompilado = System.IO.Path.GetDirectoryName(RutaEnsamblado)

            RutaXml = New System.IO.FileInfo(RutaFicheroXmlCompilado + "\CodigoAJ.xml")

            Dim XmlDoc As New System.Xml.XmlDocument()

            XmlDoc.Load(RutaXml.FullName)
            ' RemoveAll empties the codigos element, and the save right after writes the empty
            ' list; if a later row fails, the file keeps only the rows saved before it.
            XmlDoc("codigos").RemoveAll()
            XmlDoc.Save(RutaXml.FullName)
            Dim xmlElemento As System.Xml.XmlElement
            Dim xmlAtributo As System.Xml.XmlAttribute
            For a As Integer = 0 To dtDescripcion.Rows.Count - 1
                Dim NodoRaiz As System.Xml.XmlNode
                ' The root element of CodigoAJ.xml is codigos, which is how Cargar_Sucursal reads
                ' it, so new entries go into the list just emptied.
                NodoRaiz = XmlDoc.DocumentElement
                'Creamos un nuevo elemento y concretamente el elemento add
                xmlElemento = XmlDoc.CreateElement("add")
                'Creamos un nuevo atributo
                xmlAtributo = XmlDoc.CreateAttribute("key")

                'Al nuevo atributo le damos el valor
                xmlAtributo.Value = "SUCURSAL-" + dtDescripcion.Rows(a).Item("NUMSUCURSAL")
                'Al atributo del elemento le asignamos el valor del
                'nuevo atributo creado
                xmlElemento.SetAttributeNode(xmlAtributo)
                'Creamos un nuevo atributo
                xmlAtributo = XmlDoc.CreateAttribute("value")

                'Al nuevo atributo le damos el valor
                xmlAtributo.Value = dtDescripcion.Rows(a).Item("CODIGOAJ")

                'Al atributo del elemento le asignamos el valor del
                'nuevo atributo creado
                xmlElemento.SetAttributeNode(xmlAtributo)

                'Añadimos el elemento con el nuevo atributo


                NodoRaiz.AppendChild(xmlElemento)

                'Guardamos el documento con el nuevo nodo
                XmlDoc.Save(RutaXml.FullName)


            Next

        End If
    End Sub
    Private Sub EliminarLinea()

        ' With no row picked in the grid (Linea 0) nothing is deleted.
        If Linea <> 0 Then


            Try
                ' The current list is written to the file first, so the rebuild below keeps it.
                GuardarTodo()
                Dim EnsambladoActual As Reflection.Assembly
                Dim RutaXml As System.IO.FileInfo

                'Ruta del ensamblado actual
                Dim RutaEnsamblado As String


                'Ruta del fichero de configuración XML en tiempo de ejecución
                Dim RutaFicheroXmlCompilado As String

                EnsambladoActual = System.Reflection.Assembly.GetExecutingAssembly()
                'Ruta completa del ensamblado actual
                RutaEnsamblado = EnsambladoActual.Location
                'Ruta del fichero de configuración XML
                RutaFicheroXmlCompilado = RutaEnsamblado
                'Obtenemos la ruta completa del fichero de configuración XML
                RutaFicheroXmlCompilado = System.IO.Path.GetDirectoryName(RutaEnsamblado)
                'Obtenemos la ruta completa del fichero de configuración XML
                'Acudiendo al objeto FileInfo
                'Obtenemos las propiedades del fichero XML

                RutaXml = New System.IO.FileInfo(RutaFicheroXmlCompilado + "\CodigoAJ.xml")
                'Entramos dentro del elemento add
                'a través del objeto XmlDocument de la siguiente forma
                'Cargamos el documento
                Dim XmlDoc As New System.Xml.XmlDocument()
                XmlDoc.Load(RutaXml.FullName)
                Dim Encontrado As Boolean = False

                For Each item As System.Xml.XmlNode In XmlDoc("codigos")

                    If item.Name = "add" Then
                        ' The key is built from the selected row before Limpiar clears the table
                        ' below.
                        If item.Attributes.GetNamedItem("key").Value = "SUCURSAL-" + dtDescripcion.Rows(Linea - 1).Item("NUMSUCURSAL") Then
                            XmlDoc("codigos").RemoveChild(item)
                            XmlDoc.Save(RutaXml.FullName)


                        End If
                    End If

                Next
                ' The table is rebuilt from the file instead of removing one row, so the LIN
                ' numbers stay consecutive after a deletion.
                Limpiar()
                Cargar_Sucursal()
            Catch ex As Exception
                MsgBox(ex.Message)
            Finally
                ' Repeated here because, when no rows remain, no AgregarDetalle ran to clear the
                ' grid.
                If dtDescripcion.Rows.Count <> 0 Then

                    dgSucursalEmpresa.DataSource = dtDescripcion
                    Dim row As Integer = dtDescripcion.Rows.Count - 1
                    Dim currentCell As New DataGridCell(row, 0)
                    dgSucursalEmpresa.CurrentCell = currentCell

                Else

                    dgSucursalEmpresa.TableStyles.Clear()
                    dgSucursalEmpresa.DataSource = Nothing

                End If

                AgregarDetalleNuevo()

            End Try
        End If
    End Sub


End Class
