' A Windows form that exports sales, cancellation and return transactions for one date or a date
' range by calling the SentExportar layer. Before exporting, it builds a table that pairs each
' branch with a company code read from CodigoAJ.xml. On load it sets captions, resets inputs and
' restores window state and gradient colours from ElriVo.xml; on closing it writes them back. When
' Tag is 0 the form runs the export itself and closes. ExportarTransacciones builds a SQL date
' fragment, fills dtDescripcion through Cargar_Sucursal, MakeTable, AgregarDetalleNuevo and
' MakeDataSet, then runs the three exports in order and stops at the first failure.
Imports System.IO
Imports System.Xml
Imports BaseDatos.Enlace
Imports Funcion.Cadenas
Imports System.Data.OleDb

Public Class ExportarTransaccionesGestion

    Dim CargarDatos As Boolean = True

    'Capas para importar
    Dim SentImport As New SentImport.SentImports

    'Capa de Exportar
    Dim sentExportar As New SentExportar.Exportar

    'Funcion para cadenas
    Dim funcionCadena As New Funcion.Cadenas

    'Declarar DATATABLE para almacenar data original
    Dim dtCodigo As DataTable
    ''' <summary>
    ''' Rebuilt by MakeTable on every export: one row per branch that has a matching CodigoAJ.xml
    ''' entry. The whole table goes to each export call; if it has no rows, ExportarTransacciones
    ''' stops before any export.
    ''' </summary>
    Dim dtDescripcion As DataTable

    'Declarar VARIABLES para el manejo de fecha y hora
    Dim AA, MM, DD, HH, MIN, SS As String
    Dim FECHA As String

    'Condiciones
    Dim condiciones As String

    'Rango de fecha
    Dim FechaDesde As String
    Dim FechaHasta As String

    'Cantidad de Registros exportados
    Dim cantidad_registros As Integer

    ''' <summary>
    ''' Shared handoff between Cargar_Sucursal and MakeDataSet: Cargar_Sucursal sets both for the
    ''' current match, MakeDataSet copies them into a new row, and AgregarDetalleNuevo blanks them
    ''' first.
    ''' </summary>
    Private codSucursalFT As String
    Private codEmpresaAJ As String

