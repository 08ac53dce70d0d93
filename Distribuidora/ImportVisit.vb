' Exports visit records for a date range and an optional client-number range to a tab-separated
' text file, guiding the user through the steps shown in Label10. The user first picks a folder.
' cmddireccion then builds a timestamped file name in TextBox3 and enables Cargar. Cargar
' validates the inputs, builds the SQL condition string and loads dtDescripcion through
' SentImport, enabling Exportar only when rows come back. Exportar writes one line per row and
' resets the form, and form-level fields such as condiciones, FECHA and dtDescripcion carry state
' between these handlers.
Imports System.Data.SqlClient
Imports SentImport
Public Class ImportVisit
    Dim CargarDatos As Boolean = True
    ''' <summary>
    ''' Supplies the visit rows through CARGAR_ImportVisit in cargar_tabla.
    ''' </summary>
    Private SentImport As New SentImport.SentImports
    Dim funcionCadena As New Funcion.Cadenas
    ''' <summary>
    ''' dtDescripcion holds the rows that cargar_tabla loads and Crear_Archivo reads; it is created
    ''' in Texto, so Limpiar must not run before Texto.
    ''' </summary>
    Dim dtCodigo, dtDescripcion As DataTable
    ''' <summary>
    ''' FECHA is the timestamp built by generar_fecha for the file name; condiciones holds the SQL
    ''' fragments built by armar_condiciones.
    ''' </summary>
    Dim AA, MM, DD, HH, MIN, SS, FECHA, condiciones As String
    Dim cantidad_registros As Integer
    ''' <summary>
    ''' Colour names recorded by ColorChanged and written back to ElriVo.xml when the form closes.
    ''' </summary>
    Dim Color1, Color2 As String
    ''' <summary>
    ''' temp01 to temp06 are refilled for each row in Crear_Archivo to build one output line.
    ''' </summary>
    Dim temp01, temp02, temp03, temp04, temp05, temp06, temp07, temp08, temp09, temp10, temp11, temp12, temp13, temp14, temp15, temp16 As String
    Dim AUX, FechaDesde, FechaHasta As String

    Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _
    TopLeftColor.ColorChanged, _
    BottomRightColor.ColorChanged
        ' Repaints so OnPaintBackground redraws the gradient with the new colour before the names
        ' are stored for saving.
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub
    ''' <summary>
    ''' Fills the whole client area with a diagonal gradient from TopLeftColor to BottomRightColor
    ''' instead of the default background.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim b As Brush = Nothing

        ' Any exception while creating the brush or filling is swallowed, so the background is
        ' simply left unpainted; Finally disposes the brush whether or not painting succeeded.
        Try
            b = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, _
            BottomRightColor.Color, Drawing2D.LinearGradientMode.ForwardDiagonal)

            e.Graphics.FillRectangle(b, Me.ClientRectangle)

        Catch
        Finally
            If Not b Is Nothing Then b.Dispose()
        End Try
    End Sub
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The gradient is stretched over the client rectangle, so a new size needs a full repaint
        ' rather than only the newly exposed area.
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Reads ElriVo.xml from the executable's folder. The file must hold configuration/Usuario, or
    ''' Load and the indexers fail. The key equal to the form name restores the maximised state when
    ''' its value is "1". The keys with the Color1 and Color2 suffixes hold colour names.
    ''' </summary>
    Private Sub Configuraciones()
        Dim Asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim xmlFile As IO.FileInfo = New IO.FileInfo(IO.Path.GetDirectoryName(Asm.Location) & "\ElriVo.xml")
        Dim xmlDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument
        Dim Node As Xml.XmlNode
        xmlDoc.Load(xmlFile.FullName)
        ' Only "add" children of Usuario are examined; each key is compared with the form name,
        ' and with the form name plus the Color1 or Color2 suffix.
        For Each Node In xmlDoc("configuration")("Usuario")
            If Node.Name = "add" Then
                If Node.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Node.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If Node.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    TopLeftColor.Color = ColorDesdeNombre(Node.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If Node.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    BottomRightColor.Color = ColorDesdeNombre(Node.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Mirrors Configuraciones: it reloads the file, overwrites the values of matching "add"
    ''' entries and saves the whole document back. No entries are created, so a key missing from the
    ''' file is never saved.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim Asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim xmlFile As IO.FileInfo = New IO.FileInfo(IO.Path.GetDirectoryName(Asm.Location) & "\ElriVo.xml")
        Dim xmlDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument
        Dim Node As Xml.XmlNode
        xmlDoc.Load(xmlFile.FullName)
        For Each Node In xmlDoc("configuration")("Usuario")
            If Node.Name = "add" Then
                If Node.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    ' Stores "1" for maximised and "0" for normal or minimised, the values
                    ' Configuraciones reads back on the next load.
                    If Me.WindowState = FormWindowState.Maximized Then
                        Node.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        Node.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If Node.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    Node.Attributes.GetNamedItem("value").Value = Color1
                End If
                If Node.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    Node.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        xmlDoc.Save(xmlFile.FullName)
    End Sub
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' 27 is Escape; Texto attaches this handler to the form's KeyPress.
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 27 Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Returns the form to step 1. It clears the inputs and loaded rows, disables both action
    ''' buttons, sets both dates to today and selects "Todas".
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
        cmdExportar.Enabled = False
        cmdCargar.Enabled = False
        asistente(1)
        TextBox1.Focus()
        Fecha1.ResetText()
        Fecha1.Text = Now.ToShortDateString
        Fecha2.ResetText()
        Fecha2.Text = Now.ToShortDateString
        TextBox1.Visible = False
        TextBox2.Visible = False
        RadioButton1.Checked = False
        RadioButton2.Checked = False
        RadioButton3.Checked = True
    End Sub
    Private Sub Texto()
        ' Both tables must exist before Limpiar calls dtDescripcion.Rows.Clear.
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")
        Label1.Text = "Desde Fecha"
        Label3.Text = "Hasta Fecha"
        Label5.Text = "Exitencia"
        Label8.Text = "Dirección"
        Label9.Text = "Proceso De Exportación de Datos de Visitas"
        RadioButton1.Text = "Activas"
        RadioButton2.Text = "Desactiva"
        RadioButton3.Text = "Todas"
        cmddireccion.Text = "&Destino"
        cmdExportar.Text = "&Exportar"
        cmdCancelar.Text = "&Cancelar"
        cmdCargar.Text = "&Cargar"
        Tool1.SetToolTip(cmdExportar, "Generar el Archivo a Exportar")
        Tool1.SetToolTip(cmdCancelar, "Cancela la Operación")
        Tool1.SetToolTip(cmddireccion, "Elija una dirección para el Archivo")
        Tool1.SetToolTip(cmdCargar, "Genera los Registros a Exportar")
        AddHandler Me.KeyPress, New KeyPressEventHandler(AddressOf Salir)
    End Sub
    ''' <summary>
    ''' The order matters: Texto creates dtDescripcion before Limpiar clears it, and Configuraciones
    ''' runs last so the saved window state and colours override the defaults.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Texto()
        Limpiar()
        AsignarEventos(Me)
        Configuraciones()
    End Sub
    Private Sub cmddireccion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmddireccion.Click
        buscar_direccion()
        generar_nombre_archivo()
        ' The guide moves to step 2 even when the folder dialog was cancelled.
        asistente(2)
    End Sub
    Private Sub buscar_direccion()
        direccion.Description = "Seleccione una Direccion para el Archivo"
        direccion.ShowNewFolderButton = True
        direccion.RootFolder = System.Environment.SpecialFolder.Desktop
        ' Cancelling leaves TextBox3 empty, which cmdCargar_Click later rejects.
        If direccion.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TextBox3.Text = direccion.SelectedPath
        Else
            TextBox3.Text = ""
        End If
    End Sub
    Private Sub generar_nombre_archivo()
        generar_fecha()
        ' The file name "ImportVisit_" plus FECHA plus ".txt" is appended only when a folder was
        ' chosen; an empty path stays empty.
        If TextBox3.Text.Trim.Length > 0 Then
            If Mid(TextBox3.Text, TextBox3.Text.Trim.Length, 1) = "\" Then
                TextBox3.Text = TextBox3.Text & "\ImportVisit_" & FECHA & ".txt"
            Else
                TextBox3.Text = TextBox3.Text & "\ImportVisit_" & FECHA & ".txt"
            End If
        End If
        ' Cargar is enabled even if the dialog was cancelled. cmdCargar_Click checks
        ' the destination path before loading.
        cmdCargar.Enabled = True
    End Sub
    Private Sub cmdCargar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCargar.Click
        ' An empty destination stops here with a message; otherwise a failed validation loads
        ' nothing.
        If TextBox3.Text.Trim <> "" Then
            If validaciones() = True Then
                armar_condiciones()
                cargar_tabla()
            End If
        Else
            Mensaje("Por Favor Seleccione una dirección de destino para el archivo")
            cmddireccion.Focus()
            Exit Sub
        End If
        ' cmdExportar is enabled only when cargar_tabla finds rows, so the guide reaches step 3
        ' only after a successful load. An empty load has already reset the form to step 1 through
        ' Limpiar.
        If cmdExportar.Enabled Then asistente(3)
    End Sub
    Private Sub cargar_tabla()
        dtDescripcion.Rows.Clear()
        ' Replaces the table with the one returned, passing the company code, both dates as
        ' FechaCadena strings and the condition fragments.
        dtDescripcion = SentImport.CARGAR_ImportVisit(EmpCodigo, Fecha1.FechaCadena, Fecha2.FechaCadena, condiciones)
        If dtDescripcion.Rows.Count > 0 Then
            cmdExportar.Enabled = True
            cantidad_registros = dtDescripcion.Rows.Count
            Mensaje(cantidad_registros & " - Registros a Exportar")
        Else
            ' After the message, Limpiar resets to step 1 and disables Cargar, so the user must
            ' choose a destination again.
            Mensaje("No existe registros a exportar..Favor Verifique")
            Limpiar()
            Exit Sub
        End If
    End Sub
    Private Sub cmdExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportar.Click
        Crear_Archivo()
    End Sub
    ''' <summary>
    ''' Writes one tab-separated line per loaded row to the path in TextBox3, using file number 1.
    ''' The columns are a composite key, region, store, user, start and the literal "FINAL".
    ''' </summary>
    Private Sub Crear_Archivo()
        asistente(4)
        Dim i As Integer = Nothing
        Dim x As Long
        Dim j As Integer
        Dim l As Long
        Dim error1 As Exception
        Try

            FileOpen(1, TextBox3.Text, OpenMode.Output, OpenAccess.Write)
            For l = 0 To dtDescripcion.Rows.Count - 1
                temp01 = dtDescripcion.Rows(l).Item("CDVISITINSTANCE") 'Serial CDVISITINSTANCE
                temp07 = dtDescripcion.Rows(l).Item("CDSTORE") 'Cliente Ruta
                ' Left-pads to four characters with zeros. For "12" (length 2), the loop runs for
                ' j = 2 and 3, giving "0012"; values of four or more characters are left
                ' unchanged.
                If temp07.Length < 4 Then
                    For j = temp07.Length To 3
                        temp07 = "0" & temp07
                    Next
                End If
                temp08 = dtDescripcion.Rows(l).Item("CDREGION") 'Vendedor
                If temp08.Length < 4 Then
                    For j = temp08.Length To 3
                        temp08 = "0" & temp08
                    Next
                End If
                ' The composite key is the padded region, then the padded store, then the visit
                ' instance. For example, CDREGION "7", CDSTORE "12" and CDVISITINSTANCE "345" give
                ' "00070012345". The next two columns take the unpadded values.
                temp01 = temp08 & temp07 & temp01
                temp02 = dtDescripcion.Rows(l).Item("CDREGION") 'CDREGION
                temp03 = dtDescripcion.Rows(l).Item("CDSTORE") 'CDSTORE
                temp04 = dtDescripcion.Rows(l).Item("CDUSER") 'CDUSER
                temp05 = dtDescripcion.Rows(l).Item("DTSTART") 'DTSTART
                temp06 = "FINAL"

                ' Chr(9) is the tab separator; PrintLine adds the line ending.
                AUX = temp01 & Chr(9) & temp02 & Chr(9) & temp03 & Chr(9) & temp04 & Chr(9) & temp05 & Chr(9) & temp06
                x = AUX.Trim.Length
                PrintLine(1, AUX)
                temp02 = ""
            Next
        Catch error1
            ' Any failure opening or writing the file ends the export here. Exit Sub skips the
            ' success message and Limpiar, so the loaded rows remain for another try; Finally
            ' still runs.
            MsgBox(error1.ToString())
            Mensaje("Dirección No Válida")
            Exit Sub
        Finally
            ' Runs on both paths and closes file number 1. FileClose accepts an array of file
            ' numbers, so this one-element array closes only that file.
            Dim Temp(0) As Integer
            Temp(0) = 1
            FileClose(Temp)
        End Try
        ' Reached only when every row has been written without an exception.
        Mensaje("Operación Finalizada Exitosamente....!!!")
        Limpiar()
    End Sub
    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Limpiar()
    End Sub
    Private Sub asistente(ByVal pasos As Integer)
        ' Sets the guide text for steps 1 to 4; any other value leaves Label10 unchanged.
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
    ''' Each fragment starts with "AND " and ends with a space, so any combination of them
    ''' concatenates cleanly. Single quotes in client numbers are doubled before insertion.
    ''' </summary>
    Private Sub armar_condiciones()
        condiciones = ""
        ' With both client numbers the result is a closed range, with one it is an open bound, and
        ' with neither there is no client filter.
        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length > 0 Then
            condiciones = condiciones & "AND C.NUMCLIENTE >= '" & TextBox1.Text.Trim.Replace("'", "''") & "' AND C.NUMCLIENTE <= '" & TextBox2.Text.Trim.Replace("'", "''") & "' "
        End If
        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length = 0 Then
            condiciones = condiciones & "AND C.NUMCLIENTE >= '" & TextBox1.Text.Trim.Replace("'", "''") & "' "
        End If
        If TextBox1.Text.Trim.Length = 0 And TextBox2.Text.Trim.Length > 0 Then
            condiciones = condiciones & "AND C.NUMCLIENTE <= '" & TextBox2.Text.Trim.Replace("'", "''") & "' "
        End If
        ' The dates are inserted as FechaCadena text inside CAST AS DATETIME. Limpiar sets both
        ' date texts to today, so after a reset both bounds apply.
        If Fecha1.Text.Trim.Length <> 0 And Fecha2.Text.Trim.Length <> 0 Then
            condiciones = condiciones & "AND VEN.FECHAVENTA >= CAST('" & Fecha1.FechaCadena & "' AS DATETIME) AND VEN.FECHAVENTA <= CAST('" & Fecha2.FechaCadena & "' AS DATETIME) "
        End If
        If Fecha1.Text.Trim.Length <> 0 And Fecha2.Text.Trim.Length = 0 Then
            condiciones = condiciones & "AND VEN.FECHAVENTA >= CAST('" & Fecha1.FechaCadena & "' AS DATETIME) "
        End If
        If Fecha1.Text.Trim.Length = 0 And Fecha2.Text.Trim.Length <> 0 Then
            condiciones = condiciones & "AND VEN.FECHAVENTA <= CAST('" & Fecha2.FechaCadena & "' AS DATETIME) "
        End If
    End Sub
    Function validaciones() As Boolean
        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length > 0 Then
            ' This is a string comparison, not a numeric one. For example, "9" against "10"
            ' compares "9" with "1" first, so "9" > "10" and the range is rejected. On rejection,
            ' both boxes and their labels are cleared.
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
        ' Validation passes only when one of the three existence options is checked; Limpiar
        ' checks RadioButton3.
        If RadioButton1.Checked = False And RadioButton2.Checked = False And RadioButton3.Checked = False Then
            Mensaje("Seleccione una opción de Existencia por favor")
            RadioButton1.Focus()
            Return False
        Else
            Return True
        End If
    End Function
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        ' 38 is Up arrow and 40 is Down arrow; they move focus between the input fields.
        Select Case e.KeyCode
            Case 38
                TextBox3.Focus()
            Case 40
                TextBox2.Focus()
        End Select
    End Sub
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        ' 13 (Enter) moves on to the next field. 42 ('*') opens the client lookup, and setting
        ' KeyAscii to 0 marks the key as handled so the '*' is not typed.
        Dim KeyAscii As Long = Asc(e.KeyChar)
        If KeyAscii = 13 Then TextBox2.Focus()
        If KeyAscii = 42 Then
            Buscar_Tabla("CLIENTES", "APELLIDO", "CODCLIENTE", "NUMCLIENTE", "Buscar Clientes", "", "", "", "", "", "", "", "", "", "", "", "")
            ' A nonzero Campo_clave_tablas means a client was picked. The key goes into Tag, the
            ' client number into the text and the description into Label2.
            If Campo_clave_tablas <> 0 Then
                TextBox1.Tag = Campo_clave_tablas
                TextBox1.Text = Campo_numero_tablas
                Label2.Text = Campo_descripcion_tablas
            End If
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then e.Handled = True
    End Sub
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        ' The text returned by descripcion_rango is shown through Mensaje.
        Mensaje(funcion.descripcion_rango(TextBox1, Label2, "NUMCLIENTE", "CLIENTES", "APELLIDO", EmpCodigo))
    End Sub
    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case 38
                TextBox1.Focus()
            Case 40
                cmddireccion.Focus()
        End Select
    End Sub
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim KeyAscii As Long = Asc(e.KeyChar)
        ' Enter moves to Cargar only once generar_nombre_archivo has enabled it; otherwise the
        ' user is sent to choose a destination.
        If KeyAscii = 13 Then
            If cmdCargar.Enabled = True Then
                cmdCargar.Focus()
            Else
                Mensaje("Seleccione una direccion")
                cmddireccion.Focus()
            End If
        End If
        If KeyAscii = 42 Then
            Buscar_Tabla("CLIENTES", "APELLIDO", "CODCLIENTE", "NUMCLIENTE", "Buscar Clientes", "", "", "", "", "", "", "", "", "", "", "", "")
            ' Same lookup as TextBox1, filling the upper bound of the client range and Label4.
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
        Mensaje(funcion.descripcion_rango(TextBox2, Label4, "NUMCLIENTE", "CLIENTES", "APELLIDO", EmpCodigo))
    End Sub
    Private Sub generar_fecha()
        ' Takes fixed positions with the 1-based Mid function, so it expects the short date laid
        ' out as day/month/four-digit year and the long time as HH:mm:ss. For example, "14:05:09"
        ' gives HH "14", MIN "05" and SS "09". FECHA is then year, month, day, hour, minute and
        ' second with no separators.
        DD = Mid(Now.ToShortDateString, 1, 2)
        MM = Mid(Now.ToShortDateString, 4, 2)
        AA = Mid(Now.ToShortDateString, 7, 4)
        HH = Mid(Now.ToLongTimeString, 1, 2)
        MIN = Mid(Now.ToLongTimeString, 4, 2)
        SS = Mid(Now.ToLongTimeString, 7, 2)
        FECHA = AA & MM & DD & HH & MIN & SS
    End Sub
    Private Sub Fecha1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown
        Select Case e.KeyCode
            ' Setting e.Handled keeps the arrow key from being processed further once focus has
            ' moved.
            Case 38 'fle arrib
                TextBox3.Focus()
                e.Handled = True
            Case 40
                Fecha2.Focus()
                e.Handled = True
        End Select
    End Sub
    ''' <summary>
    ''' Up arrow goes back to Fecha1 and Down arrow goes on to TextBox3.
    ''' </summary>
    Private Sub Fecha2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha2.KeyDown
        Select Case e.KeyCode
            Case 38 'fle arrib
                Fecha1.Focus()
                e.Handled = True
            Case 40
                TextBox3.Focus()
                e.Handled = True
        End Select
    End Sub
    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then Fecha2.Focus()
        ' '*' shows the date control's own Mensaje text through the form's Mensaje routine.
        If KeyAscii = 42 Then
            Mensaje(Fecha1.Mensaje)
        End If
    End Sub
    Private Sub Fecha2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        ' Enter moves on to the destination field, completing the keyboard path through the
        ' inputs.
        If KeyAscii = 13 Then TextBox3.Focus()
        If KeyAscii = 42 Then
            Mensaje(Fecha2.Mensaje)
        End If
    End Sub
End Class
