Imports SentImport
Imports Funcion
Imports System.IO
Imports System.Xml

''' <summary>
''' Form that exports sales order and invoice item rows to a tab-separated text file in three steps:
''' the user picks a folder with Destino, loads rows with Cargar, then writes the file with
''' Exportar. Label10 shows the current step, and the window state and gradient colours are read
''' from ElriVo.xml on Load and written back on closing.
''' </summary>
Public Class ImportOrderItemInvoice
    Private CargarDatos As Boolean = True
    ''' <summary>
    ''' Supplies the export rows: cargar_tabla passes it the company code and the condiciones
    ''' fragment.
    ''' </summary>
    Private SentImport As SentImports = New SentImports
    Private funcionCadena As Cadenas = New Cadenas
    ''' <summary>
    ''' Created in Texto; nothing else in this form reads or fills it.
    ''' </summary>
    Private dtCodigo As DataTable
    ''' <summary>
    ''' Holds the rows loaded by cargar_tabla and written by Crear_Archivo. Texto creates it and
    ''' Limpiar clears it, so Texto must run before the first Limpiar.
    ''' </summary>
    Private dtDescripcion As DataTable

    ''' <summary>
    ''' AA, MM, DD, HH, MIN and SS are filled by generar_fecha only to build FechaArchivo.
    ''' </summary>
    Private AA As String
    Private MM As String
    Private DD As String
    Private HH As String
    Private MIN As String
    Private SS As String
    ''' <summary>
    ''' Date and time digits without separators, in the order year, month, day, hour, minute,
    ''' second. They are appended to the export file name so that each Destino click gives a
    ''' distinct name.
    ''' </summary>
    Private FechaArchivo As String


    ''' <summary>
    ''' SQL fragment that always starts with "AND", or is empty when neither date has text.
    ''' armar_condiciones rebuilds it before every load.
    ''' </summary>
    Private condiciones As String
    Private cantidad_registros As Integer
    ''' <summary>
    ''' Color1 and Color2 hold Color.Name of the two gradient pickers and are what _Closing writes
    ''' back to ElriVo.xml.
    ''' </summary>
    Private FechaDesde, FechaHasta, Color1, Color2 As String

    ''' <summary>
    ''' temp01 to temp16 hold the field values of the row currently being written; each pass of the
    ''' export loop overwrites them. Of these, only temp01 to temp10 are used.
    ''' </summary>
    Private temp01 As String
    Private temp02 As String
    Private temp03 As String
    Private temp04 As String
    Private temp05 As String
    Private temp06 As String
    Private temp07 As String
    Private temp08 As String
    Private temp09 As String
    Private temp10 As String
    Private temp11 As String
    Private temp12 As String
    Private temp13 As String
    Private temp14 As String
    Private temp15 As String
    Private temp16 As String
    ''' <summary>
    ''' One complete tab-separated output line, built and printed once per row.
    ''' </summary>
    Private AUX As String


    ''' <summary>
    ''' Refresh repaints the gradient with the new colour. The names are then stored so that
    ''' _Closing can save them under the form-name keys.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Me.Refresh()

        Color1 = Me.TopLeftColor.Color.Name.ToString
        Color2 = Me.BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Paints the whole client area as a diagonal gradient from the top-left colour to the
    ''' bottom-right colour instead of a flat background. Any exception while painting is caught and
    ''' ignored, and the brush is disposed in Finally.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim br As Brush

        Try
            br = New Drawing2D.LinearGradientBrush(Me.ClientRectangle, Me.TopLeftColor.Color, Me.BottomRightColor.Color, Drawing2D.LinearGradientMode.ForwardDiagonal)

            e.Graphics.FillRectangle(br, Me.ClientRectangle)
        Catch ex As Exception

        Finally
            If (Not br Is Nothing) Then
                br.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The gradient depends on ClientRectangle, so a resize forces a full repaint rather than
    ''' painting only the exposed strip.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Reads ElriVo.xml beside the executing assembly, so a missing or malformed file makes Load
    ''' throw. It only looks at "add" entries under configuration/Usuario whose key is the form
    ''' name, the form name plus "Color1", or the form name plus "Color2".
    ''' </summary>
    Private Sub Configuraciones()

        Dim exePath As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim exePathString As String = exePath.Location

        Dim dir As String
        dir = System.IO.Path.GetDirectoryName(exePathString)

        Dim appConfig As FileInfo = New FileInfo(dir & "\ElriVo.xml")

        Dim doc As XmlDocument = New XmlDocument
        doc.Load(appConfig.FullName)

        Dim nodes As XmlNode

        ' Each "add" entry is checked against all three keys. A window-state value of exactly "1"
        ' maximizes the form, and any other value restores it to normal.
        For Each nodes In doc.Item("configuration").Item("Usuario")
            If nodes.Name = "add" Then
                If nodes.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If nodes.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If

                If nodes.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    ' The stored text is turned into a colour by ColorDesdeNombre and assigned to
                    ' the picker. That assignment goes through the picker's Color property, the
                    ' same property whose change ColorChanged handles.
                    Me.TopLeftColor.Color = ColorDesdeNombre(nodes.Attributes.GetNamedItem("value").Value.ToString)
                End If

                If nodes.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    Me.BottomRightColor.Color = ColorDesdeNombre(nodes.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes state back to the same ElriVo.xml. Only keys already present are updated; no entry
    ''' is ever added. Window state is stored as "1" for maximized and "0" otherwise.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim exePath As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim exePathString As String = exePath.Location

        Dim dir As String
        dir = System.IO.Path.GetDirectoryName(exePathString)

        Dim appConfig As FileInfo = New FileInfo(dir & "\ElriVo.xml")

        Dim doc As XmlDocument = New XmlDocument
        doc.Load(appConfig.FullName)

        Dim nodes As XmlNode

        For Each nodes In doc.Item("configuration").Item("Usuario")
            If nodes.Name = "add" Then
                If nodes.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        nodes.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        nodes.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If

                If nodes.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    ' Color1 and Color2 come from ColorChanged.
                    nodes.Attributes.GetNamedItem("value").Value = Color1
                End If

                If nodes.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    nodes.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        ' Saves the whole document back over the same file, so edits to other entries made since
        ' Load are kept only if they are already in this document.
        doc.Save(appConfig.FullName)
    End Sub

    ''' <summary>
    ''' Escape closes the form. Texto attaches this handler to the form's KeyPress event.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim Tecla As Short
        Tecla = Asc(e.KeyChar)
        Select Case Tecla
            Case Keys.Escape : Me.Close()
        End Select
    End Sub


    ''' <summary>
    ''' Returns the form to step 1. It blanks the customer range and path, empties the loaded rows,
    ''' and disables Cargar and Exportar so that the order must be Destino, Cargar, Exportar again.
    ''' </summary>
    Private Sub Limpiar()
        Me.TextBox1.Tag = 0
        Me.TextBox1.Text = ""
        TextBox2.Text = ""
        TextBox3.Text = ""
        Label2.Text = ""
        Label4.Text = ""
        Label7.Text = ""

        dtDescripcion.Rows.Clear()

        Me.cmdExportar.Enabled = False
        Me.cmdCargar.Enabled = False
        asistente(1)
        Me.TextBox1.Focus()


        ' Both date pickers are reset to today, so armar_condiciones normally receives both
        ' bounds.
        Me.Fecha1.ResetText()
        Me.Fecha1.Text = Now.ToShortDateString
        Me.Fecha2.ResetText()
        Me.Fecha2.Text = Now.ToShortDateString

        ' The customer range boxes are hidden, so the range check in validaciones is usually given
        ' empty text.
        Me.TextBox1.Visible = False
        Me.TextBox2.Visible = False

        Me.RadioButton1.Checked = False
        Me.RadioButton2.Checked = False
        ' Selecting "Todas" satisfies the existence-option check in validaciones without user
        ' action.
        Me.RadioButton3.Checked = True


    End Sub
    ''' <summary>
    ''' Creates both DataTables and sets all captions and tooltips. It must run before Limpiar,
    ''' which clears dtDescripcion.
    ''' </summary>
    Private Sub Texto()
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")

        Me.Label1.Text = "Desde Fecha"
        Me.Label3.Text = "Hasta Fecha"
        Me.Label5.Text = "Exitencia"
        Me.Label8.Text = "Dirección"
        Me.Label9.Text = "Proceso De Exportación de Datos de Pedidos/Ventas"


        Me.RadioButton1.Text = "Activas"
        Me.RadioButton2.Text = "Desactiva"
        Me.RadioButton3.Text = "Todas"
        Me.cmddireccion.Text = "&Destino"

        Me.cmdExportar.Text = "&Exportar"
        Me.cmdCancelar.Text = "&Cancelar"
        Me.cmdCargar.Text = "&Cargar"

        Me.Tool1.SetToolTip(Me.cmdExportar, "Generar el Archivo a Exportar")
        Me.Tool1.SetToolTip(Me.cmdCancelar, "Cancela la Operación")
        Me.Tool1.SetToolTip(Me.cmddireccion, "Elija una dirección para el Archivo")
        Me.Tool1.SetToolTip(Me.cmdCargar, "Genera los Registros a Exportar")

        ' The Escape handler is attached here rather than with Handles.
        AddHandler KeyPress, AddressOf Salir

    End Sub

    ''' <summary>
    ''' Texto, then Limpiar, then Configuraciones. The saved window state and colours are applied
    ''' last, so they override the defaults.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Texto()
        Limpiar()
        AsignarEventos(Me)
        Configuraciones()
    End Sub

    ''' <summary>
    ''' Cargar is enabled and the hint moves to step 2 even if the folder dialog was cancelled.
    ''' </summary>
    Private Sub cmddireccion_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmddireccion.Click
        buscar_direccion()
        generar_nombre_archivo()
        asistente(2)
    End Sub

    Private Sub buscar_direccion()

        Me.direccion.Description = "Seleccione una Direccion para el Archivo"
        Me.direccion.ShowNewFolderButton = True
        Me.direccion.RootFolder = Environment.SpecialFolder.Desktop

        ' On cancel the path is emptied, which cmdCargar_Click later rejects.
        If Me.direccion.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.TextBox3.Text = Me.direccion.SelectedPath
        Else
            Me.TextBox3.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Appends a timestamped file name to the chosen folder. When no folder was chosen, TextBox3
    ''' stays empty but Cargar is still enabled; cmdCargar_Click checks TextBox3 before loading.
    ''' </summary>
    Private Sub generar_nombre_archivo()
        generar_fecha()
        If TextBox3.Text.Trim.Length > 0 Then
            ' Whether or not the path already ends in a backslash, the name is appended with a
            ' leading "\". For example, the folder "C:\Out" becomes
            ' "C:\Out\ImportOrderItemInvoiceItem_" followed by FechaArchivo and ".txt".
            If Mid(TextBox3.Text, TextBox3.Text.Trim.Length, 1) = "\" Then
                TextBox3.Text = TextBox3.Text + "\ImportOrderItemInvoiceItem_" + FechaArchivo + ".txt"
            Else
                TextBox3.Text = TextBox3.Text + "\ImportOrderItemInvoiceItem_" + FechaArchivo + ".txt"
            End If
        End If
        cmdCargar.Enabled = True
    End Sub

    ''' <summary>
    ''' An empty path stops here with a message. Otherwise the checks, the condition building and
    ''' the load run in that order, because cargar_tabla uses the condiciones built just before it.
    ''' </summary>
    Private Sub cmdCargar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCargar.Click

        If Me.TextBox3.Text.Trim <> "" Then

            If validaciones() Then
                armar_condiciones()
                cargar_tabla()
            End If
        Else
            Mensaje("Por Favor Seleccione una dirección de destino para el archivo")
            Me.cmddireccion.Focus()
            Exit Sub
        End If

        ' Exportar is enabled only by a successful load, so the hint advances to step 3 only when
        ' rows were found.
        If Me.cmdExportar.Enabled Then asistente(3)

    End Sub

    Private Sub cargar_tabla()
        dtDescripcion.Rows.Clear()
        ' The rows are replaced by the query result rather than appended to.
        dtDescripcion = SentImport.CARGAR_ImportOrderItemInvoice(EmpCodigo, condiciones)
        If dtDescripcion.Rows.Count > 0 Then
            Me.cmdExportar.Enabled = True
            cantidad_registros = dtDescripcion.Rows.Count
            Mensaje(cantidad_registros & " - Registros a Exportar")
        Else
            ' With no rows the whole form is reset, including the chosen path, and the user must
            ' start again from Destino.
            Mensaje("No existe registros a exportar..Favor Verifique")
            Limpiar()
        End If

    End Sub

    Private Sub cmdExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportar.Click

        Crear_Archivo()

    End Sub

    ''' <summary>
    ''' Writes one line per loaded row through file number 1, and OpenMode.Output replaces any
    ''' existing file at that path. On success the form is reset, and on failure it returns to step
    ''' 3 so the export can be retried.
    ''' </summary>
    Private Sub Crear_Archivo()

        asistente(4)

        Dim c As Integer = 0
        Dim d As Integer
        Dim longitud As Long

        Dim pedi As String

        Dim factura As String


        Try
            FileOpen(1, Me.TextBox3.Text, OpenMode.Output, OpenAccess.Write)

            ' The row loop writes each row's order code, product code and invoice code, plus two
            ' item numbers derived from how rows follow one another.
            For x As Long = 0 To dtDescripcion.Rows.Count - 1

                temp01 = dtDescripcion.Rows(x)("CDORDER")
                temp02 = dtDescripcion.Rows(x)("CDPRODUCT")
                temp07 = dtDescripcion.Rows(x)("CDINVOICE")

                'ITEM FACTURA

                If factura = temp07 Then
                    c = c + 1
                    temp08 = c
                Else
                    ' The invoice item number counts consecutive rows with the same CDINVOICE and
                    ' restarts at 1 whenever the value differs from the previous row. For example,
                    ' invoices F1, F1, F2 give 1, 2, 1.
                    c = 0
                    factura = temp07
                    c = c + 1
                    temp08 = c
                End If

                'ITEM PEDIDO

                If pedi = temp01 Then
                    d = d + 1
                    temp03 = d
                Else
                    ' The order item number uses the same rule with CDORDER. For example, orders
                    ' A, A, B, A give 1, 2, 1, 1, because a repeat that is not adjacent starts
                    ' over.
                    d = 0
                    pedi = temp01
                    d = d + 1
                    temp03 = d
                End If

                temp04 = dtDescripcion.Rows(x)("NRQUANTITY")
                temp05 = dtDescripcion.Rows(x)("VLDISCOUNT")
                temp06 = dtDescripcion.Rows(x)("VlSUBTOTALORDER")

                temp09 = dtDescripcion.Rows(x)("CODVENTAS")
                ' CODVENTAS is replaced by the summed CANTIDADVENTA for that sale in
                ' VENTASDETALLE. SQL STR with width 20 and 0 decimals returns right-aligned text,
                ' which is why temp09 is trimmed below.
                temp09 = funcion.DescripcionRAQUEL_Tabla("STR((SUM(CANTIDADVENTA)),20,0)", "VENTASDETALLE", "CODVENTA", temp09)

                temp10 = dtDescripcion.Rows(x)("VlSUBTOTALINVOICE")

                ' The decimal separator is changed to a comma in the output. For example, "12.50"
                ' is written as "12,50".
                temp05 = temp05.Replace(".", ",")
                temp06 = temp06.Replace(".", ",")
                temp10 = temp10.Replace(".", ",")

                temp04 = temp04.Trim
                temp05 = temp05.Trim
                temp06 = temp06.Trim
                temp09 = temp09.Trim
                temp10 = temp10.Trim

                ' The columns are: order, product, order item number, quantity, discount, order
                ' subtotal, invoice, invoice item number, summed sold quantity, invoice subtotal.
                AUX = temp01 & vbTab & temp02 & vbTab & temp03 & vbTab & temp04 & vbTab & temp05 & vbTab & temp06 & vbTab & temp07 & vbTab & temp08 & vbTab & temp09 & vbTab & temp10
                longitud = AUX.Trim.Length

                PrintLine(1, AUX)

                temp02 = ""
            Next

        Catch ex As Exception
            ' Any failure, including a bad path, shows the exception text and then a path message.
            ' Finally still closes file 1 before Exit Sub returns.
            MsgBox(ex.ToString)
            Mensaje("Dirección No Válida")
            asistente(3)
            Exit Sub
        Finally
            FileClose(1)

        End Try

        Mensaje("Operación Finalizada Exitosamente....!!!")
        Limpiar()

    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Limpiar()
    End Sub

    ''' <summary>
    ''' Maps steps 1 to 4 to hint texts in Label10; any other number leaves the hint unchanged.
    ''' </summary>
    Private Sub asistente(ByVal pasos As Integer)

        Select Case pasos
            Case 1 : Me.Label10.Text = "Seleccione una dirección, haga click en el botón Destino"
            Case 2 : Me.Label10.Text = "Cargue los registros a generar haciendo click en el botón Cargar"
            Case 3 : Me.Label10.Text = "Genere el archivo, haga click en el Botón Exportar"
            Case 4 : Me.Label10.Text = "Atención este paso no tiene reversión."
        End Select

    End Sub

    Private Sub armar_condiciones()

        condiciones = ""


        ' The pickers' text is overwritten with their FechaANSI form. The Substring calls below
        ' expect at least eight characters: four, then two, then two, joined as "xxxx/xx/xx".
        Me.Fecha1.Text = Me.Fecha1.FechaANSI
        Me.Fecha2.Text = Me.Fecha2.FechaANSI

        '*** FECHA DESDE...HASTA 3*

        If Me.Fecha1.Text.Trim.Length <> 0 And Me.Fecha2.Text.Trim.Length <> 0 Then
            Me.FechaDesde = Me.Fecha1.Text.Substring(0, 4) + "/" + Me.Fecha1.Text.Substring(4, 2) + "/" + Me.Fecha1.Text.Substring(6, 2)
            Me.FechaHasta = Me.Fecha2.Text.Substring(0, 4) + "/" + Me.Fecha2.Text.Substring(4, 2) + "/" + Me.Fecha2.Text.Substring(6, 2)
            ' When both dates are set, the range on PR.FECHAPRESUPUESTO includes both ends, and
            ' single quotes in the values are doubled.
            condiciones = condiciones & "AND PR.FECHAPRESUPUESTO >= '" + Replace(FechaDesde, "'", "''") + "' " & " AND" & " PR.FECHAPRESUPUESTO <= '" + Replace(FechaHasta, "'", "''") + "' "
        End If

        If Me.Fecha1.Text.Trim.Length <> 0 And Me.Fecha2.Text.Trim.Length = 0 Then
            ' With only one bound present, the FechaCadena form of that picker is compared after a
            ' SQL CAST to DATETIME.
            condiciones = condiciones & "AND" & " PR.FECHAPRESUPUESTO >= CAST('" & Replace(Me.Fecha1.FechaCadena(), "'", "''") & "' AS DATETIME) "
        End If
        If Me.Fecha1.Text.Trim.Length = 0 And Me.Fecha2.Text.Trim.Length <> 0 Then
            condiciones = condiciones & "AND" & " PR.FECHAPRESUPUESTO <= CAST('" & Replace(Me.Fecha2.FechaCadena(), "'", "''") & "' AS DATETIME) "
        End If

    End Sub

    ''' <summary>
    ''' Returns False and moves the focus to the field at fault on the first failed check. The
    ''' customer numbers are compared as trimmed text, not as numbers.
    ''' </summary>
    Function validaciones() As Boolean

        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length > 0 Then
            If Me.TextBox1.Text.Trim > Me.TextBox2.Text.Trim Then
                Mensaje("El Hasta no puede ser menor al Desde....Verifique")
                Me.TextBox1.Text = ""
                Me.Label2.Text = ""
                Me.TextBox2.Text = ""
                Me.Label4.Text = ""
                Me.TextBox1.Focus()
                Return False
            End If
        End If

        If Me.RadioButton1.Checked = False And Me.RadioButton2.Checked = False And Me.RadioButton3.Checked = False Then
            Mensaje("Seleccione una opción de Existencia por favor")
            Me.RadioButton1.Focus()
            Return False
        Else
            Return True
        End If

    End Function

    Private Sub TextBox1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up : Me.TextBox3.Focus()
            Case Keys.Down : Me.TextBox2.Focus()
        End Select
    End Sub

    Private Sub TextBox1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress

        Dim KeyCodigo As Long = Asc(e.KeyChar)

        ' Enter moves to the upper bound of the range.
        If KeyCodigo = Keys.Enter Then
            Me.TextBox2.Focus()
        End If

        ' Key code 42 opens the client search. Its result is copied only when Campo_clave_tablas
        ' is nonzero, that is, when a client was picked.
        If KeyCodigo = 42 Then
            Buscar_Tabla("CLIENTES", "APELLIDO", "CODCLIENTE", "NUMCLIENTE", "Buscar Clientes", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas <> 0 Then
                TextBox1.Tag = Campo_clave_tablas
                TextBox1.Text = Campo_numero_tablas
                Label2.Text = Campo_descripcion_tablas
            End If
            ' Zeroing the code makes the handler below mark the key as handled, so the character
            ' never reaches the box.
            KeyCodigo = 0
        End If

        If KeyCodigo = 0 Then e.Handled = True

    End Sub

    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        ' Whatever descripcion_rango returns for the typed client number is shown through Mensaje.
        Mensaje(funcion.descripcion_rango(Me.TextBox1, Me.Label2, "NUMCLIENTE", "CLIENTES", "APELLIDO", EmpCodigo))
    End Sub


    Private Sub TextBox2_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up : Me.TextBox1.Focus()
            Case Keys.Down : Me.cmddireccion.Focus()

        End Select
    End Sub

    Private Sub TextBox2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim KeyCodigo As Long = Asc(e.KeyChar)

        If KeyCodigo = Keys.Enter Then
            ' Cargar is enabled only after Destino has been used, so until then Enter sends the
            ' user to the folder button instead.
            If CmdCargar.Enabled = True Then
                CmdCargar.Focus()
            Else
                Mensaje("Seleccione una direccion")
                Me.cmddireccion.Focus()
            End If

        End If
        If KeyCodigo = 42 Then

            Buscar_Tabla("CLIENTES", "APELLIDO", "CODCLIENTE", "NUMCLIENTE", "Buscar Clientes", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas <> 0 Then
                TextBox2.Tag = Campo_clave_tablas
                TextBox2.Text = Campo_numero_tablas
                Label4.Text = Campo_descripcion_tablas
            End If
            KeyCodigo = 0
        End If

        If KeyCodigo = 0 Then e.Handled = True

    End Sub

    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Mensaje(funcion.descripcion_rango(Me.TextBox2, Me.Label4, "NUMCLIENTE", "CLIENTES", "APELLIDO", EmpCodigo))
    End Sub


    ''' <summary>
    ''' Takes digits at fixed positions from the current short date and long time. The positions
    ''' assume a day-month-year date with a four-digit year and two-digit time parts, each separated
    ''' by one character; a different regional format would mix up the digits.
    ''' </summary>
    Private Sub generar_fecha()

        'GENERACION DEL NOMBRE DEL ARCHIVO SEGUN LA FECHA

        DD = Mid(Now.ToShortDateString, 1, 2)
        MM = Mid(Now.ToShortDateString, 4, 2)
        AA = Mid(Now.ToShortDateString, 7, 4)
        HH = Mid(Now.ToLongTimeString, 1, 2)
        MIN = Mid(Now.ToLongTimeString, 4, 2)
        SS = Mid(Now.ToLongTimeString, 7, 2)
        FechaArchivo = AA & MM & DD & HH & MIN & SS

    End Sub

    Private Sub Fecha1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown
        Select Case e.KeyCode
            ' Setting Handled stops the picker from also acting on the arrow key.
            Case Keys.Up : Me.TextBox3.Focus() : e.Handled = True
            Case Keys.Down : Me.Fecha2.Focus() : e.Handled = True
        End Select
    End Sub

    Private Sub Fecha2_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up : Me.Fecha1.Focus() : e.Handled = True
            Case Keys.Down : Me.TextBox3.Focus() : e.Handled = True
        End Select
    End Sub

    Private Sub Fecha1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim Tecla As Short
        Tecla = Asc(e.KeyChar)
        Select Case Tecla
            Case Keys.Enter : Me.Fecha2.Focus()
            ' Key code 42 shows the picker's own Mensaje text instead of typing the character.
            Case 42 : Mensaje(Me.Fecha1.Mensaje)
        End Select

    End Sub

    Private Sub Fecha2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim Tecla As Short
        Tecla = Asc(e.KeyChar)
        Select Case Tecla
            ' Enter from the second date goes to the path box, closing the keyboard loop through
            ' Fecha1's Up key.
            Case Keys.Enter : Me.TextBox3.Focus()
            Case 42 : Mensaje(Me.Fecha2.Mensaje)
        End Select

    End Sub

End Class