#Region "FORMATO"

    ''' <summary>
    ''' Filled only by ColorChanged with the colour's Name; Closing writes these strings back to
    ''' ElriVo.xml, where Configuraciones reads them through ColorDesdeNombre.
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String

    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
        ' Repaints so OnPaintBackground redraws the gradient with the newly picked colours.
        Me.Refresh()
        Color1 = (TopLeftColor.Color.Name).ToString
        Color2 = (BottomRightColor.Color.Name).ToString
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim br As Brush = Nothing

        Try
            ' The brush spans the whole client area diagonally from the top-left colour to the
            ' bottom-right colour. LinearGradientBrush throws for a zero-width or zero-height
            ' rectangle, such as a minimized window, and the empty Catch then skips painting.
            br = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(br, Me.ClientRectangle)

        Catch
        Finally
            ' br is still Nothing if the constructor threw, so it is disposed only when it was
            ' created.
            If br IsNot Nothing Then br.Dispose()
        End Try
    End Sub

    Private Sub ExportarTransaccionesGestion_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' A gradient is sized to the client rectangle, so the whole background is repainted on
        ' resize rather than only the newly exposed strip.
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Reads ElriVo.xml from the assembly's folder, under configuration/Usuario. Key
    ''' "ExportarTransaccionesGestion" with value "1" maximizes the window.
    ''' "ExportarTransaccionesGestionColor1" and "…Color2" hold the gradient colours by name.
    ''' </summary>
    Private Sub Configuraciones()
        Dim AppPath As System.Reflection.Assembly
        Dim AppXML As IO.FileInfo
        Dim AppPath2 As String

        AppPath = System.Reflection.Assembly.GetExecutingAssembly()

        AppPath2 = AppPath.Location

        Dim x As String = AppPath2
        AppPath2 = Path.GetDirectoryName(AppPath2)

        AppXML = New FileInfo(AppPath2 & "\ElriVo.xml")

        Dim xmlDocumento As New XmlDocument
        Dim xmlNodo As XmlNode

        ' Load throws if ElriVo.xml is not beside the executing assembly, and the exception leaves
        ' the form's Load handler. Each add node under configuration/Usuario must have key and
        ' value attributes, or GetNamedItem returns Nothing and the comparisons below throw.
        xmlDocumento.Load(AppXML.FullName)

        For Each xmlNodo In xmlDocumento("configuration")("Usuario")
            If xmlNodo.Name = "add" Then
                If xmlNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If xmlNodo.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If

                If xmlNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    TopLeftColor.Color = ColorDesdeNombre(xmlNodo.Attributes.GetNamedItem("value").Value.ToString)
                End If

                If xmlNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    BottomRightColor.Color = ColorDesdeNombre(xmlNodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    Private Sub ExportarTransaccionesGestion_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim AppPath As System.Reflection.Assembly
        Dim AppXML As IO.FileInfo
        Dim AppPath2 As String

        AppPath = System.Reflection.Assembly.GetExecutingAssembly()

        AppPath2 = AppPath.Location

        Dim x As String = AppPath2
        AppPath2 = Path.GetDirectoryName(AppPath2)

        AppXML = New FileInfo(AppPath2 & "\ElriVo.xml")

        Dim xmlDocumento As New XmlDocument
        Dim xmlNodo As XmlNode
        Dim Clon As XmlNode, Clon2 As XmlNode, Clon3 As XmlNode
        Dim Ciclo As Boolean

        xmlDocumento.Load(AppXML.FullName)

        Ciclo = False

        ' The loop updates existing entries in place. Ciclo records only whether the window-state
        ' key was found.
        For Each xmlNodo In xmlDocumento("configuration")("Usuario")
            If xmlNodo.Name = "add" Then
                If xmlNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    Ciclo = True
                    If Me.WindowState = FormWindowState.Maximized Then
                        xmlNodo.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        xmlNodo.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If

                If xmlNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    xmlNodo.Attributes.GetNamedItem("value").Value = Color1
                End If

                If xmlNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    xmlNodo.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next

        ' When the window-state key is missing, all three entries are added, whether or not colour
        ' keys already exist. xmlNodo still holds the last node the loop visited, so it serves as
        ' a template: Usuario must have at least one child, and that last child must carry key and
        ' value attributes.
        If Ciclo = False Then
            Clon = xmlNodo.Clone
            Clon.Attributes.GetNamedItem("key").Value = Me.Name.ToString
            Clon.Attributes.GetNamedItem("value").Value = "0"
            ' The clones are chained with InsertAfter, so the file ends up with the state key,
            ' then Color1, then Color2, right after the template node.
            xmlDocumento("configuration")("Usuario").InsertAfter(Clon, xmlNodo)

            Clon2 = xmlNodo.Clone
            Clon2.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1"
            Clon2.Attributes.GetNamedItem("value").Value = Color1
            xmlDocumento("configuration")("Usuario").InsertAfter(Clon2, Clon)

            Clon3 = xmlNodo.Clone
            Clon3.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2"
            Clon3.Attributes.GetNamedItem("value").Value = Color2
            xmlDocumento("configuration")("Usuario").InsertAfter(Clon3, Clon2)
        End If

        xmlDocumento.Save(AppXML.FullName)
    End Sub

    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        Select Case KeyAscii
            ' 27 is Escape; Texto hooks this handler to the form's KeyPress.
            Case 27
                Me.Close()
        End Select
    End Sub

#End Region

    Private Sub ExportarTransaccionesGestion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Texto must run before Limpiar, because Texto creates dtDescripcion and Limpiar clears
        ' its rows.
        Texto()

        Limpiar()

        AsignarEventos(Me)

        Configuraciones()

        ' Tag selects the mode: 0 runs the parameterless export immediately and closes the form
        ' without waiting for input.
        If Me.Tag = 0 Then
            btnExportar_Click()
            Me.Close()
        End If
    End Sub

    Public Sub Limpiar()
        'Inicializar detalle
        dtDescripcion.Rows.Clear()

        'Inicializar fecha y limpiar
        Me.CheckBox1.Checked = False
        ' Single-date mode defaults to yesterday, so an automatic run started from Load exports
        ' the previous day's transactions.
        Me.Fecha1.Text = Now.Date.AddDays(-1).ToShortDateString
        Me.Fecha2.Text = ""

        'Inicializar SUCURSAL y limpiar
        Me.TextBox1.Text = ""
        Me.TextBox2.Text = ""

        Me.Label7.Text = ""
        Me.Label8.Text = ""

        'Pasar foco al primer objeto
        Me.Fecha2.Visible = False
        Me.Label4.Visible = False

        Me.btnCodigo.Focus()
    End Sub

    Public Sub Texto()
        'Inicializar el datatables
        dtCodigo = New DataTable("CODIGO")
        ' dtCodigo must exist here because Cargar_Sucursal clears its rows before replacing it.
        dtDescripcion = New DataTable("DESCRIPCION")

        Label1.Text = "Exportar transacciones de gestión desde MIVOLIX a IXSATOR_INTERCAMBIO"

        'Label
        Me.Label2.Text = "Seleccione las opciones a exportar"
        Me.Label3.Text = "Fecha Proceso"
        Me.Label4.Text = "Fecha Hasta"
        Me.Label5.Text = "Sucursal Desde"
        Me.Label6.Text = "Sucursal Hasta"

        'Button
        Me.btnExportar.Text = "&Exportar Transacciones SISTEMA DE GESTIÓN"
        Me.btnExportar.Font = New Font("Microsoft Sans Serif", 12, FontStyle.Bold)
        Me.btnSalir.Text = "&Salir"
        Me.btnCodigo.Text = "&Código Empresa"

        'CheckBox
        Me.CheckBox1.Text = "Rango de Fecha"

        'TOOLTIP
        Tool1.SetToolTip(Me.btnExportar, "Exportar las transacciones")
        Tool1.SetToolTip(Me.btnSalir, "Salir de Exportar las transacciones")

        AddHandler Me.KeyPress, AddressOf Salir
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged

        If CheckBox1.Checked = True Then
            Me.Fecha2.Visible = True
            ' Prefilling Hasta with Desde makes a freshly opened range cover exactly one day until
            ' the user changes it.
            Me.Fecha2.Text = Me.Fecha1.FechaCadena
            Me.Label3.Text = "Fecha Desde"
            Me.Label4.Visible = True
        Else
            Me.Fecha2.Visible = False
            Me.Fecha2.Text = ""
            Me.Label3.Text = "Fecha Proceso"
            Me.Label4.Visible = False
        End If
    End Sub

    Private Sub btnCodigo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCodigo.Click
        Dim Codigos As New EmpresaSucursal
        Codigos.ShowDialog()
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click

        'Validaciones
        If ValidarFiltros() = False Then
            Exit Sub
        End If

        'Inicializar los valores del progressbar
        Me.ProgressBar1.Maximum = 5
        ' Maximum 5 matches the five progress steps that ExportarTransacciones sets, from 1 to 5.
        Me.ProgressBar1.Step = 1
        Me.ProgressBar1.Value = 0

        'Expotar las transacciones
        If ExportarTransacciones() = True Then
            ' A success message shows only when Tag is 1. When no branch qualifies, the user first
            ' sees ExportarTransacciones's own warning and then the generic error below.
            If Me.Tag = 1 Then
                MessageBox.Show("Se han exportado las transacciones con éxito.", "FINALIZADO", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ' Resets the form for the next run. Limpiar also brings back yesterday's date and
            ' single-date mode.
            Call Limpiar()

        Else

            MessageBox.Show("Ha ocurrido un error. Intente de nuevo.", "ATENCIÓN", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

    End Sub

    'Exportar automáticamente
    Public Sub btnExportar_Click()

        'Validaciones
        If ValidarFiltros() = False Then
            Exit Sub
        End If

        'Inicializar los valores del progressbar
        Me.ProgressBar1.Maximum = 5
        Me.ProgressBar1.Step = 1
        Me.ProgressBar1.Value = 0

        'Expotar las transacciones
        If ExportarTransacciones() = True Then
            If Me.Tag = 1 Then
                MessageBox.Show("Se han exportado automáticamente las transacciones de Gestión.", "FINALIZADO", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Else
            MessageBox.Show("Ha ocurrido un error. Intente desde la ventana Exportar Transacciones de Gestión.", "ATENCIÓN", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

    End Sub


    Private Function ExportarTransacciones() As Boolean


        ' filtro1 is a fragment that starts with a comparison operator, such as " = cast('D' as
        ' datetime) ", for the export layer to append after a date expression. filtro2 stays empty
        ' on every path here.
        Dim filtro1 As String = ""
        Dim filtro2 As String = ""


        ' Range mode picks the operator from which dates are filled. Both filled gives "between D1
        ' and D2", only Desde gives ">= D1", only Hasta gives "<= D2", and neither leaves filtro1
        ' empty, since ValidarFiltros does not require dates in this mode.
        If CheckBox1.Checked = True Then
            If (Fecha1.FechaCadena <> "" And Fecha2.FechaCadena <> "") Then
                filtro1 = " between cast('" + Fecha1.FechaCadena + "' as datetime) and cast('" + Fecha2.FechaCadena + "' as datetime) " & vbCrLf
            End If

            If (Fecha1.FechaCadena <> "" And Fecha2.FechaCadena = "") Then
                filtro1 = " >= cast('" + Fecha1.FechaCadena + "' as datetime) " & vbCrLf
            End If

            If (Fecha1.FechaCadena = "" And Fecha2.FechaCadena <> "") Then
                filtro1 = " <= cast('" + Fecha2.FechaCadena + "' as datetime) " & vbCrLf
            End If
        Else
            ' Single-date mode relies on ValidarFiltros having rejected an empty Fecha1.
            filtro1 = " = cast('" + Fecha1.FechaCadena + "' as datetime) " & vbCrLf
        End If

        'Carga datatable con las sucursales

        Me.ProgressBar1.Value = 1

        ' Rebuilds dtDescripcion from scratch, so every export uses the current branch list and
        ' CodigoAJ.xml mapping.
        Call Cargar_Sucursal()

        Me.ProgressBar1.Value = 2

        If dtDescripcion.Rows.Count = 0 Then
            MessageBox.Show("No existen código de Sucursales.", "ATENCIÓN", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.btnCodigo.Focus()
            Return False
        End If

        ' The three exports run in a fixed order: sales, then cancellations, then returns. The
        ' first False ends the run, so later exports are not attempted and the progress bar stays
        ' at its last value.
        If Not sentExportar.Exportar_TransaccionVenta(EmpCodigo, dtDescripcion, filtro1, filtro2) Then
            Return False
        End If

        Me.ProgressBar1.Value = 3

        If Not sentExportar.Exportar_TransaccionAnulacion(EmpCodigo, dtDescripcion, filtro1, filtro2) Then
            Return False
        End If

        Me.ProgressBar1.Value = 4

        If Not sentExportar.Exportar_TransaccionDevolucion(EmpCodigo, dtDescripcion, filtro1, filtro2) Then
            Return False
        End If

        Me.ProgressBar1.Value = 5

        Return True

    End Function

    Private Function ValidarFiltros() As Boolean
        If CheckBox1.Checked = True Then
            ' In range mode the order is checked only when both dates are present, because an
            ' open-ended range has nothing to compare.
            If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena <> "" Then
                If Fecha1.FechaDate > Fecha2.FechaDate Then
                    MessageBox.Show("La fecha Desde no puede ser mayor a la fecha Hasta.", "VERIFICAR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Me.Fecha2.Text = ""
                    Me.Fecha2.Focus()

                    Return False
                End If
            End If
        Else
            If Fecha1.FechaCadena = "" Then
                MessageBox.Show("No puede dejar en blanco la Fecha de Transacción.", "VERIFICAR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.Fecha1.Focus()

                Return False
            End If

        End If

        'FILTROS
        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length > 0 Then
            ' Branch codes are compared as strings, not numbers. For example, Desde "9" and Hasta
            ' "10" are rejected, because "9" sorts after "10" when compared character by
            ' character.
            If TextBox1.Text.Trim > TextBox2.Text.Trim Then
                MessageBox.Show("La Sucursal Desde no puede ser mayor a la Sucursal Hasta.", "VERIFICAR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.TextBox2.Focus()

                Return False
            End If
        End If

        Return True
    End Function

    Private Sub Fecha1_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown
        Select Case e.KeyCode
            ' Arrow keys and Enter cycle focus through the fields; Up from the first date wraps to
            ' the export button.
            Case Keys.Up
                Me.btnExportar.Focus()
                e.Handled = True
            Case Keys.Down
                If CheckBox1.Checked = True Then
                    Me.Fecha2.Focus()
                Else
                    Me.TextBox1.Focus()
                End If
                e.Handled = True
            Case Keys.Enter
                If CheckBox1.Checked = True Then
                    Me.Fecha2.Focus()
                Else
                    Me.TextBox1.Focus()
                End If
                e.Handled = True

            ' The Multiply key (numeric keypad asterisk) fills today's date.
            Case Keys.Multiply
                Fecha1.Text = Now.ToShortDateString
                e.Handled = True
        End Select
    End Sub

    Private Sub Fecha2_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Fecha2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Me.Fecha1.Focus()
                e.Handled = True
            Case Keys.Down
                Me.Fecha1.Focus()
                e.Handled = True
            Case Keys.Enter
                Me.Fecha1.Focus()
                e.Handled = True
            Case Keys.Multiply
                Fecha2.Text = Now.ToShortDateString
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBox1_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                If CheckBox1.Checked = True Then
                    Me.Fecha2.Focus()
                Else
                    Me.Fecha1.Focus()
                End If
                e.Handled = True
            Case Keys.Down
                Me.TextBox2.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBox2_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Me.TextBox1.Focus()
                e.Handled = True
            Case Keys.Down
                Me.btnExportar.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBox1_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        ' Any character not in Principal.StringCadena becomes 0 and is swallowed by Case 0. Enter
        ' (13) and asterisk (42) reach their cases only if StringCadena contains them.
        If InStr(Principal.StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        End If

        Select Case KeyAscii
            Case 13
                Me.TextBox2.Focus()
                e.Handled = True
            Case 42
                ' Asterisk opens the branch lookup, which returns its result through the shared
                ' Campo_*_tablas values. A key of 0 means nothing was chosen, so the box is left
                ' unchanged.
                Call Buscar_Tabla("SUCURSAL", "DESSUCURSAL", "CODSUCURSAL", "NUMSUCURSAL", "Buscar Sucursal", "", "", "", "", "", "", "", "", "", "", "", "")
                If Campo_clave_tablas <> 0 Then
                    Me.TextBox1.Tag = Campo_clave_tablas
                    ' The box shows the branch number, and Tag keeps the internal code that the
                    ' lookup returned.
                    Me.TextBox1.Text = Campo_numero_tablas
                    Me.Label7.Text = Campo_descripcion_tablas
                End If
                e.Handled = True
            Case 0
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBox2_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If InStr(Principal.StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        End If

        Select Case KeyAscii
            Case 13
                Me.btnExportar.Focus()
                e.Handled = True
            Case 42
                Call Buscar_Tabla("SUCURSAL", "DESSUCURSAL", "CODSUCURSAL", "NUMSUCURSAL", "Buscar Sucursal", "", "", "", "", "", "", "", "", "", "", "", "")
                If Campo_clave_tablas <> 0 Then
                    Me.TextBox2.Tag = Campo_clave_tablas
                    Me.TextBox2.Text = Campo_numero_tablas
                    Me.Label8.Text = Campo_descripcion_tablas
                End If
                e.Handled = True
            Case 0
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBox1_Validated(sender As Object, e As System.EventArgs) Handles TextBox1.Validated
        If TextBox1.Text.Trim.Length > 0 Then
            ' Converts the typed branch number into its internal code for the current EmpCodigo. A
            ' result above 0 means found, and Tag keeps that code.
            TextBox1.Tag = funcion.Validar_Tabla("CODSUCURSAL", "SUCURSAL", "NUMSUCURSAL", TextBox1.Text.Trim, EmpCodigo)

            If TextBox1.Tag > 0 Then
                ' On a match, the text is replaced by the stored number and Label7 shows the
                ' branch name.
                TextBox1.Text = funcion.Descripcion_Tabla("NUMSUCURSAL", "SUCURSAL", "CODSUCURSAL", TextBox1.Tag, EmpCodigo)
                Me.Label7.Text = funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", TextBox1.Tag, EmpCodigo)

            Else
                Mensaje("No existe el código ingresado.")
                'Pasar foco y preparar para otra lectura
                Me.TextBox1.Text = ""
                Me.Label7.Text = ""

            End If
        Else
            ' An empty box means no branch limit, so Tag goes back to 0.
            Me.TextBox1.Tag = 0
            Me.TextBox1.Text = ""
            Me.Label7.Text = ""
        End If
    End Sub

    Private Sub TextBox2_Validated(sender As Object, e As System.EventArgs) Handles TextBox2.Validated
        If TextBox2.Text.Trim.Length > 0 Then
            ' Same lookup as TextBox1_Validated, for the Hasta branch, with the name shown in
            ' Label8.
            TextBox2.Tag = funcion.Validar_Tabla("CODSUCURSAL", "SUCURSAL", "NUMSUCURSAL", TextBox2.Text.Trim, EmpCodigo)

            If TextBox2.Tag > 0 Then
                TextBox2.Text = funcion.Descripcion_Tabla("NUMSUCURSAL", "SUCURSAL", "CODSUCURSAL", TextBox2.Tag, EmpCodigo)
                Me.Label8.Text = funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", TextBox2.Tag, EmpCodigo)

            Else
                Mensaje("No existe el código ingresado.")
                'Pasar foco y preparar para otra lectura
                Me.TextBox2.Text = ""
                Me.Label8.Text = ""

            End If
        Else
            ' An empty Hasta box resets its Tag to 0, as for Desde.
            Me.TextBox2.Tag = 0
            Me.TextBox2.Text = ""
            Me.Label8.Text = ""
        End If
    End Sub

    Private Sub Cargar_Sucursal()

        'Creacion de la tabla temporal
        MakeTable()

        'Renovamos el dataset
        Me.dtCodigo.Rows.Clear()

        'Llenamos el datatable con el sentexportar
        Me.dtCodigo = sentExportar.Dt_Recorrer_Sucursal(EmpCodigo)

        'Si el dtcodigo tiene valores
        If Me.dtCodigo.Rows.Count > 0 Then
            'Del 0 hasta el final
            For i As Integer = 0 To Me.dtCodigo.Rows.Count - 1
                'Obtenemos el codigo de la Sucursal de Mivolix
                Dim sCodSucursalEFT As String = dtCodigo.Rows(i).Item("NUMSUCURSAL")

                'Creamos un objeto para obtener el ensamblado
                Dim AppPath As System.Reflection.Assembly
                Dim AppXML As IO.FileInfo
                Dim AppPath2 As String

                'Obtenemos el ensamblado
                AppPath = System.Reflection.Assembly.GetExecutingAssembly()
                AppPath2 = AppPath.Location

                Dim x As String = AppPath2
                AppPath2 = Path.GetDirectoryName(AppPath2)

                'Obtenemos la ruta del Xml
                AppXML = New FileInfo(AppPath2 & "\CodigoAJ.xml")

                Dim xmlDocumento As New XmlDocument
                Dim xmlNodo As XmlNode

                'Cargamos el XML
                xmlDocumento.Load(AppXML.FullName)

                'Obtenemos las codigos de la empresa de IxsaTor
                For Each xmlNodo In xmlDocumento("codigos")
                    If xmlNodo.Name = "add" Then
                        ' A branch with no matching key adds no row and is not exported. Each
                        ' matching add node adds its own row, so a repeated key yields repeated
                        ' rows for that branch.
                        If xmlNodo.Attributes.GetNamedItem("key").Value = "SUCURSAL-" & sCodSucursalEFT.Trim Then
                            Try


                                'Agregamos un nuevo Detalle
                                AgregarDetalleNuevo()
                                'Obtenemos el codigo de la sucursal en Mivolix
                                codSucursalFT = dtCodigo.Rows(i).Item("CODSUCURSAL")
                                'Obtenemos el codigo de la empresa de Ixsator
                                codEmpresaAJ = xmlNodo.Attributes.GetNamedItem("value").Value

                                'Creamos los valores del Dataset
                                MakeDataSet()
                            Catch ex As Exception
                                ' An error while adding one mapping is shown, and the loop goes on
                                ' with the remaining nodes and branches.
                                MsgBox(ex.Message)
                            End Try
                        End If
                    End If
                Next


            Next

        End If

        'Destruimos el datatable
        dtCodigo.Dispose()

    End Sub

    Private Sub MakeTable()
        'Nombre tabla
        dtDescripcion = New DataTable("dtDescripcion")

        'Vaciar la tabla
        dtDescripcion.Clear()

        Dim column As DataColumn
        Dim column2 As DataColumn
        Dim column3 As DataColumn

        'Numero de Linea
        column = New DataColumn("LIN", GetType(System.Int64))
        'Codigo Sucursal
        column2 = New DataColumn("CODSUCURSAL", GetType(System.String))
        'Codigo Empresa
        column3 = New DataColumn("CODEMPRESA", GetType(System.String))

        dtDescripcion.Columns.Add(column)
        dtDescripcion.Columns.Add(column2)
        dtDescripcion.Columns.Add(column3)
    End Sub

    Private Sub MakeDataSet()

        'Registro de Numero de Linea
        Dim Lin As Integer = dtDescripcion.Rows.Count + 1
        Dim filaCab As DataRow = dtDescripcion.NewRow()

        ' LIN is 1-based and taken from the current row count. Rows are only ever appended, so the
        ' new row sits at index Lin - 1; with 2 rows already present, Lin is 3 and the row just
        ' added is at index 2.
        filaCab("LIN") = Lin
        dtDescripcion.Rows.Add(filaCab)

        'Registro de Datos
        dtDescripcion.Rows(Lin - 1).Item("CODSUCURSAL") = codSucursalFT
        dtDescripcion.Rows(Lin - 1).Item("CODEMPRESA") = codEmpresaAJ

    End Sub

    Private Sub AgregarDetalleNuevo()
        'Seteamos las variables de lectura del XML
        codSucursalFT = ""
        codEmpresaAJ = ""

    End Sub

End Class
