''' <summary>
''' Exports stock rows to a tab-separated text file through three user steps: pick a destination
''' folder, load the rows, then write the file, with asistente showing the hint for each step in
''' Label10. On load, Texto creates the tables and captions, Limpiar resets the inputs, and
''' Configuraciones applies the window state and gradient colours saved in ElriVo.xml; _Closing
''' writes them back. armar_condiciones turns the barcode range, date range and existence option
''' into the shared condiciones text, which cargar_tabla passes with the dates and company code to
''' SentImport.CARGAR_ImportStock, keeping the result in dtDescripcion. Crear_Archivo then writes
''' one line for each qualifying row and, on success, returns the form to the first step.
''' </summary>
Public Class ImportStock

    Private CargarDatos As Boolean = True

    Private SentImport As New SentImport.SentImports

    Private funcionCadena As New Funcion.Cadenas

    Dim dtCodigo As DataTable
    ''' <summary>
    ''' Holds the rows that cargar_tabla loads and Crear_Archivo reads. Texto creates it empty so
    ''' Limpiar can clear it before any load; each load replaces it with the returned table.
    ''' </summary>
    Dim dtDescripcion As DataTable

    ''' <summary>
    ''' Date and time parts filled by generar_fecha, which joins them into FECHA for the output file
    ''' name.
    ''' </summary>
    Dim AA, MM, DD, HH, MIN, SS As String
    Dim FECHA As String
    ''' <summary>
    ''' condiciones is rebuilt by armar_condiciones before each load; every clause starts with "AND
    ''' " and ends with a space, so clauses can be joined directly.
    ''' </summary>
    Dim condiciones, FechaDesde, FechaHasta As String
    Dim cantidad_registros As Integer
    ''' <summary>
    ''' Colour names set only in ColorChanged and written back to ElriVo.xml by _Closing.
    ''' </summary>
    Dim Color1, Color2 As String

    ''' <summary>
    ''' Scratch strings for Crear_Archivo, overwritten for each row; temp12 first holds the row's
    ''' CODIGO and is then reused for the status text.
    ''' </summary>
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
    ''' <summary>
    ''' AUX holds the tab-separated line that Crear_Archivo writes.
    ''' </summary>
    Dim AUX As String

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Private Sub ColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        ' Refresh repaints the gradient at once, because OnPaintBackground reads the colours
        ' straight from the two pickers.
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Paints a diagonal gradient from the top-left colour to the bottom-right colour over the
    ''' whole client area instead of the default background. The empty Catch stops a drawing error
    ''' from escaping the paint; for example, LinearGradientBrush throws on a zero-size rectangle,
    ''' which a minimized form can have.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim BackBrush As Brush = Nothing

        Try
            BackBrush = New Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(BackBrush, Me.ClientRectangle)
        Catch
        Finally
            ' Finally disposes the brush even when FillRectangle fails; the Nothing check covers a
            ' constructor that threw before the brush was assigned.
            If Not BackBrush Is Nothing Then
                BackBrush.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The gradient is stretched over ClientRectangle, so any resize needs a full repaint or the
    ''' old gradient would remain in the newly exposed area.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub


    ''' <summary>
    ''' Reads ElriVo.xml beside the executable. It needs a configuration/Usuario element. Its add
    ''' entries are keyed by form name: the plain name holds "1" for maximized, and the name plus
    ''' Color1 or Color2 holds a colour name.
    ''' </summary>
    Private Sub Configuraciones()
        Dim Doc As New System.Xml.XmlDocument
        Dim Arch As System.IO.FileInfo

        Dim ruta As String = Reflection.Assembly.GetExecutingAssembly.Location
        Arch = New System.IO.FileInfo(System.IO.Path.GetDirectoryName(ruta) & "\ElriVo.xml")

        ' With no resolver, external resources referenced by the file are not fetched while it
        ' loads.
        Doc.XmlResolver = Nothing
        Doc.Load(Arch.FullName)
        ' The indexers return Nothing when configuration or Usuario is missing, and the loop then
        ' throws during _Load. Every add node needs key and value attributes, or GetNamedItem
        ' returns Nothing and reading Value throws.
        For Each Nodo As System.Xml.XmlNode In Doc("configuration")("Usuario")
            If Nodo.Name = "add" Then
                ' For a form named ImportStock the keys matched are ImportStock, ImportStockColor1
                ' and ImportStockColor2. Any value other than "1" for the plain key gives a normal
                ' window.
                If Nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Nodo.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    TopLeftColor.Color = ColorDesdeNombre(Nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    BottomRightColor.Color = ColorDesdeNombre(Nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Mirrors Configuraciones. It loads the file again so that entries for other forms are kept,
    ''' updates only add entries that already exist, never creates missing ones, and saves over the
    ''' same file.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim Doc As New System.Xml.XmlDocument
        Dim Arch As System.IO.FileInfo

        Dim ruta As String = Reflection.Assembly.GetExecutingAssembly.Location
        Arch = New System.IO.FileInfo(System.IO.Path.GetDirectoryName(ruta) & "\ElriVo.xml")

        Doc.XmlResolver = Nothing
        Doc.Load(Arch.FullName)
        For Each Nodo As System.Xml.XmlNode In Doc("configuration")("Usuario")
            If Nodo.Name = "add" Then
                If Nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    ' A minimized form is stored as "0", the same as a normal one.
                    If Me.WindowState = FormWindowState.Maximized Then
                        Nodo.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        Nodo.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    Nodo.Attributes.GetNamedItem("value").Value = Color1
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    Nodo.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        Doc.Save(Arch.FullName)
    End Sub


    ''' <summary>
    ''' Attached to the form's KeyPress in Texto; Escape (27) closes the form, which then runs
    ''' _Closing.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Select Case Asc(e.KeyChar)
            Case 27
                Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Returns the form to step one. It needs dtDescripcion to exist, which is why _Load runs Texto
    ''' first. Selecting Todas leaves one existence option checked, so the existence check in
    ''' validaciones passes after a reset.
    ''' </summary>
    Private Sub Limpiar()

        TextBox1.Tag = 0
        TextBox1.Text = ""
        TextBox2.Text = ""
        TextBox3.Text = ""
        Label2.Text = ""
        Label4.Text = ""
        Label7.Text = ""

        dtDescripcion.Rows.Clear()
        ' Both actions stay off until a destination is chosen and rows are loaded again.
        cmdExportar.Enabled = False
        cmdCargar.Enabled = False

        asistente(1) ' Pasos de la Tarea Asistente..

        TextBox1.Focus()
        ' Both dates restart at today, so after a reset armar_condiciones always adds both date
        ' bounds.
        Fecha1.ResetText()
        Fecha1.Text = Now.ToShortDateString
        Fecha2.ResetText()
        Fecha2.Text = Now.ToShortDateString

        ' The barcode boxes are hidden and empty, so no barcode condition is built unless they are
        ' shown and filled.
        TextBox1.Visible = False
        TextBox2.Visible = False
        RadioButton1.Checked = False
        RadioButton2.Checked = False
        RadioButton3.Checked = True

    End Sub

    ''' <summary>
    ''' Creates the two tables and sets captions and tooltips. It runs once from _Load; running it
    ''' again would attach Salir a second time.
    ''' </summary>
    Private Sub Texto()

        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")

        ' Configuracion de Textos del Formulario

        Label1.Text = "Desde Fecha"
        Label3.Text = "Hasta Fecha"
        Label5.Text = "Exitencia"
        Label8.Text = "Dirección"
        Label9.Text = "Proceso De Exportación de Datos de Stock"

        RadioButton1.Text = "Activas"
        RadioButton2.Text = "Desactiva"
        RadioButton3.Text = "Todas"

        cmddireccion.Text = "&Destino"
        cmdExportar.Text = "&Exportar"
        cmdCancelar.Text = "&Cancelar"
        cmdCargar.Text = "&Cargar"

        Tool1.SetToolTip(Me.cmdExportar, "Generar el Archivo a Exportar")
        Tool1.SetToolTip(Me.cmdCancelar, "Cancela la Operación")
        Tool1.SetToolTip(Me.cmddireccion, "Elija una dirección para el Archivo")
        Tool1.SetToolTip(Me.cmdCargar, "Genera los Registros a Exportar")

        AddHandler Me.KeyPress, AddressOf Salir

    End Sub

    ''' <summary>
    ''' Order matters: Texto creates dtDescripcion before Limpiar clears it, and Configuraciones
    ''' runs last so the saved window state and colours replace the designer values.
    ''' </summary>
    Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Texto() '  Configuracion de Textos..(Nombre de Columnas, Campos y de Paneles)
        Limpiar()

        Principal.AsignarEventos(Me)

        Configuraciones()

    End Sub

    ''' <summary>
    ''' A cancelled folder dialog leaves TextBox3 empty, but generar_nombre_archivo still enables
    ''' Cargar; cmdCargar_Click then rejects the empty path.
    ''' </summary>
    Private Sub cmddireccion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmddireccion.Click
        Call buscar_direccion()

        Call generar_nombre_archivo()

        asistente(2) ' Pasos de la Tarea Asistente..

    End Sub

    Private Sub buscar_direccion()
        With direccion
            .Description = "Seleccione una Direccion para el Archivo"
            .ShowNewFolderButton = True
            .RootFolder = System.Environment.SpecialFolder.Desktop
            ' Cancelling clears any earlier path, so the user must pick a folder again.
            If .ShowDialog = DialogResult.OK Then
                TextBox3.Text = .SelectedPath
            Else
                TextBox3.Text = ""
            End If
        End With
    End Sub

    ''' <summary>
    ''' Appends ImportStock_ plus FECHA, fourteen digits in year, month, day, hour, minute, second
    ''' order, and .txt to the chosen folder. A folder path that already ends in a backslash, such
    ''' as a drive root C:\, gets the name added directly; any other path gets a backslash first.
    ''' </summary>
    Private Sub generar_nombre_archivo()
        generar_fecha()
        If TextBox3.Text.Trim.Length > 0 Then
            If Mid(TextBox3.Text, TextBox3.Text.Trim.Length, 1) = "\" Then
                TextBox3.Text = TextBox3.Text + "ImportStock_" + FECHA + ".txt"
            Else
                TextBox3.Text = TextBox3.Text + "\ImportStock_" + FECHA + ".txt"
            End If
        End If

        ' Enabled even when the path is empty.
        cmdCargar.Enabled = True

    End Sub

    Private Sub cmdCargar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCargar.Click

        ' This checks the text of TextBox3, not the dialog's SelectedPath.
        If TextBox3.Text.Trim <> "" Then
            ' A failed validation stops here without loading, and the step hint stays unchanged.
            If validaciones() Then
                Call armar_condiciones()
                Call cargar_tabla()
            End If
        Else
            Principal.Mensaje("Por Favor Seleccione una dirección de destino para el archivo")
            cmddireccion.Focus()
            Exit Sub

        End If

        ' cmdExportar is enabled only when cargar_tabla found rows; an empty result has already
        ' reset the form through Limpiar.
        If cmdExportar.Enabled Then asistente(3) ' Pasos de la Tarea Asistente..

    End Sub

    ''' <summary>
    ''' Fetches the rows for the current filters. The dates are passed both as separate arguments
    ''' and inside condiciones.
    ''' </summary>
    Private Sub cargar_tabla()

        dtDescripcion.Rows.Clear()

        ' The returned table replaces the one cleared above, so later reads see only the new
        ' result.
        dtDescripcion = SentImport.CARGAR_ImportStock(Principal.EmpCodigo, Fecha1.FechaCadena, Fecha2.FechaCadena, condiciones)

        ' An empty result runs Limpiar, which also clears the chosen path, so the user starts
        ' again from the destination step.
        If dtDescripcion.Rows.Count <= 0 Then
            Principal.Mensaje("No existe registros a exportar..Favor Verifique")
            Call Limpiar()
            Exit Sub
        Else
            cmdExportar.Enabled = True
            cantidad_registros = dtDescripcion.Rows.Count
            Principal.Mensaje(cantidad_registros & " - Registros a Exportar")
        End If


    End Sub

    Private Sub cmdExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportar.Click
        Call Crear_Archivo()

    End Sub

    ''' <summary>
    ''' Writes the loaded rows to the path in TextBox3 using file number 1; OpenMode.Output creates
    ''' the file or overwrites an existing one.
    ''' </summary>
    Private Sub Crear_Archivo()

        asistente(4) ' Pasos de la Tarea Asistente..

        Dim registros As Integer = 0
        Dim codigo_producto As Integer

        Dim i, j As Long
        Try
            FileOpen(1, TextBox3.Text, OpenMode.Output, OpenAccess.Write) ' Abre el Archivo de Salida.

            For i = 0 To ((dtDescripcion.Rows.Count - 1))
                temp12 = dtDescripcion.Rows(i)("CODIGO")
                codigo_producto = CInt(temp12)
                ' Only rows whose CODIGO is between 10000 and 9999999, that is five to seven
                ' digits, are considered. A CODIGO that CInt cannot convert throws and ends the
                ' whole export in the Catch.
                If codigo_producto > 9999 And codigo_producto < 10000000 Then

                    temp01 = dtDescripcion.Rows(i)("CDPRODUCT")    ' Código del Producto.(Importante)

                    temp02 = dtDescripcion.Rows(i)("CDWAREHOUSE") ' Deposito del Producto.(Importante)

                    temp03 = dtDescripcion.Rows(i)("VLMONTHAMOUNT") ' Precio.(Importante)

                    temp04 = dtDescripcion.Rows(i)("SADLOINICIAL")  ' Stock.(Importante)

                    temp05 = dtDescripcion.Rows(i)("VLRECEIVEDQUANTITY") ' Costo.(Importante)

                    temp06 = dtDescripcion.Rows(i)("VLDISPATCHEDQUANTITY") ' Stock Desp.(Importante)

                    ' Commas are written to the file as the decimal mark, but each value is
                    ' switched back to a dot before Val, because Val reads only a dot as the
                    ' decimal point. For example "12.50" is written as "12,50" and Val reads it as
                    ' 12.5.
                    temp03 = temp03.Replace(".", ",")
                    temp04 = temp04.Replace(".", ",")
                    temp05 = temp05.Replace(".", ",")
                    temp06 = temp06.Replace(".", ",")

                    temp03 = temp03.Trim
                    temp04 = temp04.Trim
                    temp05 = temp05.Trim
                    temp06 = temp06.Trim

                    ' Final cost is 0 when the VLRECEIVEDQUANTITY value is zero; otherwise it is
                    ' price times stock, for example 2.5 times 4 gives 10. The number is turned
                    ' into text in the current culture's format.
                    If Val(temp05.Replace(",", ".")) = 0 Then
                        temp09 = 0      ' Costo Final
                    Else
                        temp09 = Val(temp03.Replace(",", ".")) * Val(temp04.Replace(",", "."))
                    End If

                    temp10 = temp05   ' Costo sin IVA

                    ' Takes Now as text and rearranges it to year-month-day. This assumes the
                    ' current culture prints the date first as two-digit day, two-digit month and
                    ' four-digit year, separated by single characters.
                    temp07 = Now
                    temp07 = temp07.Substring(6, 4) & "-" & temp07.Substring(3, 2) & "-" & temp07.Substring(0, 2)

                    temp12 = "ACT"


                    'Para resolver el problema de la exportacion de producto que no tienen codigo de barra

                    ' aqui se valida que los los productos sin codigo de barra o que posea mas de 6 digitos sean exportados
                    ' hacia el sistema destino, por exijencia de su desarrollador, son vacios
                    ' hay que saltar el legistro
                    temp11 = temp04

                    ' A row with negative stock, or whose product code is not five or six
                    ' characters long, is blanked out; the check below then skips it. For example,
                    ' a four-character code or a stock of "-3" produces no line.
                    If Val(temp11.Replace(",", ".")) < 0 Or temp01.Length < 5 Or temp01.Length > 6 Then
                        temp01 = ""
                        temp02 = ""
                        temp03 = ""
                        temp04 = ""
                        temp05 = ""
                        temp06 = ""
                        temp07 = ""
                        temp09 = ""
                        temp12 = ""
                    End If

                    ' Rows from the database with an empty product, warehouse or price are skipped
                    ' here as well.
                    If temp01 <> "" And temp02 <> "" And temp03 <> "" Then

                        ' Field order: product, warehouse, final cost, stock, VLRECEIVEDQUANTITY
                        ' value, VLDISPATCHEDQUANTITY value, date, status. PrintLine adds the line
                        ' break.
                        AUX = temp01 + Chr(9) + temp02 + Chr(9) + temp09 + Chr(9) + temp04 + Chr(9) + temp05 + Chr(9) + temp06 + Chr(9) + temp07 + Chr(9) + temp12

                        j = AUX.Trim.Length

                        PrintLine(1, AUX) ' Escribe una linea en el Archivo...

                        temp02 = ""

                    End If

                End If
            Next
        Catch ex As Exception
            ' Any error, not only a bad path, shows the full exception and then the path message.
            ' The form is not reset, so the loaded rows and path remain; Finally still closes file
            ' 1, and lines written before the error stay in the file.
            MsgBox(ex.ToString)

            Principal.Mensaje("Dirección No Válida")
            Exit Sub
        Finally

            FileClose(1)  ' Cierra el Archivo Abierto
        End Try

        ' Reached only when every row has been processed; Limpiar then disables Exportar, so the
        ' same load cannot be exported twice.
        Principal.Mensaje("Operación Finalizada Exitosamente....!!!")
        Call Limpiar()

    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Call Limpiar()
    End Sub

    ''' <summary>
    ''' Sets the step hint in Label10; any other step number leaves the current text.
    ''' </summary>
    Private Sub asistente(ByVal pasos As Integer)

        Select Case pasos
            Case 1
                Label10.Text = "Seleccione una dirección, haga click en el botón Destino"
            Case 2
                Label10.Text = "Cargue los registros a generar haciendo click en el botón Cargar"
            Case 3
                Label10.Text = "Genere el archivo, haga click en el Botón Exportar"
            Case 4
                Label10.Text = "Atención este paso no tiene reversión."
        End Select
    End Sub

    ''' <summary>
    ''' Builds the filter text from the inputs, using table aliases P and PS. Single quotes in the
    ''' barcodes are doubled so a typed quote stays part of the literal. For example, a Desde of 100
    ''' with an empty Hasta gives "AND P.CODIGOBARRA &gt;= '100' ".
    ''' </summary>
    Private Sub armar_condiciones()

        condiciones = ""

        ' codigo de barra
        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length > 0 Then
            condiciones = condiciones & "AND P.CODIGOBARRA >= '" & TextBox1.Text.Trim.Replace("'", "''") & "' AND P.CODIGOBARRA <= '" & TextBox2.Text.Trim.Replace("'", "''") & "' "
        End If

        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length = 0 Then
            condiciones = condiciones & "AND P.CODIGOBARRA >= '" & TextBox1.Text.Trim.Replace("'", "''") & "' "
        End If

        If TextBox1.Text.Trim.Length = 0 And TextBox2.Text.Trim.Length > 0 Then
            condiciones = condiciones & "AND P.CODIGOBARRA <= '" & TextBox2.Text.Trim.Replace("'", "''") & "' "
        End If

        '##############################

        If Fecha1.Text.Trim.Length <> 0 And Fecha2.Text.Trim.Length <> 0 Then
            condiciones = condiciones & "AND PS.FECGRA >= CAST('" & Fecha1.FechaCadena & "' AS DATETIME) AND PS.FECGRA <= CAST('" & Fecha2.FechaCadena & "' AS DATETIME) "
        End If

        If Fecha1.Text.Trim.Length <> 0 And Fecha2.Text.Trim.Length = 0 Then
            condiciones = condiciones & "AND PS.FECGRA >= CAST('" & Fecha1.FechaCadena & "' AS DATETIME) "
        End If

        If Fecha1.Text.Trim.Length = 0 And Fecha2.Text.Trim.Length <> 0 Then
            condiciones = condiciones & "AND PS.FECGRA <= CAST('" & Fecha2.FechaCadena & "' AS DATETIME) "
        End If

        ' Existencia, as in the Stock export: Activas with stock, Desactiva without; Todas adds no
        ' condition.
        If RadioButton1.Checked Then
            condiciones = condiciones & "AND PS.CANTIDAD > 0 "
        End If
        If RadioButton2.Checked Then
            condiciones = condiciones & "AND PS.CANTIDAD = 0 "
        End If


    End Sub

    ''' <summary>
    ''' Compares barcodes as text, not as numbers: Desde "900" with Hasta "1000" is rejected because
    ''' "9" sorts after "1". A rejected range clears both boxes and their descriptions.
    ''' </summary>
    Public Function validaciones() As Boolean


        'Rango de Codigo Barras
        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length > 0 Then
            If TextBox1.Text.Trim > TextBox2.Text.Trim Then
                Principal.Mensaje("El Hasta no puede ser menor al Desde....Verifique")
                TextBox1.Text = ""
                Label2.Text = ""
                TextBox2.Text = ""
                Label4.Text = ""
                TextBox1.Focus()
                Return False
            End If
        End If

        'Opcion Existencia
        If Me.RadioButton1.Checked = False And Me.RadioButton2.Checked = False And Me.RadioButton3.Checked = False Then
            Principal.Mensaje("Seleccione una opción de Existencia por favor")
            Me.RadioButton1.Focus()
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Up and Down arrows move focus through the fields in form order.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox3.Focus()
            Case Keys.Down
                TextBox2.Focus()
        End Select
    End Sub

    ''' <summary>
    ''' Enter moves on to Hasta. An asterisk opens the product lookup, and the chosen product fills
    ''' the box when Campo_clave_tablas is non-zero; setting KeyAscii to 0 marks the key handled, so
    ''' the asterisk is never typed.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim KeyAscii As Long = Asc(e.KeyChar)
        Select Case KeyAscii
            Case 13 ' ENTER
                TextBox2.Focus()
            Case 42 ' *
                Call Buscar_Tabla("PRODUCTOS", "DESPRODUCTO", "CODPRODUCTO", "CODIGOBARRA", "Buscar Productos", "", "", "", "", "", _
                                "", "", "", "", "", "", "")
                'si selecciona una fila
                If Campo_clave_tablas <> 0 Then
                    Me.TextBox1.Tag = Campo_clave_tablas
                    Me.TextBox1.Text = Campo_numero_tablas
                    Me.Label2.Text = Campo_descripcion_tablas
                End If
                KeyAscii = 0
        End Select
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' The text that descripcion_rango returns for this box and Label2 is shown through
    ''' Principal.Mensaje.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Principal.Mensaje(Principal.funcion.descripcion_rango(TextBox1, Label2, "CODIGOBARRA", "PRODUCTOS", "DESPRODUCTO", Principal.EmpCodigo))
    End Sub

    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox1.Focus()

            Case Keys.Down
                cmddireccion.Focus()

        End Select
    End Sub

    ''' <summary>
    ''' Enter goes to Cargar only once a destination has enabled it; otherwise the user is sent to
    ''' the destination button. An asterisk works as in TextBox1, filling Hasta and Label4.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim KeyAscii As Long = Asc(e.KeyChar)
        Select Case KeyAscii
            Case 13 ' ENTER
                If cmdCargar.Enabled = True Then
                    cmdCargar.Focus()
                Else
                    Principal.Mensaje("Seleccione una direccion")
                    cmddireccion.Focus()
                    Exit Sub
                End If

            Case 42 ' *
                Call Buscar_Tabla("PRODUCTOS", "DESPRODUCTO", "CODPRODUCTO", "CODIGOBARRA", "Buscar Productos", "", "", "", "", "", _
                                "", "", "", "", "", "", "")
                'si selecciona una fila
                If Campo_clave_tablas <> 0 Then
                    Me.TextBox2.Tag = Campo_clave_tablas
                    Me.TextBox2.Text = Campo_numero_tablas
                    Me.Label4.Text = Campo_descripcion_tablas
                End If
                KeyAscii = 0
        End Select
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Principal.Mensaje(Principal.funcion.descripcion_rango(TextBox2, Label4, "CODIGOBARRA", "PRODUCTOS", "DESPRODUCTO", Principal.EmpCodigo))
    End Sub

    ''' <summary>
    ''' Cuts fixed positions from the short date and long time text, so it assumes a two-digit day
    ''' and month, a four-digit year and a two-digit hour, each followed by a one-character
    ''' separator.
    ''' </summary>
    Private Sub generar_fecha()
        'fecha :
        DD = Mid(Now.ToShortDateString, 1, 2)
        MM = Mid(Now.ToShortDateString, 4, 2)
        AA = Mid(Now.ToShortDateString, 7, 4)
        HH = Mid(Now.ToLongTimeString, 1, 2)
        MIN = Mid(Now.ToLongTimeString, 4, 2)
        SS = Mid(Now.ToLongTimeString, 7, 2)

        FECHA = AA & MM & DD & HH & MIN & SS
    End Sub


    ''' <summary>
    ''' Handled stops the date control's own arrow-key behaviour, so the arrows only move focus.
    ''' </summary>
    Private Sub Fecha1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox3.Focus()
                e.Handled = True
            Case Keys.Down
                Fecha2.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub Fecha2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Fecha1.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox3.Focus()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Enter moves on to Fecha2; an asterisk shows the control's Mensaje text through
    ''' Principal.Mensaje.
    ''' </summary>
    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Select Case Asc(e.KeyChar)
            Case 13
                Fecha2.Focus()
            Case 42
                Principal.Mensaje(Fecha1.Mensaje)
        End Select
    End Sub

    ''' <summary>
    ''' Enter goes to the destination path box, completing the Enter chain through the fields.
    ''' </summary>
    Private Sub Fecha2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Select Case Asc(e.KeyChar)
            Case 13
                TextBox3.Focus()
            Case 42
                Principal.Mensaje(Fecha2.Mensaje)
        End Select
    End Sub

End Class
