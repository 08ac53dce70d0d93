' A form that exports product stock to a text file, one fixed-layout line per stock row. The user
' picks a destination folder, which becomes a timestamped file path in TextBox3. They then narrow
' the rows by a product barcode range (TextBox1 to TextBox2), a branch range (TextBox5 to
' TextBox4) and a quantity option. Cargar validates these fields, builds the filter text in
' condiciones and loads the rows into dtDescripcion, and Exportar writes that table to the path.
' The buttons are enabled in that order and asistente shows the hint for each step; the window
' state and gradient colours are read from and written back to ElriVo.xml.
Imports System.IO
Public Class Stock
    Dim CargarDatos As Boolean = True

    ''' <summary>
    ''' Source of the export rows: cargar_tabla passes it the company code and the condiciones
    ''' fragment and takes the DataTable it returns.
    ''' </summary>
    Private SentStock As New SentStock.Stock
    Dim dtCodigo As DataTable
    ''' <summary>
    ''' Created in Texto and replaced by cargar_tabla with each load. Crear_Archivo reads its
    ''' columns CODIGOSAP, CODPRODUCTO, EAN13, CANTIDAD and FECHAINV, and Limpiar empties it.
    ''' </summary>
    Dim dtDescripcion As DataTable

    ''' <summary>
    ''' Text slices filled by generar_fecha from the current date and time; FECHA joins them into
    ''' the timestamp used in the file name.
    ''' </summary>
    Dim AA As String
    Dim MM As String
    Dim DD As String
    Dim HH As String
    Dim MIN As String
    Dim FECHA As String

    ''' <summary>
    ''' SQL filter text rebuilt by armar_condiciones before every load. Each piece it adds begins
    ''' with "AND ".
    ''' </summary>
    Dim condiciones As String
    ''' <summary>
    ''' Row count of the last load that found rows, shown to the user in cargar_tabla.
    ''' </summary>
    Dim cantidad_registros As Integer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Names of the two gradient colours as captured by ColorChanged; _Closing writes these strings
    ''' back to ElriVo.xml.
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String
    ''' <summary>
    ''' Per-row scratch values for Crear_Archivo: temp01–temp03 and temp08 hold column text, and
    ''' temp04–temp07 hold the quantity and its formatted parts.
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
    ''' The assembled output line for the current row in Crear_Archivo.
    ''' </summary>
    Dim AUX As String

    ''' <summary>
    ''' Repaints the gradient at once and records the new colour names so that closing the form
    ''' stores them.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
             Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Paints the whole client area as a diagonal gradient from TopLeftColor to BottomRightColor
    ''' instead of a flat background.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim Brush As System.Drawing.Brush
        ' LinearGradientBrush throws for a client rectangle with zero width or height, as when the
        ' form is minimised. The empty Catch then skips painting, which is why Brush may still be
        ' Nothing in Finally.
        Try
            Brush = New System.Drawing.Drawing2D.LinearGradientBrush( _
                    Me.ClientRectangle, _
                    TopLeftColor.Color, _
                    BottomRightColor.Color, _
                    System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(Brush, Me.ClientRectangle)
        Catch
        Finally
            If Not Brush Is Nothing Then
                Brush.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' A resize only invalidates the newly exposed area, so the form is refreshed in full to
    ''' stretch the gradient over the new size.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Reads ElriVo.xml from the executable's folder. A missing or malformed file makes Load throw
    ''' here.
    ''' </summary>
    Private Sub Configuraciones()
        Dim CurrentAssembly As System.Reflection.Assembly
        CurrentAssembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim FileLocation As String = CurrentAssembly.Location
        Dim XMLFileName As String = FileLocation, XMLFile As System.IO.FileInfo
        XMLFileName = System.IO.Path.GetDirectoryName(FileLocation)
        XMLFile = New System.IO.FileInfo(XMLFileName & _
          "\ElriVo.xml")
        Dim XmlDoc As System.Xml.XmlDocument
        XmlDoc = New System.Xml.XmlDocument
        ' With no resolver, external references in the file, such as a DTD, are not fetched.
        XmlDoc.XmlResolver = Nothing
        XmlDoc.Load(XMLFile.FullName)
        Dim XmlNode As System.Xml.XmlNode
        For Each XmlNode In XmlDoc("configuration")("Usuario")
            If XmlNode.Name = "add" Then
                ' An entry whose key equals the form's Name holds the window state: "1" maximises
                ' the form, and any other value gives a normal window.
                If XmlNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If XmlNode.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If XmlNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    ' ColorDesdeNombre returns a colour whose ARGB value is zero for a name it does
                    ' not know.
                    TopLeftColor.Color = ColorDesdeNombre(XmlNode.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If XmlNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    BottomRightColor.Color = ColorDesdeNombre(XmlNode.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Writes the same entries back to ElriVo.xml. Keys not already in the file are not added.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim CurrentAssembly As System.Reflection.Assembly
        CurrentAssembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim FileLocation As String = CurrentAssembly.Location
        Dim XMLFileName As String = FileLocation, XMLFile As System.IO.FileInfo
        XMLFileName = System.IO.Path.GetDirectoryName(FileLocation)
        XMLFile = New System.IO.FileInfo(XMLFileName & _
          "\ElriVo.xml")
        Dim XmlDoc As System.Xml.XmlDocument
        XmlDoc = New System.Xml.XmlDocument
        XmlDoc.XmlResolver = Nothing
        XmlDoc.Load(XMLFile.FullName)
        Dim XmlNode As System.Xml.XmlNode
        For Each XmlNode In XmlDoc("configuration")("Usuario")
            If XmlNode.Name = "add" Then
                If XmlNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    ' Stores "1" for a maximised window and "0" for any other state, the same
                    ' values Configuraciones reads.
                    If WindowState = FormWindowState.Maximized Then
                        XmlNode.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        XmlNode.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                ' Color1 and Color2 come only from ColorChanged, so they carry the values
                ' ColorChanged captured during this session.
                If XmlNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    XmlNode.Attributes.GetNamedItem("value").Value = Color1
                End If
                If XmlNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    XmlNode.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        ' The file is rewritten in place with only the existing entries changed.
        XmlDoc.Save(XMLFile.FullName)
    End Sub
    ''' <summary>
    ''' Attached to the form's KeyPress in Texto; character code 27 (Escape) closes the form.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Select Case Asc(e.KeyChar)
            Case 27
                Me.Close()
        End Select
    End Sub
    ''' <summary>
    ''' Returns the form to step 1. It clears every filter, the path, the lookup labels and the
    ''' loaded rows, disables both action buttons and unchecks the quantity options, so validaciones
    ''' will ask for a new choice.
    ''' </summary>
    Private Sub Limpiar()
        TextBox1.Tag = 0
        TextBox1.Text = ""
        TextBox2.Text = ""
        TextBox5.Text = ""
        TextBox4.Text = ""
        TextBox3.Text = ""
        Label2.Text = ""
        Label4.Text = ""
        Label12.Text = ""
        Label6.Text = ""
        Label7.Text = ""
        ' dtDescripcion must already exist, so Texto has to run before the first call.
        dtDescripcion.Rows.Clear()
        cmdExportar.Enabled = False
        cmdCargar.Enabled = False
        asistente(1)
        TextBox1.Focus()
        RadioButton1.Checked = False
        RadioButton2.Checked = False
        RadioButton3.Checked = False
    End Sub
    ''' <summary>
    ''' Creates the two DataTables and sets the captions and tooltips. It also attaches the Escape
    ''' handler, once per Load.
    ''' </summary>
    Private Sub Texto()
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")
        Label1.Text = "Desde Producto"
        Label3.Text = "Hasta Producto"
        Label13.Text = "Desde Sucursal"
        Label11.Text = "Hasta Sucursal"
        Label5.Text = "Exitencia"
        Label8.Text = "Dirección"
        Label9.Text = "Proceso De Exportación de Existencia de Productos"
        RadioButton1.Text = "Mayor a Cero"
        RadioButton2.Text = "Igual a Cero"
        RadioButton3.Text = "Todos"
        cmddireccion.Text = "&Destino"
        cmdExportar.Text = "&Exportar"
        cmdCancelar.Text = "&Cancelar"
        cmdCargar.Text = "&Cargar"
        Tool1.SetToolTip(cmdExportar, "Generar el Archivo a Exportar")
        Tool1.SetToolTip(cmdCancelar, "Cancela la Operación")
        Tool1.SetToolTip(cmddireccion, "Elija una dirección para el Archivo")
        Tool1.SetToolTip(cmdCargar, "Genera los Registros a Exportar")
        AddHandler KeyPress, AddressOf Salir
    End Sub
    ''' <summary>
    ''' Texto runs first because Limpiar clears dtDescripcion, which Texto creates; the settings
    ''' from ElriVo.xml are applied last.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Texto()
        Limpiar()
        AsignarEventos(Me)
        Configuraciones()
    End Sub
    ''' <summary>
    ''' Each click picks a folder again and regenerates the timestamped file name, then moves the
    ''' hint to step 2.
    ''' </summary>
    Private Sub cmddireccion_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmddireccion.Click
        buscar_direccion()
        generar_nombre_archivo()
        asistente(2)
    End Sub
    Private Sub buscar_direccion()
        direccion.Description = "Seleccione una Direccion para el Archivo"
        direccion.ShowNewFolderButton = True
        direccion.RootFolder = Environment.SpecialFolder.Desktop
        ' A cancelled dialog empties TextBox3, and generar_nombre_archivo then leaves it empty.
        If direccion.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TextBox3.Text = direccion.SelectedPath
        Else
            TextBox3.Text = ""
        End If
    End Sub
    Private Sub generar_nombre_archivo()
        generar_fecha()
        If TextBox3.Text.Trim.Length > 0 Then
            ' Checks the last character so that exactly one backslash separates folder and file
            ' name. A drive root path already ends in "\" and is used as is, while any other
            ' folder gets one added.
            If Mid(TextBox3.Text, TextBox3.Text.Trim.Length, 1) = "\" Then
                TextBox3.Text = TextBox3.Text & Principal.codigodistribuidor & "sto" & FECHA & ".txt"
            Else
                TextBox3.Text = TextBox3.Text & "\" & Principal.codigodistribuidor & "sto" & FECHA & ".txt"
            End If
        End If
        ' Enabled even when the folder dialog was cancelled. cmdCargar_Click checks
        ' the destination path before loading.
        cmdCargar.Enabled = True
    End Sub
    ''' <summary>
    ''' Takes fixed character positions: 1–2, 4–5 and 7–10 of the short date and 1–2 and 4–5 of the
    ''' long time. The slices line up only with a culture that writes a two-digit day and month, a
    ''' four-digit year and a two-digit hour.
    ''' </summary>
    Private Sub generar_fecha()
        DD = Mid(Now.ToShortDateString, 1, 2)
        MM = Mid(Now.ToShortDateString, 4, 2)
        AA = Mid(Now.ToShortDateString, 7, 4)
        HH = Mid(Now.ToLongTimeString, 1, 2)
        MIN = Mid(Now.ToLongTimeString, 4, 2)
        ' Year, month, day, hour and minute run together with no separators, so with full-width
        ' fields FECHA is 4+2+2+2+2 = 12 characters.
        FECHA = AA & MM & DD & HH & MIN
    End Sub
    Private Sub cmdCargar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCargar.Click
        ' Tests the text in TextBox3, not the dialog's path.
        If TextBox3.Text.Trim <> "" Then
            If validaciones() Then
                armar_condiciones()
                cargar_tabla()
            End If
        Else
            Mensaje("Por Favor Seleccione una dirección de destino para el archivo")
            cmddireccion.Focus()
            Exit Sub
        End If
        ' cmdExportar stays enabled from the last load that found rows until Limpiar runs, and
        ' only then is the step 3 hint shown.
        If cmdExportar.Enabled Then asistente(3)
    End Sub
    ''' <summary>
    ''' Replaces the loaded rows with a fresh query. If there are no rows, the user is told and the
    ''' whole form is reset, losing the filters and the path.
    ''' </summary>
    Private Sub cargar_tabla()
        dtDescripcion.Rows.Clear()
        dtDescripcion = SentStock.CARGAR_DATOS(EmpCodigo, condiciones)
        If dtDescripcion.Rows.Count <= 0 Then
            Call Mensaje("No existe registros a exportar..Favor Verifique")
            Call Limpiar()
        Else
            cmdExportar.Enabled = True
            cantidad_registros = dtDescripcion.Rows.Count
            Mensaje(cantidad_registros & " - " & "Registros a Exportar")
        End If
    End Sub
    Private Sub cmdExportar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExportar.Click
        Crear_Archivo()
    End Sub
    ''' <summary>
    ''' Writes one line per loaded row to the path in TextBox3. The line is CODIGOSAP, CODPRODUCTO
    ''' and EAN13 as read, then a 20-character quantity, then FECHAINV, with no separators. Only the
    ''' quantity is padded.
    ''' </summary>
    Private Sub Crear_Archivo()
        Dim LARGO As Integer = 0
        Dim temp00 As Long = 0
        asistente(4)
        Try
            ' Output mode creates the file or overwrites an existing one; file number 1 is shared
            ' with PrintLine and FileClose below.
            FileOpen(1, TextBox3.Text, OpenMode.Output, OpenAccess.Write)
            For I As Long = 0 To dtDescripcion.Rows.Count - 1
                temp01 = dtDescripcion.Rows(I)("CODIGOSAP")
                temp02 = dtDescripcion.Rows(I)("CODPRODUCTO")
                temp03 = dtDescripcion.Rows(I)("EAN13")
                temp04 = dtDescripcion.Rows(I)("CANTIDAD")
                ' Fractional part of the quantity as text: for 12.5 this gives "0.5", and for a
                ' whole 12 it gives "0".
                temp05 = CDec(temp04) - Int(CDec(temp04))
                temp06 = Int(temp04)

                If temp05.Trim.Length > 2 Then
                    ' Text such as "0.5" gets a zero added and then takes the two characters after
                    ' "0.", which gives "50"; for "0.345" it gives "34", so digits past the second
                    ' are cut off.
                    temp05 = (temp05 & "0").Substring(2, 2)
                Else
                    ' The whole-number case "0" has length 1 and is padded to "00".
                    For J As Long = 1 To 2 - temp05.Trim.Length
                        temp05 = temp05 & "0"
                    Next

                End If

                ' Pads the integer part on the left with zeros to 18 characters, so 12 becomes
                ' "000000000000000012".
                For J As Long = 1 To 18 - temp06.Trim.Length
                    temp06 = "0" & temp06
                Next

                ' 18 integer digits followed by 2 decimal digits, with no separator: 12.5 becomes
                ' "00000000000000001250".
                temp07 = temp06 & temp05

                'Fecha Inventario 
                temp08 = dtDescripcion.Rows(I)("FECHAINV")
                LARGO = temp01.Length
                LARGO = temp02.Length
                LARGO = temp03.Length
                LARGO = temp04.Length
                LARGO = temp05.Length
                LARGO = temp06.Length
                LARGO = temp07.Length
                LARGO = temp08.Length
                AUX = temp01 & temp02 & temp03 & temp07 & temp08
                temp00 = AUX.Trim.Length
                ' PrintLine adds a line break after each record.
                PrintLine(1, AUX)
                temp02 = ""
                temp04 = ""
            Next
        Catch exc As Exception
            MsgBox(exc.ToString)
            Call Mensaje("Dirección No Válida")
            Exit Sub
        Finally
            FileClose(1)
        End Try
        Call Mensaje("Operación Finalizada Exitosamente....!!!")
        ' Only a complete write reaches this point, and the form then returns to step 1.
        Call Limpiar()
    End Sub
    Private Sub cmdCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Limpiar()
    End Sub
    ''' <summary>
    ''' Sets the hint label for wizard steps 1–4; any other value leaves the text unchanged.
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
    ''' Each bound is added only when its box has text, so one side of a range may be left open.
    ''' Example: from-product "100" and the first option give "AND PRO.CODIGOBARRA &gt;= '100' AND
    ''' PS.CANTIDAD &gt; 0 ".
    ''' </summary>
    Private Sub armar_condiciones()
        condiciones = ""
        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length > 0 Then
            ' Each single quote in the input is doubled so that it stays inside the quoted SQL
            ' literal; O'B becomes 'O''B'.
            condiciones = condiciones & "AND PRO.CODIGOBARRA >= '" & TextBox1.Text.Trim.Replace("'", "''") & "' AND PRO.CODIGOBARRA <= '" & TextBox2.Text.Trim.Replace("'", "''") & "' "
        End If
        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length = 0 Then
            condiciones = condiciones & "AND PRO.CODIGOBARRA >= '" & TextBox1.Text.Trim.Replace("'", "''") & "' "
        End If
        If TextBox1.Text.Trim.Length = 0 And TextBox2.Text.Trim.Length > 0 Then
            condiciones = condiciones & "AND PRO.CODIGOBARRA <= '" & TextBox2.Text.Trim.Replace("'", "''") & "' "
        End If
        If TextBox5.Text.Trim.Length > 0 And TextBox4.Text.Trim.Length > 0 Then
            condiciones = condiciones & "AND S.NUMSUCURSAL >= '" & TextBox5.Text.Trim.Replace("'", "''") & "' AND S.NUMSUCURSAL <= '" & TextBox4.Text.Trim.Replace("'", "''") & "'"
        End If
        If TextBox5.Text.Trim.Length > 0 And TextBox4.Text.Trim.Length = 0 Then
            condiciones = condiciones & "AND S.NUMSUCURSAL >= '" & TextBox5.Text.Trim.Replace("'", "''") & "'"
        End If
        If TextBox5.Text.Trim.Length = 0 And TextBox4.Text.Trim.Length > 0 Then
            condiciones = condiciones & "AND S.NUMSUCURSAL <= '" & TextBox4.Text.Trim.Replace("'", "''") & "'"
        End If
        ' The three options add quantity greater than zero, equal to zero, or zero and above.
        If RadioButton1.Checked = True Then
            condiciones = condiciones & "AND PS.CANTIDAD > 0 "
        End If
        If RadioButton2.Checked = True Then
            condiciones = condiciones & "AND PS.CANTIDAD = 0 "
        End If
        If RadioButton3.Checked = True Then
            condiciones = condiciones & "AND PS.CANTIDAD >= 0"
        End If
    End Sub
    ''' <summary>
    ''' Checks in order the product range, the branch range and the quantity option, and stops at
    ''' the first failure. It clears the failing pair of boxes and their labels and moves focus
    ''' there before returning False.
    ''' </summary>
    Public Function validaciones() As Boolean
        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length > 0 Then
            ' This is a string comparison, not a numeric one, so "9" > "10" holds and that pair is
            ' rejected.
            If TextBox1.Text.Trim > TextBox2.Text.Trim Then
                Mensaje("El Hasta no puede ser menor al Desde....Verifique")
                TextBox1.Text = ""
                Label2.Text = ""
                TextBox2.Text = ""
                Label4.Text = ""
                TextBox1.Focus()
                Return False
            End If
        End If
        If TextBox5.Text.Trim.Length > 0 And TextBox4.Text.Trim.Length > 0 Then
            If TextBox5.Text.Trim > TextBox4.Text.Trim Then
                Mensaje("El Hasta no puede ser menos al Desde....Verifique")
                TextBox5.Text = ""
                Label12.Text = ""
                TextBox4.Text = ""
                Label6.Text = ""
                TextBox5.Focus()
                Return False
            End If
        End If
        If RadioButton1.Checked = False And RadioButton2.Checked = False And RadioButton3.Checked = False Then
            Mensaje("Seleccione una opción de Existencia por favor")
            RadioButton1.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Up and Down move along the field chain TextBox3, TextBox1, TextBox2, TextBox5, TextBox4; the
    ''' other KeyDown handlers follow the same chain.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox3.Focus()
            Case Keys.Down
                TextBox2.Focus()
        End Select
    End Sub
    ''' <summary>
    ''' Enter (13) moves to the next field. An asterisk (42) opens the product search, and setting
    ''' KeyAscii to 0 marks the key handled so the asterisk is not typed.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim KeyAscii As Long = Asc(e.KeyChar)
        If KeyAscii = 13 Then
            TextBox2.Focus()
        End If
        If KeyAscii = 42 Then
            Call Buscar_Tabla("PRODUCTOS", "DESPRODUCTO", "CODPRODUCTO", "CODIGOBARRA", "Buscar Productos", "", "", "", "", "", "", "", "", "", "", "", "")
            ' A key of 0 means the search returned nothing, so the box, its Tag and its label are
            ' left as they were.
            If Campo_clave_tablas <> 0 Then
                TextBox1.Tag = Campo_clave_tablas
                TextBox1.Text = Campo_numero_tablas
                Label2.Text = Campo_descripcion_tablas
            End If
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Passes the box, its label, the barcode column, the table, the description column and the
    ''' company code to funcion.descripcion_rango, and shows the text it returns.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Mensaje(funcion.descripcion_rango(TextBox1, Label2, "CODIGOBARRA", "PRODUCTOS", "DESPRODUCTO", EmpCodigo))
    End Sub
    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox1.Focus()
            Case Keys.Down
                TextBox5.Focus()
        End Select
    End Sub
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim KeyAscii As Long = Asc(e.KeyChar)
        If KeyAscii = 13 Then
            TextBox5.Focus()
        End If
        If KeyAscii = 42 Then
            Call Buscar_Tabla("PRODUCTOS", "DESPRODUCTO", "CODPRODUCTO", "CODIGOBARRA", "Buscar Producto", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas <> 0 Then
                TextBox2.Tag = Campo_clave_tablas
                TextBox2.Text = Campo_numero_tablas
                Label4.Text = Campo_descripcion_tablas
            End If
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then e.Handled = True
    End Sub
    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Mensaje(funcion.descripcion_rango(TextBox2, Label4, "CODIGOBARRA", "PRODUCTOS", "DESPRODUCTO", EmpCodigo))
    End Sub
    ''' <summary>
    ''' Enter on the last filter goes to Cargar only after a destination has been chosen, since
    ''' generar_nombre_archivo is what enables that button. Otherwise it sends the user to the
    ''' Destino button.
    ''' </summary>
    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
        Dim KeyAscii As Long = Asc(e.KeyChar)
        If KeyAscii = 13 Then
            If cmdCargar.Enabled = True Then
                cmdCargar.Focus()
            Else
                Mensaje("Seleccione una direccion")
                cmddireccion.Focus()
            End If
        End If
        If KeyAscii = 42 Then
            ' Same lookup as for products, but against SUCURSAL keyed by NUMSUCURSAL, which
            ' armar_condiciones compares for the branch range.
            Call Buscar_Tabla("SUCURSAL", "DESSUCURSAL", "CODSUCURSAL", "NUMSUCURSAL", "Buscar Sucursal", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas <> 0 Then
                TextBox4.Tag = Campo_clave_tablas
                TextBox4.Text = Campo_numero_tablas
                Label6.Text = Campo_descripcion_tablas
            End If
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
    Private Sub TextBox4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox4.Validated
        Mensaje(funcion.descripcion_rango(TextBox4, Label6, "NUMSUCURSAL", "SUCURSAL", "DESSUCURSAL", EmpCodigo))
    End Sub
    ''' <summary>
    ''' Last field in the chain, so only Up is handled.
    ''' </summary>
    Private Sub TextBox4_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox4.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox5.Focus()
        End Select
    End Sub
    Private Sub TextBox5_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox5.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox2.Focus()
            Case Keys.Down
                TextBox4.Focus()
        End Select
    End Sub
    Private Sub TextBox5_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox5.KeyPress
        Dim KeyAscii As Long = Asc(e.KeyChar)
        If KeyAscii = 13 Then
            TextBox4.Focus()
        End If
        If KeyAscii = 42 Then
            Call Buscar_Tabla("SUCURSAL", "DESSUCURSAL", "CODSUCURSAL", "NUMSUCURSAL", "Buscar Sucursal", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas <> 0 Then
                TextBox5.Tag = Campo_clave_tablas
                TextBox5.Text = Campo_numero_tablas
                Label12.Text = Campo_descripcion_tablas
            End If
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
    Private Sub TextBox5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox5.Validated
        Mensaje(funcion.descripcion_rango(TextBox5, Label12, "NUMSUCURSAL", "SUCURSAL", "DESSUCURSAL", EmpCodigo))
    End Sub
    Private Sub Label4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label4.Click

    End Sub
End Class
