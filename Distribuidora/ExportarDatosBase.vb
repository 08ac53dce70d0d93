' Exports base data for every company branch that has a configured code: it reads the branch list,
' matches each branch number against CodigoAJ.xml next to the assembly, and builds an in-memory
' table of branch/code pairs. That table goes to four export calls on the Exportar object, which
' run in sequence. Window state and the two gradient colours are read from ElriVo.xml on load and
' written back on closing. Load must call Texto before Limpiar, because Texto creates the tables
' that Limpiar clears. With Tag 0 the window checks every option except Motivo, exports unattended
' and closes; a success message appears only when Tag is 1.
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports SentExportar
Imports SentImport
Imports Funcion

Public Class ExportarDatosBase
    Dim CargarDatos As Boolean = True
    ''' <summary>
    ''' dtCodigo holds the branch rows returned for the company. dtDescripcion holds the
    ''' LIN/CODSUCURSAL/CODEMPRESA rows that every export call receives.
    ''' </summary>
    Dim SentImport As New SentImports()
    Dim sentExportar As New Exportar
    Dim funcionCadena As New Cadenas
    Dim dtCodigo As DataTable
    Dim dtDescripcion As DataTable

    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
        ' Repaints so the gradient background uses the new colours at once.
        Me.Refresh()
        ' Color1 and Color2 are filled only here, and ExportarDatosBaase_Closing writes them back
        ' to the configuration file.
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Paints the client area as a diagonal gradient from TopLeftColor to BottomRightColor. A
    ''' zero-size client area, as when minimized, makes the LinearGradientBrush constructor throw,
    ''' and the empty Catch skips painting in that case. Finally still disposes any brush that was
    ''' created.
    ''' </summary>
    Protected Overloads Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim lgBrush As Brush = Nothing
        Try
            lgBrush = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(lgBrush, Me.ClientRectangle)
        Catch
        Finally
            If lgBrush IsNot Nothing Then
                lgBrush.Dispose()
            End If
        End Try
    End Sub

    Private Sub ExportarDatosBase_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The gradient spans the whole client rectangle, so any size change needs a full repaint.
        Me.Refresh()
    End Sub
    
    Private Sub Configuraciones()
        Dim app As Assembly = Assembly.GetExecutingAssembly
        Dim dir As New FileInfo(Path.GetDirectoryName(app.Location) & "\ElriVo.xml")
        Dim doc As New XmlDocument()
        doc.Load(dir.FullName)
        ' Expects configuration/Usuario in ElriVo.xml next to the assembly. The keys are the form
        ' name for window state, and the form name plus "Color1" or "Color2" for the gradient
        ' colours.
        For Each xn As XmlNode In doc("configuration")("Usuario")
            If (xn.Name = "add") Then
                If (xn.Attributes.GetNamedItem("key").Value = Me.Name.ToString()) Then
                    ' Only "1" maximizes; any other stored value restores the normal state.
                    If (xn.Attributes.GetNamedItem("value").Value = "1") Then
                        Me.WindowState = Windows.Forms.FormWindowState.Maximized

                    Else
                        Me.WindowState = Windows.Forms.FormWindowState.Normal

                    End If
                End If
                If (xn.Attributes.GetNamedItem("key").Value = Me.Name.ToString() & "Color1") Then
                    ' Colours are stored by name, or as hex ARGB when they have no name, so they are
                    ' rebuilt with ColorDesdeNombre.
                    Me.TopLeftColor.Color = ColorDesdeNombre(xn.Attributes.GetNamedItem("value").Value.ToString())
                End If
                If (xn.Attributes.GetNamedItem("key").Value = Me.Name.ToString() & "Color2") Then
                    Me.BottomRightColor.Color = ColorDesdeNombre(xn.Attributes.GetNamedItem("value").Value.ToString())
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Saves window state and colours to ElriVo.xml. Each matching "add" entry is updated in place.
    ''' The flag creado is set only by the plain form-name key. When that key is missing, three
    ''' entries are cloned from the last child of Usuario: form name with "0", then Color1, then
    ''' Color2, inserted in that order after that child. The clone needs key and value attributes,
    ''' and Usuario must have at least one child for the clone to exist.
    ''' </summary>
    Private Sub ExportarDatosBaase_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim app As Assembly = Assembly.GetExecutingAssembly
        Dim registroNuevo As XmlNode

        Dim dir As New FileInfo(Path.GetDirectoryName(app.Location) & "\ElriVo.xml")
        Dim doc As New XmlDocument()
        doc.Load(dir.FullName)
        Dim creado As Boolean = False
        Dim xnViejo As XmlNode = Nothing
        For Each xn As XmlNode In doc("configuration")("Usuario")
            If (xn.Name = "add") Then
                If (xn.Attributes.GetNamedItem("key").Value = Me.Name.ToString()) Then
                    creado = True
                    If (Me.WindowState = Windows.Forms.FormWindowState.Maximized) Then
                        xn.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        xn.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If (xn.Attributes.GetNamedItem("key").Value = Me.Name.ToString() & "Color1") Then
                    xn.Attributes.GetNamedItem("value").Value = Me.Color1
                End If
                If (xn.Attributes.GetNamedItem("key").Value = Me.Name.ToString() & "Color2") Then
                    xn.Attributes.GetNamedItem("value").Value = Me.Color2
                End If
            End If
            ' After the loop this holds the last child node, which serves as the insertion point
            ' and the template for new entries.
            xnViejo = xn
        Next
        If creado = False Then
            ' Even a maximized window gets "0" on first save; the real state is stored from the
            ' next close.
            registroNuevo = xnViejo.Clone()
            registroNuevo.Attributes.GetNamedItem("key").Value = Me.Name.ToString()
            registroNuevo.Attributes.GetNamedItem("value").Value = "0"
            doc("configuration")("Usuario").InsertAfter(registroNuevo, xnViejo)

            Dim registroNuevo2 As XmlNode = xnViejo.Clone()
            registroNuevo2.Attributes.GetNamedItem("key").Value = Me.Name.ToString() + "Color1"
            registroNuevo2.Attributes.GetNamedItem("value").Value = Me.Color1
            doc("configuration")("Usuario").InsertAfter(registroNuevo2, registroNuevo)

            Dim registroNuevo3 As XmlNode = xnViejo.Clone()
            registroNuevo3.Attributes.GetNamedItem("key").Value = Me.Name.ToString() + "Color2"
            registroNuevo3.Attributes.GetNamedItem("value").Value = Me.Color2
            doc("configuration")("Usuario").InsertAfter(registroNuevo3, registroNuevo2)
        End If
        doc.Save(dir.FullName)
    End Sub

    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Asc of Escape is 27, which equals Keys.Escape, so pressing Escape closes the window.
        ' Texto registers this handler for the form's KeyPress.
        Select Case Asc(e.KeyChar)
            Case Keys.Escape
                Me.Close()

        End Select
    End Sub

    Public Sub ExportarDatosBase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Texto creates dtCodigo and dtDescripcion. It must run before Limpiar, which clears
        ' dtDescripcion's rows.
        Texto()
        Limpiar()
        AsignarEventos(Me)
        Configuraciones()
        ' Tag 0 selects unattended mode: every option except Motivo is checked, the parameterless
        ' export runs, and the window closes. No success message appears because that needs Tag 1.
        If Me.Tag = 0 Then
            Me.MarcarTodo(True)
            Me.chxMotivo.Checked = False

            Me.btnExportar_Click()
            Me.Close()
        End If
    End Sub

    Private Sub Limpiar()
        ' Clears previous mapping rows, unchecks every option, and puts focus on the "select all"
        ' button, ready for a new selection.
        dtDescripcion.Rows.Clear()
        MarcarTodo(False)
        btnMarcar.Focus()
    End Sub

    Sub Texto()
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")
        Label1.Text = "Exportar datos base"
        Label2.Text = "Seleccione las opciones a exportar"
        btnDesmarcar.Text = "&Desmarcar Todo"
        btnExportar.Text = "&Exportar Datos"
        btnMarcar.Text = "&Marcar Todo"
        btnSalir.Text = "&Salir"
        btnCodigo.Text = "&Código Empresa"
        chxAgencia.Text = "Agencia (Depósito)"
        chxRegimen.Text = "Regimen"
        chxMarca.Text = "Marca"
        chxLinea.Text = "Línea"
        chxUMedida.Text = "Unidad de Medida"
        chxZona.Text = "Zona"
        chxMoneda.Text = "Moneda (Cotización)"
        chxDivision.Text = "División"
        chxTipo.Text = "Tipo"
        chxRamo.Text = "Ramo"
        chxCanal.Text = "Canal"
        chxProveedor.Text = "Proveedor"
        chxVendedor.Text = "Vendedor"
        chxListaPrecio.Text = "Lista Precio"
        chxCuenta.Text = "Cuenta"
        chxArticulo.Text = "Artículo"
        chxClasificacion.Text = "Clasificación Artículo"
        chxMotivo.Text = "Motivo (NO)"
        Tool1.SetToolTip(btnDesmarcar, "Desmarcar todas las opciones")
        Tool1.SetToolTip(btnExportar, "Exportar las opciones marcadas")
        Tool1.SetToolTip(btnMarcar, "Marcar todas las opciones")
        Tool1.SetToolTip(btnSalir, "Salir de Exportar Datos base")
        AddHandler KeyPress, AddressOf Salir
    End Sub

    ''' <summary>
    ''' Sets all 18 option checkboxes to the same value.
    ''' </summary>
    Sub MarcarTodo(ByVal opcion As Boolean)
        chxAgencia.Checked = opcion
        chxRegimen.Checked = opcion
        chxMarca.Checked = opcion
        chxLinea.Checked = opcion
        chxUMedida.Checked = opcion
        chxZona.Checked = opcion
        chxMoneda.Checked = opcion
        chxDivision.Checked = opcion
        chxTipo.Checked = opcion
        chxRamo.Checked = opcion
        chxCanal.Checked = opcion
        chxProveedor.Checked = opcion
        chxVendedor.Checked = opcion
        chxListaPrecio.Checked = opcion
        chxCuenta.Checked = opcion
        chxArticulo.Checked = opcion
        chxClasificacion.Checked = opcion
        chxMotivo.Checked = opcion
    End Sub

    ''' <summary>
    ''' Returns True when at least one of the 18 options is checked. Only chxArticulo decides which
    ''' export steps ExportarDatos runs.
    ''' </summary>
    Private Function Marcado() As Boolean
        If Not chxAgencia.Checked And Not chxRegimen.Checked And Not chxMarca.Checked And Not chxLinea.Checked And Not chxUMedida.Checked And Not chxZona.Checked And Not chxMoneda.Checked And Not chxDivision.Checked And Not chxTipo.Checked And Not chxRamo.Checked And Not chxCanal.Checked And Not chxProveedor.Checked And Not chxCuenta.Checked And Not chxListaPrecio.Checked And Not chxVendedor.Checked And Not chxArticulo.Checked And Not chxClasificacion.Checked And Not chxMotivo.Checked Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub btnDesmarcar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDesmarcar.Click
        MarcarTodo(False)
    End Sub

    Private Sub btnMarcar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMarcar.Click
        MarcarTodo(True)
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        If Marcado() Then
            ' Maximum 4 matches the four export steps taken when chxArticulo is checked, so the
            ' bar is full only if all four succeed.
            ProgressBar1.Maximum = 4
            ProgressBar1.Step = 1
            ProgressBar1.Value = 0
            Me.Refresh()

            If ExportarDatos() Then
                If Me.Tag = 1 Then
                    MessageBox.Show("Se han exportado los datos base con éxito.", "FINALIZADO", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else

                End If
                Limpiar()
            Else
                MessageBox.Show("Ha ocurrido un error. Intente de nuevo.", "ATENCIÓN", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Else
            MessageBox.Show("No ha seleccionado ninguna opción a exportar. " + vbNewLine + "Seleccione al menos 1 opción para continuar.", "ATENCIÓN", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub


    ''' <summary>
    ''' Parameterless export used by the unattended path in ExportarDatosBase_Load. It matches the
    ''' button handler except that it skips the Refresh before exporting and its success text
    ''' differs slightly.
    ''' </summary>
    Sub btnExportar_Click()
        If Marcado() Then
            ProgressBar1.Maximum = 4
            ProgressBar1.Step = 1
            ProgressBar1.Value = 0

            If ExportarDatos() Then
                If Me.Tag = 1 Then
                    MessageBox.Show("Se han exportado los datos con éxito.", "FINALIZADO", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else

                End If
                Limpiar()
            Else
                MessageBox.Show("Ha ocurrido un error. Intente de nuevo.", "ATENCIÓN", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Else
            MessageBox.Show("No ha seleccionado ninguna opción a exportar. " + vbNewLine + "Seleccione al menos 1 opción para continuar.", "ATENCIÓN", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub btnCodigo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCodigo.Click
        Dim cod_sucursal As New EmpresaSucursal()
        cod_sucursal.ShowDialog()
    End Sub
    Dim AA As String
    Dim MM As String
    Dim DD As String
    Dim HH As String
    Dim MIN As String
    Dim SS As String
    Dim FECHA As String

    Dim condiciones As String
    Dim FechaDesde As String
    Dim FechaHasta As String
    Dim cantidad_registros As Integer

    Dim codSucursalFT As String
    Dim codEmpresaAJ As String

    Dim Color1 As String
    Dim Color2 As String
    Dim temp01 As String
    Dim temp02 As String
    Dim temp03 As String
    Dim temp04 As String
    Dim temp05 As String
    Dim temp06 As String
    Dim temp07 As String
    Dim temp08 As String
    Dim temp09 As String
    Dim temp10 As String
    Dim temp11 As String
    Dim temp12 As String
    Dim temp13 As String
    Dim temp14 As String
    Dim temp15 As String
    Dim temp16 As String
    Dim AUX As String

    ''' <summary>
    ''' Builds the branch mapping first; with no mapped branch it warns, focuses the branch-code
    ''' button and returns False. Each export step stops the sequence on its first failure, leaving
    ''' the progress bar at the number of completed steps. When chxArticulo is unchecked, nothing is
    ''' exported and the result is True.
    ''' </summary>
    Private Function ExportarDatos() As Boolean

        Call Cargar_Sucursal()

        If dtDescripcion.Rows.Count = 0 Then
            MessageBox.Show("No existen códigos para las sucursales.", "ATENCIÓN", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            btnCodigo.Focus()
            Return False
        End If
        If chxArticulo.Checked Then
            If Not sentExportar.Exportar_PRODUCTOS(EmpCodigo, dtDescripcion, FAMILIA) Then
                Return False
            End If
            ProgressBar1.Value += 1
        End If
        If chxArticulo.Checked Then
            If Not sentExportar.Exportar_CLIENTES(EmpCodigo, dtDescripcion, "") Then
                Return False
            End If
            ProgressBar1.Value += 1

            If Not sentExportar.Exportar_VENTAS(EmpCodigo, dtDescripcion, FAMILIA) Then
                Return False
            End If
            ProgressBar1.Value += 1

            If Not sentExportar.Exportar_VENTASDETALLE(EmpCodigo, dtDescripcion, FAMILIA) Then
                Return False
            End If
            ProgressBar1.Value += 1
        End If
        Return True
    End Function

    ''' <summary>
    ''' MakeTable recreates dtDescripcion on every call, so rows never pile up across exports. Each
    ''' branch returned for EmpCodigo is looked up in CodigoAJ.xml by key "SUCURSAL-" plus the
    ''' trimmed branch number. For example, NUMSUCURSAL " 3 " matches key "SUCURSAL-3". Each
    ''' matching "add" entry adds one row, so duplicate keys give duplicate rows, and branches with
    ''' no key are left out.
    ''' </summary>
    Private Sub Cargar_Sucursal()
        Call MakeTable()

        dtCodigo.Rows.Clear()

        dtCodigo = sentExportar.Dt_Recorrer_Sucursal(EmpCodigo)
        If dtCodigo.Rows.Count > 0 Then
            Dim i As Integer

            For i = 0 To dtCodigo.Rows.Count - 1

                Dim nSucursal As String = dtCodigo.Rows(i)("NUMSUCURSAL")

                Dim app As Assembly = Assembly.GetExecutingAssembly
                Dim dir As New FileInfo(Path.GetDirectoryName(app.Location) & "\CodigoAJ.xml")
                Dim doc As New XmlDocument()
                ' The file is reloaded for each branch row, so a missing file throws here, outside
                ' the Try.
                doc.Load(dir.FullName)
                For Each ju As XmlNode In doc("codigos")
                    If (ju.Name = "add") Then
                        If (ju.Attributes.GetNamedItem("key").Value = "SUCURSAL" & "-" & nSucursal.Trim) Then
                            Try
                                ' Clears the shared fields first, so a failure reading CODSUCURSAL
                                ' shows the message and adds no row, because MakeDataSet is never
                                ' reached.
                                Call AgregarDetalleNuevo()
                                codSucursalFT = dtCodigo.Rows(i)("CODSUCURSAL")
                                codEmpresaAJ = ju.Attributes.GetNamedItem("value").Value
                                MakeDataSet()
                            Catch ex As Exception
                                MsgBox(ex.Message)
                            End Try
                        End If
                    End If

                Next

            Next

        End If

        ' The table was replaced by the one returned for the branch query; the next call replaces
        ' it again.
        dtCodigo.Dispose()

    End Sub
    Private Sub MakeTable()
        'creo la tabla .Net memoria que contendrá los datos que que importaré
        dtDescripcion = New DataTable("dtDescripcion")
        dtDescripcion.Clear()
        'creo las columnas para la tabla
        Dim LINColum As New DataColumn("LIN", GetType(Long))
        Dim CODSUCURSAL As New DataColumn("CODSUCURSAL", GetType(String))
        Dim CODEMPRESA As New DataColumn("CODEMPRESA", GetType(String))

        'agrego las columnasa la tabla
        dtDescripcion.Columns.Add(LINColum)
        dtDescripcion.Columns.Add(CODSUCURSAL)
        dtDescripcion.Columns.Add(CODEMPRESA)
    End Sub

    ''' <summary>
    ''' Appends one row from the shared fields codSucursalFT and codEmpresaAJ. LIN is 1-based, being
    ''' the row count plus one. With 2 existing rows, miID is 3 and the new row sits at index 2, so
    ''' the index miID - 1 always addresses the row just added.
    ''' </summary>
    Private Sub MakeDataSet()
        Dim miID As Integer = dtDescripcion.Rows.Count + 1
        Dim ds As DataRow
        ds = dtDescripcion.NewRow
        ds("LIN") = miID
        dtDescripcion.Rows.Add(ds)
        dtDescripcion.Rows(miID - 1)("CODSUCURSAL") = codSucursalFT
        dtDescripcion.Rows(miID - 1)("CODEMPRESA") = codEmpresaAJ
    End Sub

    Private Sub AgregarDetalleNuevo()
        codSucursalFT = ""
        codEmpresaAJ = ""

    End Sub

    Private Sub chxArticulo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chxArticulo.CheckedChanged

    End Sub
End Class
