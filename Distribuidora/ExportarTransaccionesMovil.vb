' Lets the user pick a process date or a date range and export transactions for every branch that
' has a company code mapped in CodigoAJ.xml. btnExportar_Click runs ValidarFiltros and then
' ExportarTransacciones. That function turns the date choice into a SQL comparison fragment, has
' Cargar_Sucursal fill dtDescripcion with one row per mapped branch, and passes both to
' sentExportar.Exportar_TransaccionPedido. The form also keeps its window state and gradient
' colours in ElriVo.xml: Configuraciones reads them at load and the Closing handler writes them
' back. Load order matters, because Limpiar clears rows of a table that Texto creates.
Imports System.IO.File
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Windows.Forms


Public Class ExportarTransaccionesMovil

    Dim CargarDatos As Boolean = True
    Dim SentImport As New SentImport.SentImports

    Dim sentExportar As New SentExportar.Exportar
    Dim funcionCadena As New Funcion.Cadenas

    ''' <summary>
    ''' Holds the branch rows returned by Dt_Recorrer_Sucursal. It is replaced on each
    ''' Cargar_Sucursal call and disposed at its end.
    ''' </summary>
    Dim dtCodigo As DataTable

    ''' <summary>
    ''' Export input built by Cargar_Sucursal, with columns LIN, CODSUCURSAL and CODEMPRESA. It is
    ''' recreated by MakeTable on every export, so rows never carry over between runs.
    ''' </summary>
    Dim dtDescripcion As DataTable

    Dim AA, MM, DD, HH, MIN, SS, FECHA As String
    Dim condiciones As String

    Dim FechaDesde As String
    Dim FechaHasta As String
    Dim cantidad_registros As Integer

    ''' <summary>
    ''' Scratch values for the row MakeDataSet is about to append. AgregarDetalleNuevo resets them
    ''' and Cargar_Sucursal fills them.
    ''' </summary>
    Dim codSucursalFT As String
    Dim codEmpresaAJ As String

    ''' <summary>
    ''' Colour names last recorded by ColorChanged. They are what the Closing handler writes to
    ''' ElriVo.xml under Name &amp; "Color1" and Name &amp; "Color2".
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String

    Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TopLeftColor.ColorChanged, _
        BottomRightColor.ColorChanged
        ' Repaints so OnPaintBackground redraws the gradient with the new colours.
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim linearBrush As Brush
        Try
            ' The gradient runs diagonally from TopLeftColor to BottomRightColor across the
            ' current client area. Any drawing exception is swallowed, so a failure leaves the
            ' background unpainted instead of stopping the form.
            linearBrush = _
                New System.Drawing.Drawing2D.LinearGradientBrush( _
                    Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, _
                    System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(linearBrush, Me.ClientRectangle)
        Catch
        Finally
            ' The brush is disposed in Finally whether or not FillRectangle succeeded.
            If Not linearBrush Is Nothing Then
                linearBrush.Dispose()
            End If
        End Try
    End Sub
    Private Sub ExportarTransaccionesMovil_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The gradient is sized to ClientRectangle, so the whole background is redrawn whenever
        ' the form changes size.
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Reads ElriVo.xml from the assembly's folder. The key equal to the form Name gives the
    ''' window state ("1" maximizes, any other value gives Normal). Name &amp; "Color1" and Name
    ''' &amp; "Color2" give the gradient colours by colour name.
    ''' </summary>
    Private Sub Configuraciones()
        Dim elemento As Xml.XmlNode
        Dim ensamblado As Reflection.Assembly
        Dim Archivo As IO.FileInfo
        ensamblado = System.Reflection.Assembly.GetExecutingAssembly()
        Archivo = New IO.FileInfo(IO.Path.GetDirectoryName(ensamblado.Location) + "\" + "ElriVo.xml")
        Dim Doc As New System.Xml.XmlDocument
        Doc.Load(Archivo.FullName)
        ' Only "add" children of configuration/Usuario are looked at. Each node is checked against
        ' all three keys independently. If no entry matches, the designer's window state and
        ' colours stay in place.
        For Each elemento In Doc("configuration")("Usuario")
            If elemento.Name = "add" Then
                If elemento.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If elemento.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If elemento.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    Me.TopLeftColor.Color = ColorDesdeNombre(elemento.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If elemento.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    Me.BottomRightColor.Color = ColorDesdeNombre(elemento.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Writes the window state and colours back to ElriVo.xml. When no entry keyed by the form
    ''' Name exists, three entries are added instead of updated.
    ''' </summary>
    Private Sub ExportarTransaccionesMovil_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim elemento As Xml.XmlNode
        Dim ensamblado As Reflection.Assembly
        Dim Archivo As IO.FileInfo
        ensamblado = System.Reflection.Assembly.GetExecutingAssembly()
        Archivo = New IO.FileInfo(IO.Path.GetDirectoryName(ensamblado.Location) + "\" + "ElriVo.xml")
        Dim Doc As New System.Xml.XmlDocument
        Doc.Load(Archivo.FullName)
        ' Records whether an entry keyed by the bare form Name was found. Only that key decides
        ' whether the three new entries are added.
        Dim estado As Boolean = False
        For Each elemento In Doc("configuration")("Usuario")
            If elemento.Name = "add" Then
                If elemento.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    estado = True
                    ' Saved as "1" for maximized and "0" otherwise, matching how Configuraciones
                    ' reads it back.
                    If Me.WindowState = FormWindowState.Maximized Then
                        elemento.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        elemento.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If elemento.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    elemento.Attributes.GetNamedItem("value").Value = Color1
                End If
                If elemento.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    elemento.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        If estado = False Then
            ' After the loop, elemento still refers to the last node visited. The three new
            ' entries are clones of it, so they keep its attributes. They are chained in the order
            ' window state, Color1, Color2, each inserted after the previous one.
            Dim nuevoElemento As Xml.XmlNode = elemento.Clone
            nuevoElemento.Attributes.GetNamedItem("key").Value = Me.Name.ToString
            nuevoElemento.Attributes.GetNamedItem("value").Value = "0"
            Doc("configuration")("Usuario").InsertAfter(nuevoElemento, elemento)
            Dim nuevoElemento1 As Xml.XmlNode = elemento.Clone
            nuevoElemento1.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1"
            nuevoElemento1.Attributes.GetNamedItem("value").Value = Color1
            Doc("configuration")("Usuario").InsertAfter(nuevoElemento1, nuevoElemento)
            Dim nuevoElemento2 As Xml.XmlNode = elemento.Clone
            nuevoElemento2.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2"
            nuevoElemento2.Attributes.GetNamedItem("value").Value = Color2
            Doc("configuration")("Usuario").InsertAfter(nuevoElemento2, nuevoElemento1)
        End If
        ' The whole document is saved back to the same file, so other forms' entries are kept as
        ' they were loaded.
        Doc.Save(Archivo.FullName)
    End Sub
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        ' Character 27 is Escape. This handler is attached to the form's KeyPress in Texto.
        If KeyAscii = 27 Then
            Me.Close()
        End If
    End Sub
    Private Sub ExportarTransaccionesMovil_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Texto must run before Limpiar, because Limpiar clears rows of dtDescripcion, which Texto
        ' creates. Configuraciones runs last so the saved window state and colours are applied
        ' after the captions and defaults.
        Texto()
        Limpiar()
        AsignarEventos(Me)
        Configuraciones()
    End Sub

    Private Sub Limpiar()
        ' Clears any branch rows left from the previous export. The date defaults to yesterday,
        ' for example the day before today when the form opens.
        dtDescripcion.Rows.Clear()
        CheckBox1.Checked = False
        Fecha1.Text = Now.Date.AddDays(-1).ToShortDateString
        Fecha2.Text = ""
        TextBox1.Text = ""
        TextBox2.Text = ""
        Label7.Text = ""
        Label8.Text = ""
        ' Hides the single-date mode's second date. CheckBox1_CheckedChanged shows it again.
        Fecha2.Visible = False
        Label4.Visible = False
        btnCodigo.Focus()
    End Sub

    Private Sub Texto()
        ' Both tables start empty. dtDescripcion is replaced again by MakeTable when an export
        ' runs.
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")
        Label1.Text = "Exportar transacciones de móviles desde EFETE a IXSATOR_INTERCAMBIO"
        Label2.Text = "Seleccione las opciones a exportar"
        Label3.Text = "Fecha Proceso"
        Label4.Text = "Fecha Hasta"
        Label5.Text = "Sucursal Desde"
        Label6.Text = "Sucursal Hasta"
        btnExportar.Text = "&Exportar Transacciones BACK OFFICE MOVILES"
        btnExportar.Font = New Font("Microsoft Sans Serif", 12, FontStyle.Bold)
        btnSalir.Text = "&Salir"
        btnCodigo.Text = "&Código Empresa"
        CheckBox1.Text = "Rango de Fecha"
        Tool1.SetToolTip(btnExportar, "Exportar las transacciones")
        Tool1.SetToolTip(btnSalir, "Salir de Exportar las transacciones")
        AddHandler Me.KeyPress, AddressOf Salir
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked = True Then
            Fecha2.Visible = True
            ' When range mode is switched on, the end date starts equal to the start date, so the
            ' default range covers a single day.
            Fecha2.Text = Fecha1.FechaCadena
            Label3.Text = "Fecha Desde"
            Label4.Visible = True
        Else
            Fecha2.Visible = False
            Fecha2.Text = ""
            Label3.Text = "Fecha Proceso"
            Label4.Visible = False
        End If
    End Sub

    Private Sub btnCodigo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCodigo.Click
        ' Opens the company/branch selection form modally. This form resumes only after that form
        ' closes.
        Dim EmpresaSucursal As New EmpresaSucursal
        EmpresaSucursal.ShowDialog()
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ' The export is attempted only after the filters pass. On success Limpiar resets the form
        ' to yesterday's date in single-date mode.
        If ValidarFiltros() Then
            If ExportarTransacciones() Then
                MessageBox.Show("Se han exportado las transacciones con éxito.", "FINALIZADO", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Limpiar()
            Else
                ' Shown for any False from ExportarTransacciones, including the no-branch case,
                ' which has already shown its own message.
                MessageBox.Show("Ha ocurrido un error. Intente de nuevo.", "ATENCIÓN", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

        End If
    End Sub

    Private Function ExportarTransacciones() As Boolean
        Dim Fecha As String = ""
        Dim hora As String = ""
        ' Builds only the right-hand side of a date comparison, and Exportar_TransaccionPedido
        ' receives it as is. For example, range mode with both dates set gives " between
        ' cast('<d1>' as datetime) and cast('<d2>' as datetime) ". With only the start date set it
        ' gives " >= cast(...)". With both dates empty in range mode, Fecha stays empty.
        If CheckBox1.Checked = True Then

            If Not Fecha1.FechaCadena = "" And Not Fecha2.FechaCadena = "" Then
                Fecha = " between cast('" & Fecha1.FechaCadena & "' as datetime) and cast('" & Fecha2.FechaCadena & "' as datetime) " & vbCrLf
            End If
            If Not Fecha1.FechaCadena = "" And Fecha2.FechaCadena = "" Then
                Fecha = " >= cast('" & Fecha1.FechaCadena & "' as datetime) " & vbCrLf
            End If
            If Fecha1.FechaCadena = "" And Not Fecha2.FechaCadena = "" Then
                Fecha = " <= cast('" & Fecha2.FechaCadena & "' as datetime) " & vbCrLf
            End If
        Else
            ' Single-date mode always produces an equality test. ValidarFiltros has already
            ' rejected an empty Fecha1 in this mode.
            Fecha = " = cast('" & Fecha1.FechaCadena & "' as datetime) " & vbCrLf
        End If

        'Cargar las sucursales 
        Cargar_Sucursal()

        ' An empty table means no branch found a key in CodigoAJ.xml, or the branch query returned
        ' nothing. Nothing is exported in that case.
        If dtDescripcion.Rows.Count = 0 Then
            MessageBox.Show("No existen código de Sucursales.", "ATENCIÓN", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            btnCodigo.Focus()
            Return False
        End If

        'exportar transacciones 
        If Not sentExportar.Exportar_TransaccionPedido(EmpCodigo, dtDescripcion, Fecha, hora) Then
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Dates are compared as dates. Branch numbers are compared as trimmed text, so "10" counts
    ''' as less than "9".
    ''' </summary>
    Private Function ValidarFiltros() As Boolean
        ' In range mode, a blank start or end date is allowed and only the ordering of two filled
        ' dates is checked. A failed check clears Fecha2 so the user re-enters it.
        If CheckBox1.Checked = True Then
            If Not Fecha1.FechaCadena = "" And Not Fecha2.FechaCadena = "" Then
                If Fecha1.FechaDate > Fecha2.FechaDate Then
                    MessageBox.Show("La fecha Desde no puede ser mayor a la fecha Hasta.", "VERIFICAR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Fecha2.Text = ""
                    Fecha2.Focus()
                    Return False
                End If
            End If
        Else
            If Fecha1.FechaCadena = "" Then
                MessageBox.Show("No puede dejar en blanco la Fecha de Transacción.", "VERIFICAR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Fecha1.Focus()
                Return False
            End If
        End If

        ' The order is checked only when both boxes hold text.
        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length > 0 Then
            If TextBox1.Text.Trim > TextBox2.Text.Trim Then
                MessageBox.Show("La Sucursal Desde no puede ser mayor a la Sucursal Hasta.", "VERIFICAR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                TextBox2.Focus()
                Return False
            End If
        End If
        Return True
    End Function

    Private Sub Fecha1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown
        ' Up and Down move focus through the date fields, the branch boxes and the export button,
        ' skipping Fecha2 when range mode is off. Multiply, the keypad asterisk, fills in today's
        ' date.
        Select Case e.KeyCode
            Case Keys.Up
                btnExportar.Focus()
                e.Handled = True
            Case Keys.Down
                If CheckBox1.Checked = True Then
                    Fecha2.Focus()
                Else
                    TextBox1.Focus()
                End If
                e.Handled = True
            Case Keys.Enter
                If CheckBox1.Checked = True Then
                    Fecha2.Focus()
                Else
                    TextBox1.Focus()
                End If
                e.Handled = True
            Case Keys.Multiply
                Fecha1.Text = Now.ToShortDateString
                e.Handled = True
        End Select
    End Sub
    ''' <summary>
    ''' Every navigation key returns focus to Fecha1, because Fecha2 is only visible in range mode.
    ''' </summary>
    Private Sub Fecha2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Fecha1.Focus()
                e.Handled = True
            Case Keys.Down
                Fecha1.Focus()
                e.Handled = True
            Case Keys.Enter
                Fecha1.Focus()
                e.Handled = True
            Case Keys.Multiply
                Fecha2.Text = Now.ToShortDateString
                e.Handled = True
        End Select
    End Sub
    ''' <summary>
    ''' Moving up goes to Fecha2 in range mode and to Fecha1 otherwise, mirroring Fecha1_KeyDown.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case (e.KeyCode)
            Case Keys.Up
                If CheckBox1.Checked = True Then
                    Fecha2.Focus()
                Else
                    Fecha1.Focus()
                End If
                e.Handled = True
            Case Keys.Down
                TextBox2.Focus()
                e.Handled = True
        End Select
    End Sub
    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case (e.KeyCode)
            Case Keys.Up
                TextBox1.Focus()
                e.Handled = True
            Case Keys.Down
                btnExportar.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress

        ' Any character not found in StringCadena is turned into 0 and swallowed. Enter (13) and
        ' asterisk (42) therefore reach their cases only if StringCadena contains them. Other
        ' allowed characters fall through and are typed normally.
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        End If
        Select Case KeyAscii
            Case 13
                TextBox2.Focus()
                e.Handled = True
            Case 42
                ' Asterisk opens the branch lookup. A nonzero Campo_clave_tablas afterwards is
                ' taken as a selection and copied into Tag, the box text and the description
                ' label.
                Buscar_Tabla("SUCURSAL", "DESSUCURSAL", "CODSUCURSAL", "NUMSUCURSAL", "Buscar Sucursal", "", "", "", "", "", "", "", "", "", "", "", "")
                If Not Campo_clave_tablas = 0 Then
                    TextBox1.Tag = Campo_clave_tablas
                    TextBox1.Text = Campo_numero_tablas
                    Label7.Text = Campo_descripcion_tablas
                End If
                e.Handled = True
            Case 0
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        ' Same character filter as TextBox1_KeyPress. Enter here moves on to the export button.
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        End If
        Select Case KeyAscii
            Case 13
                btnExportar.Focus()
                e.Handled = True
            Case 42
                ' Asterisk runs the same branch lookup as TextBox1, filling TextBox2 and Label8.
                Buscar_Tabla("SUCURSAL", "DESSUCURSAL", "CODSUCURSAL", "NUMSUCURSAL", "Buscar Sucursal", "", "", "", "", "", "", "", "", "", "", "", "")
                If Not Campo_clave_tablas = 0 Then
                    TextBox2.Tag = Campo_clave_tablas
                    TextBox2.Text = Campo_numero_tablas
                    Label8.Text = Campo_descripcion_tablas
                End If
                e.Handled = True
            Case 0
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        ' The typed branch number is resolved to its key, which is kept in Tag. A key above zero
        ' then replaces the text with the stored number and fills Label7 with the description. An
        ' unknown number clears both, and blank text resets Tag to 0.
        If TextBox1.Text.Trim.Length > 0 Then
            TextBox1.Tag = funcion.Validar_Tabla("CODSUCURSAL", "SUCURSAL", _
                "NUMSUCURSAL", TextBox1.Text.Trim, EmpCodigo)
            If TextBox1.Tag > 0 Then
                TextBox1.Text = funcion.Descripcion_Tabla("NUMSUCURSAL", "SUCURSAL", _
                      "CODSUCURSAL", TextBox1.Tag, EmpCodigo)
                Label7.Text = funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", _
                      "CODSUCURSAL", TextBox1.Tag, EmpCodigo)
            Else
                Mensaje("No existe el código ingresado.")
                TextBox1.Text = ""
                Label7.Text = ""
            End If
        Else
            TextBox1.Tag = 0
            TextBox1.Text = ""
            Label7.Text = ""
        End If
    End Sub

    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        ' Same resolution as TextBox1_Validated, writing to TextBox2, its Tag and Label8.
        If TextBox2.Text.Trim.Length > 0 Then
            TextBox2.Tag = funcion.Validar_Tabla("CODSUCURSAL", "SUCURSAL", _
                "NUMSUCURSAL", TextBox2.Text.Trim, EmpCodigo)
            If TextBox2.Tag > 0 Then
                TextBox2.Text = funcion.Descripcion_Tabla("NUMSUCURSAL", "SUCURSAL", _
                      "CODSUCURSAL", TextBox2.Tag, EmpCodigo)
                Label8.Text = funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", _
                     "CODSUCURSAL", TextBox2.Tag, EmpCodigo)
            Else
                Mensaje("No existe el código ingresado.")
                TextBox2.Text = ""
                Label8.Text = ""
            End If
        Else
            TextBox2.Tag = 0
            TextBox2.Text = ""
            Label8.Text = ""
        End If
    End Sub

    Private Sub Cargar_Sucursal()
        ' MakeTable first gives a fresh, empty dtDescripcion. The following Clear empties the
        ' previous dtCodigo before the query result replaces it.
        MakeTable()
        dtCodigo.Rows.Clear()
        dtCodigo = sentExportar.Dt_Recorrer_Sucursal(EmpCodigo)
        If dtCodigo.Rows.Count > 0 Then
            Dim i As Integer
            ' For each branch row, CodigoAJ.xml is loaded again and scanned for the key
            ' "SUCURSAL-" plus the trimmed NUMSUCURSAL. For example, NUMSUCURSAL " 12 " looks for
            ' "SUCURSAL-12". Branches without a key add no row, and each matching key adds one
            ' row, so repeated keys give repeated rows.
            For i = 0 To dtCodigo.Rows.Count - 1
                Dim codigo As String = dtCodigo.Rows(i).Item("NUMSUCURSAL")
                Dim enumerador As Xml.XmlNode
                Dim ensam As System.Reflection.Assembly
                Dim archi As IO.FileInfo
                ensam = System.Reflection.Assembly.GetExecutingAssembly()
                archi = New IO.FileInfo(IO.Path.GetDirectoryName(ensam.Location) + "\" + "CodigoAJ.xml")
                Dim docu As New System.Xml.XmlDocument
                docu.Load(archi.FullName)

                For Each enumerador In docu("codigos")
                    If enumerador.Name = "add" Then
                        If enumerador.Attributes.GetNamedItem("key").Value = "SUCURSAL-" & codigo.Trim Then
                            ' An exception while reading a match is shown and the loop continues.
                            ' In that case MakeDataSet is not reached, so that branch gets no row.
                            Try
                                AgregarDetalleNuevo()
                                codSucursalFT = dtCodigo.Rows(i).Item("CODSUCURSAL")
                                codEmpresaAJ = enumerador.Attributes.GetNamedItem("value").Value
                                MakeDataSet()
                            Catch ex As Exception
                                MsgBox(ex.Message)
                            End Try
                        End If
                    End If
                Next
            Next
        End If
        dtCodigo.Dispose()
    End Sub


    Private Sub MakeTable()
        ' A new table is built on every call, so the three-column layout always matches what
        ' MakeDataSet writes.
        dtDescripcion = New DataTable("dtDescripcion")
        dtDescripcion.Clear()
        Dim LIN As New DataColumn("LIN", GetType(Long))
        Dim CODSUCURSAL As New DataColumn("CODSUCURSAL", GetType(String))
        Dim CODEMPRESA As New DataColumn("CODEMPRESA", GetType(String))
        dtDescripcion.Columns.Add(LIN)
        dtDescripcion.Columns.Add(CODSUCURSAL)
        dtDescripcion.Columns.Add(CODEMPRESA)
    End Sub

    Private Sub MakeDataSet()
        Dim rowItem As DataRow
        Dim index As Integer
        ' LIN is 1-based and counts rows in order of addition. Add places the new row last, so
        ' index - 1 addresses it. For example, with two rows present the new row gets LIN 3 and is
        ' written through Rows(2).
        index = dtDescripcion.Rows.Count + 1
        rowItem = dtDescripcion.NewRow
        rowItem("LIN") = index
        dtDescripcion.Rows.Add(rowItem)
        dtDescripcion.Rows(index - 1).Item("CODSUCURSAL") = codSucursalFT
        dtDescripcion.Rows(index - 1).Item("CODEMPRESA") = codEmpresaAJ
    End Sub

    Private Sub AgregarDetalleNuevo()
        ' Resets both values before each match so a row never reuses the previous branch's codes.
        codSucursalFT = ""
        codEmpresaAJ = ""
    End Sub

End Class
