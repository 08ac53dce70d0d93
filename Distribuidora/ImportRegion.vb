''' <summary>
''' Exports customer store records to a tab-delimited text file, guiding the user through choosing a
''' folder, loading the rows and writing the file, with Label10 showing the hint for each step. On
''' load the form sets its captions, resets the controls and reads its window state and gradient
''' colours from ElriVo.xml, and on closing it writes them back. Choosing a folder builds a
''' time-stamped file name in TextBox3 and enables Cargar. Cargar checks the customer range and
''' status option, builds a SQL condition fragment and fills dtDescripcion through SentCliente.
''' Exportar writes one line per row of dtDescripcion and then resets the form.
''' </summary>
Public Class ImportRegion
    Private CargarDatos As Boolean = True
    Private SentCliente As New SentImport.SentImports
    Private funcionCadena As New Funcion.Cadenas
    Private dtCodigo As DataTable
    Private dtDescripcion As DataTable
    Private AA As String, MM As String, DD As String, HH As String, MIN As String, SS As String, FECHA As String
    Private condiciones As String
    Private cantidad_registros As Integer
    ''' <summary>
    ''' Only ColorChanged assigns these two; _Closing writes them back as the Color1 and Color2
    ''' entries.
    ''' </summary>
    Private Color1, Color2 As String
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
    Private AUX As String

    Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _
        TopLeftColor.ColorChanged, BottomRightColor.ColorChanged

        ' Refresh repaints the form so OnPaintBackground redraws the gradient with the new
        ' colours.
        Me.Refresh()
        Me.Color1 = TopLeftColor.Color.Name.ToString
        Me.Color2 = BottomRightColor.Color.Name.ToString

    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim brush As Brush
        Try
            ' Fills the client area with a diagonal gradient from TopLeftColor to BottomRightColor
            ' in place of the plain background. LinearGradientBrush throws on a rectangle with
            ' zero width or height, which the empty Catch absorbs so the background is simply left
            ' unpainted.
            brush = New Drawing2D.LinearGradientBrush( _
                Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, _
                Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(brush, Me.ClientRectangle)
        Catch
            'do nothing if this exception fires
        Finally
            ' The brush is disposed in Finally whether or not painting failed.
            If Not brush Is Nothing Then
                brush.Dispose()
            End If
        End Try
    End Sub

    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The gradient is stretched over ClientRectangle, so it must be repainted whenever the
        ' size changes.
        Me.Refresh()
    End Sub

    Private Sub Configuraciones()

        Dim myAssembly As System.Reflection.Assembly
        myAssembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim myXmlConfig As System.IO.FileInfo
        Dim myXmlNode As System.Xml.XmlNode
        Dim rutaEnsamblado As String = myAssembly.Location
        Dim rutaDirectorio As String = rutaEnsamblado
        rutaDirectorio = System.IO.Path.GetDirectoryName(rutaEnsamblado)
        ' ElriVo.xml must sit beside the executing assembly, and XmlDoc.Load throws if it is
        ' missing.
        myXmlConfig = New System.IO.FileInfo(rutaDirectorio & "\ElriVo.xml")
        Dim XmlDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument()

        ' Load the Xml
        XmlDoc.Load(myXmlConfig.FullName)

        ' Requires a configuration/Usuario element whose "add" children each carry key and value
        ' attributes. For a form named ImportRegion it reads the keys ImportRegion (value "1"
        ' maximizes, anything else restores), ImportRegionColor1 and ImportRegionColor2.
        For Each myXmlNode In XmlDoc("configuration")("Usuario")
            If myXmlNode.Name = "add" Then
                If myXmlNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If myXmlNode.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If

                If myXmlNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    ' A name that is neither a known colour nor hex ARGB text gives a colour whose
                    ' ARGB parts are all zero, not an exception.
                    Me.TopLeftColor.Color = ColorDesdeNombre(myXmlNode.Attributes.GetNamedItem("value").Value.ToString)
                End If

                If myXmlNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    Me.BottomRightColor.Color = ColorDesdeNombre(myXmlNode.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next

    End Sub

    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing


        Dim myAssembly As System.Reflection.Assembly
        myAssembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim myXmlConfig As System.IO.FileInfo
        Dim myXmlNode As System.Xml.XmlNode
        Dim rutaEnsamblado As String = myAssembly.Location
        Dim rutaDirectorio As String = rutaEnsamblado
        rutaDirectorio = System.IO.Path.GetDirectoryName(rutaEnsamblado)
        myXmlConfig = New System.IO.FileInfo(rutaDirectorio & "\ElriVo.xml")
        Dim XmlDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument()

        ' Load the Xml
        XmlDoc.Load(myXmlConfig.FullName)

        ' Mirrors Configuraciones: only "add" entries already in the file are updated, so a key
        ' that is absent is never created or saved.
        For Each myXmlNode In XmlDoc("configuration")("Usuario")
            If myXmlNode.Name = "add" Then
                If myXmlNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        myXmlNode.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        myXmlNode.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If

                If myXmlNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    myXmlNode.Attributes.GetNamedItem("value").Value = Color1
                End If

                If myXmlNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    myXmlNode.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next

        ' Overwrites ElriVo.xml with the updated values. Closing does not continue if loading or
        ' saving throws.
        XmlDoc.Save(myXmlConfig.FullName)


    End Sub

    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim key As Short = Asc(e.KeyChar)

        ' Character 27 is Escape. Texto attaches this handler to the form's KeyPress.
        If key = 27 Then Me.Close()

    End Sub

    ''' <summary>
    ''' Puts the form back at step 1 with an empty range, no destination, both action buttons
    ''' disabled and "Todas" selected. It clears dtDescripcion's rows, so Texto must have created
    ''' that table first.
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
        RadioButton1.Checked = False
        RadioButton2.Checked = False
        RadioButton3.Checked = True
    End Sub

    Private Sub Texto()
        ' Both tables are created here, before Limpiar clears dtDescripcion's rows during load.
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")

        Label1.Text = "Desde Cliente"
        Label3.Text = "Hasta Cliente"
        Label5.Text = "Exitencia"
        Label8.Text = "Dirección"
        Label9.Text = "Proceso De Exportación de Datos de Clientes"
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

        AddHandler KeyPress, AddressOf Salir

    End Sub

    Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Order matters: Texto creates the DataTables that Limpiar clears. Configuraciones runs
        ' last, so settings from ElriVo.xml override the defaults set before it.
        Texto()
        Limpiar()
        AsignarEventos(Me)
        Configuraciones()
    End Sub

    Private Sub cmddireccion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmddireccion.Click

        ' After the folder is picked, the file name is appended to it, and the hint moves to step
        ' 2 even if the dialog was cancelled.
        buscar_direccion()
        generar_nombre_archivo()
        asistente(2)

    End Sub


    Private Sub buscar_direccion()

        direccion.Description = "Seleccione una Direccion para el Archivo"

        direccion.ShowNewFolderButton = True

        direccion.RootFolder = Environment.SpecialFolder.Desktop
        If direccion.ShowDialog() = DialogResult.OK Then
            TextBox3.Text = direccion.SelectedPath

        Else
            ' Cancelling the dialog empties the destination, which cmdCargar_Click then rejects.
            TextBox3.Text = ""
        End If

    End Sub

    Private Sub generar_nombre_archivo()

        generar_fecha()
        If TextBox3.Text.Trim.Length > 0 Then

            If Mid(TextBox3.Text, TextBox3.Text.Trim.Length, 1) = "\" Then
                ' Appends the file name to the chosen folder. For example, folder X becomes
                ' X\ImportRegionUser_ followed by the 14 digits from generar_fecha and .txt.
                TextBox3.Text = TextBox3.Text + "\ImportRegionUser_" + FECHA + ".txt"
            Else
                TextBox3.Text = TextBox3.Text + "\ImportRegionUser_" + FECHA + ".txt"
            End If
        End If
        ' Load is enabled even when the folder dialog was cancelled. cmdCargar_Click then decides
        ' from the text in TextBox3.
        cmdCargar.Enabled = True


    End Sub
    Private Sub cmdCargar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCargar.Click
        Dim seguir As Boolean

        ' This test reads the text in TextBox3, not the folder dialog's SelectedPath.
        If Not TextBox3.Text.Trim = "" Then

            ' validaciones can reset the range boxes itself. Only when it passes is the condition
            ' string rebuilt and the table reloaded.
            seguir = validaciones()

            If seguir = True Then
                armar_condiciones()
                cargar_tabla()
            End If
        Else
            Mensaje("Por Favor Seleccione una dirección de destino para el archivo")
            cmddireccion.Focus()
            Exit Sub
        End If

        ' The hint moves to step 3 only when the Export button is enabled; cargar_tabla enables it
        ' when rows were found, and Limpiar disables it when none were.
        If cmdExportar.Enabled Then asistente(3)

    End Sub


    Private Sub cargar_tabla()

        dtDescripcion.Rows.Clear()

        ' The assignment replaces dtDescripcion with the table returned for the company and
        ' condition fragment, so the Clear above acts on the previous table.
        dtDescripcion = SentCliente.CARGAR_ImportStore(EmpCodigo, condiciones)

        If dtDescripcion.Rows.Count <= 0 Then
            Mensaje("No existe registros a exportar..Favor Verifique")
            ' An empty result resets the whole form back to step 1.
            Limpiar()
            Exit Sub
        Else
            cmdExportar.Enabled = True
        End If

        cantidad_registros = dtDescripcion.Rows.Count
        Mensaje(cantidad_registros & " - Registros a Exportar")

    End Sub


    Private Sub cmdExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportar.Click
        Crear_Archivo()
    End Sub

    Private Sub Crear_Archivo()
        Dim x, cantidad As Long
        Dim columnas As Integer = 0

        asistente(4)

        Try

            ' File number 1 is opened in Output mode, which creates the file or overwrites an
            ' existing one at the path in TextBox3.
            FileOpen(1, TextBox3.Text, OpenMode.Output, OpenAccess.Write)
            temp02 = ""
            For x = 0 To dtDescripcion.Rows.Count - 1

                ' Each row gives one line of 14 tab-separated fields: cdStore, a status column,
                ' then twelve store and address columns. Each Item is converted to String on
                ' assignment.
                temp01 = dtDescripcion.Rows(x).Item("cdStore")

                ' The status text depends on both the selected option and CDSTATUS. With Activas,
                ' a row whose CDSTATUS is not 1 leaves temp02 empty, and with Desactiva a row
                ' whose CDSTATUS is not 0 does the same.
                If RadioButton1.Checked = True And dtDescripcion.Rows(x).Item("CDSTATUS") = 1 Then
                    temp02 = "ACT"
                End If
                If RadioButton2.Checked = True And dtDescripcion.Rows(x).Item("CDSTATUS") = 0 Then
                    temp02 = "DEACT"
                End If
                If RadioButton3.Checked = True Then
                    If dtDescripcion.Rows(x).Item("CDSTATUS") = 1 Then
                        temp02 = "ACT"
                    Else
                        If dtDescripcion.Rows(x).Item("CDSTATUS") = 0 Then
                            temp02 = "DEACT"
                        End If
                    End If

                End If

                ' Pads the status to five characters: "ACT" gains two spaces, "DEACT" none, and an
                ' empty status becomes five spaces.
                temp02 = temp02 + funcionCadena.Replicate(" ", 5 - temp02.Trim.Length)
                temp03 = dtDescripcion.Rows(x).Item("cdStoreBrand")
                temp04 = dtDescripcion.Rows(x).Item("dsName")
                temp05 = dtDescripcion.Rows(x).Item("dsCorporateName")
                temp06 = dtDescripcion.Rows(x).Item("cdClass1")
                temp07 = dtDescripcion.Rows(x).Item("cdClass2")
                temp08 = dtDescripcion.Rows(x).Item("cdCity")
                temp09 = dtDescripcion.Rows(x).Item("cdRegion")
                temp10 = dtDescripcion.Rows(x).Item("nmAddress")
                temp11 = dtDescripcion.Rows(x).Item("nrAddress")
                temp12 = dtDescripcion.Rows(x).Item("dsAddressComplement")
                temp13 = dtDescripcion.Rows(x).Item("nrZipCode")
                temp14 = dtDescripcion.Rows(x).Item("nmNeighborhood")

                columnas = temp01.Length 'CLIENTE
                columnas = temp02.Length 'ACTIVOS
                columnas = temp03.Length 'TIENDA
                columnas = temp04.Length 'NOMBRE
                columnas = temp05.Length 'RAZON SOCIAL
                columnas = temp06.Length 'CLASIFICACION 1
                columnas = temp07.Length 'CLASIFICACION 2
                columnas = temp08.Length 'CIUDAD
                columnas = temp09.Length 'REGION
                columnas = temp10.Length 'CALLE
                columnas = temp11.Length 'NUMERO
                columnas = temp12.Length 'DISTRITO
                columnas = temp13.Length 'CODIGO POSTAL
                columnas = temp14.Length 'BARRIO

                AUX = temp01 & vbTab & temp02 & vbTab & temp03 & vbTab & _
                        temp04 & vbTab & temp05 & vbTab & temp06 & vbTab & _
                        temp07 & vbTab & temp08 & vbTab & temp09 & vbTab & _
                        temp10 & vbTab & temp11 & vbTab & temp12 & vbTab & _
                        temp13 & vbTab & temp14

                cantidad = AUX.Trim.Length
                PrintLine(1, AUX)
                ' temp02 is cleared so one row's status never carries into the next.
                temp02 = ""

            Next
        Catch gen_ex As Exception
            ' Any exception in opening or writing, including a column value that can't convert to
            ' String, shows the exception text and a message. It then leaves without the success
            ' message or the reset, and rows written so far stay in the file.
            MsgBox(gen_ex.ToString())
            Mensaje("Dirección No Válida")
            Exit Sub
        Finally
            ' FileClose with {1} closes file number 1. Finally runs even after the Exit Sub in
            ' Catch.
            Dim nro As Integer() = {1}
            FileClose(nro)
        End Try

        Mensaje("Operación Finalizada Exitosamente....!!!")
        Limpiar()

    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Limpiar()
    End Sub

    Private Sub asistente(ByVal pasos As Integer)
        ' Maps step numbers 1 to 4 to hint texts in Label10; any other number leaves the hint
        ' unchanged.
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

    Private Sub armar_condiciones()
        ' Every piece starts with AND, so the query that receives this fragment must already have
        ' a WHERE clause. Single quotes in the typed values are doubled before being placed inside
        ' quoted literals.
        condiciones = ""

        ' Customer numbers are compared as quoted text. For example, "100" in Desde, an empty
        ' Hasta and Activas give "AND C.NUMCLIENTE >= '100' AND C.ESTADO > 0 ".
        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length > 0 Then
            condiciones = condiciones & "AND C.NUMCLIENTE >= '" & TextBox1.Text.Trim.Replace("'", "''") & "' AND C.NUMCLIENTE <= '" & TextBox2.Text.Trim.Replace("'", "''") & "' "
        End If

        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length = 0 Then
            condiciones = condiciones & "AND C.NUMCLIENTE >= '" & TextBox1.Text.Trim.Replace("'", "''") & "' "
        End If

        If TextBox1.Text.Trim.Length = 0 And TextBox2.Text.Trim.Length > 0 Then
            condiciones = condiciones & "AND C.NUMCLIENTE <= '" & TextBox2.Text.Trim.Replace("'", "''") & "' "
        End If

        If RadioButton1.Checked = True Then
            condiciones = condiciones + "AND C.ESTADO > 0 "
        End If
        If RadioButton2.Checked = True Then
            condiciones += "AND C.ESTADO = 0 "
        End If
        If RadioButton3.Checked = True Then
            condiciones += "AND C.ESTADO >= 0"
        End If

    End Sub

    Public Function validaciones() As Boolean

        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length > 0 Then
            ' Both bounds are compared as strings, so "9" against "10" is refused, because "9"
            ' sorts after "1".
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

        ' Limpiar checks Todas, so this applies only when no status option is checked at all.
        If RadioButton1.Checked = False And RadioButton2.Checked = False And RadioButton3.Checked = False Then
            Mensaje("Seleccione una opción de Existencia por favor")
            RadioButton1.Focus()
            Return False
        End If

        Return True
    End Function


    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            ' Up and Down arrows move between the destination, Desde and Hasta boxes.
            Case Keys.Up
                TextBox3.Focus()
            Case Keys.Down
                TextBox2.Focus()
        End Select
    End Sub

    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim key As Long = Asc(e.KeyChar)
        If key = 13 Then 'Enter
            TextBox2.Focus()
        End If

        ' Character 42 is "*". It opens the customer lookup, and a nonzero campo_clave_tablas
        ' afterwards fills the key, the number and the description label. Setting key to 0 marks
        ' the keystroke handled, so the asterisk is not typed.
        If key = 42 Then '* 
            Buscar_Tabla("CLIENTES", "APELLIDO", "CODCLIENTE", "NUMCLIENTE", "Buscar Clientes", "", "", _
             "", "", "", "", "", "", "", "", "", "")

            If campo_clave_tablas <> 0 Then
                TextBox1.Tag = campo_clave_tablas
                TextBox1.Text = campo_numero_tablas
                Label2.Text = campo_descripcion_tablas
            End If
            key = 0
        End If
        If key = 0 Then e.Handled = True

    End Sub

    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        ' Shows whatever text descripcion_rango returns for the typed customer number, using
        ' Label2 as the description label.
        Mensaje(funcion.descripcion_rango(TextBox1, Label2, "NUMCLIENTE", "CLIENTES", _
                    "APELLIDO", EmpCodigo))
    End Sub
    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown

        Select Case e.KeyCode
            Case Keys.Up
                TextBox1.Focus()
            Case Keys.Down
                cmddireccion.Focus()
        End Select
    End Sub

    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim key As Long = Asc(e.KeyChar)
        If key = 13 Then 'Enter
            ' Enter goes to Cargar only once a destination has been chosen, because only
            ' generar_nombre_archivo enables that button.
            If cmdCargar.Enabled = True Then
                cmdCargar.Focus()
            Else
                Mensaje("Seleccione una direccion")
                cmddireccion.Focus()
            End If


        End If

        ' Same lookup as in TextBox1, filling the upper bound instead.
        If key = 42 Then '* 
            Buscar_Tabla("CLIENTES", "APELLIDO", "CODCLIENTE", "NUMCLIENTE", "Buscar Clientes", "", "", _
             "", "", "", "", "", "", "", "", "", "")

            If campo_clave_tablas <> 0 Then
                TextBox2.Tag = campo_clave_tablas
                TextBox2.Text = campo_numero_tablas
                Label4.Text = campo_descripcion_tablas
            End If
            key = 0
        End If
        If key = 0 Then e.Handled = True



    End Sub
    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated

        ' Same as the TextBox1 handler, for the upper bound and Label4.
        Mensaje(funcion.descripcion_rango(TextBox2, Label4, "NUMCLIENTE", "CLIENTES", _
                    "APELLIDO", EmpCodigo))
    End Sub


    Private Sub generar_fecha()

        ' Takes fixed character positions from the short date and long time strings. This assumes
        ' a two-digit day and month, a four-digit year and a two-digit hour, minute and second, as
        ' in a dd/MM/yyyy and HH:mm:ss layout.
        DD = Mid(Now.ToShortDateString, 1, 2)
        MM = Mid(Now.ToShortDateString, 4, 2)
        AA = Mid(Now.ToShortDateString, 7, 4)
        HH = Mid(Now.ToLongTimeString, 1, 2)
        MIN = Mid(Now.ToLongTimeString, 4, 2)
        SS = Mid(Now.ToLongTimeString, 7, 2)
        ' The parts are joined in the order year, month, day, hour, minute, second, giving 14
        ' digits when the layout matches.
        FECHA = AA + MM + DD + HH + MIN + SS
    End Sub

End Class
