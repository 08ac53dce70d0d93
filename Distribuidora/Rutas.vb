' Exports route records to a tab-separated text file through a three-step form: choose a
' destination folder, load the matching rows, then write the file. Load sets the captions and
' empty tables, resets the inputs and applies the window state and gradient colours saved in
' ElriVo.xml; Closing writes those values back to the same file. The route range in TextBox1 and
' TextBox2 and the status option become a condition string passed to SentRutas.CARGAR_DATOS, and
' the table it returns is what Crear_Archivo writes. Cargar is enabled once a destination is
' chosen and Exportar once rows are loaded, while Label10 shows the hint for the current step.
Imports System.Reflection
Imports System.Xml
Imports System.IO

Public Class Rutas
    Inherits System.Windows.Forms.Form
    Dim CargarDatos As Boolean = True
    ''' <summary>
    ''' CARGAR_DATOS on this object returns the table that cargar_tabla stores in dtDescripcion.
    ''' </summary>
    Dim SentRutas As New SentImport.SentImports
    Dim funcionCadena As New Funcion.Cadenas
    Dim dtCodigo As DataTable
    ''' <summary>
    ''' Created empty in Texto so that Limpiar, which Load calls right after, has a table to clear;
    ''' cargar_tabla then replaces it with the query result, and Crear_Archivo reads it.
    ''' </summary>
    Dim dtDescripcion As DataTable
    ''' <summary>
    ''' Date and time parts filled by generar_fecha; FECHA joins them for the export file name.
    ''' </summary>
    Dim AA, MM, DD, HH, MIN, SS, FECHA As String
    ''' <summary>
    ''' Filter text built by armar_condiciones. Every clause starts with "AND", so the string is
    ''' meant to follow other conditions rather than stand alone as a WHERE clause.
    ''' </summary>
    Dim condiciones As String
    ''' <summary>
    ''' Row count of the last successful load, shown in the message after loading.
    ''' </summary>
    Dim cantidad_registros As Integer

    ''' <summary>
    ''' Colour names written back to ElriVo.xml on closing. They hold only what ColorChanged last
    ''' stored.
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String

    ''' <summary>
    ''' Only temp01 to temp03 are used, holding the route code, name and status label of the row
    ''' being written.
    ''' </summary>
    Dim temp01, temp02, temp03, temp04, temp05, temp06, temp07, temp08, temp09, temp10, temp11, temp12, temp13, temp14, temp15, temp16 As String
    ''' <summary>
    ''' The full output line for one row, assembled in Crear_Archivo.
    ''' </summary>
    Dim AUX As String

    ''' <summary>
    ''' Refresh repaints the gradient with the new colours. Color.Name gives the colour name (hex
    ''' ARGB for a colour without one) that ColorDesdeNombre reads back in Configuraciones.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
        Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString

    End Sub
    ' Dibuja un color gradiente lineal del degradado en el color del fondo del form.
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Declared without a value so the Finally check can tell whether the brush was created. An
        ' empty client rectangle, as when the form is minimized, makes the brush constructor
        ' throw; the empty Catch swallows that and nothing is painted.
        Dim backBrush As System.Drawing.Brush
        Try
            ' ForwardDiagonal runs the gradient from the top-left colour to the bottom-right
            ' colour, matching the two colour controls.
            backBrush = New System.Drawing.Drawing2D.LinearGradientBrush(ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(backBrush, ClientRectangle)
        Catch
        Finally

            If Not backBrush Is Nothing Then backBrush.Dispose()
        End Try
    End Sub

    ' Esta función debe ir en todos los formularios.
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The brush is sized to the whole client area, so a resize must repaint everything;
        ' otherwise only newly exposed strips would be redrawn and the gradient would show seams.
        Refresh()
    End Sub

    ''' <summary>
    ''' Reads ElriVo.xml from the folder of the executing assembly and applies the entries under
    ''' configuration/Usuario whose key is this form's name, or the name plus "Color1" or "Color2".
    ''' If the file is missing, Load throws here and nothing catches it.
    ''' </summary>
    Private Sub Configuraciones()
        Dim MiEnso As [Assembly] = [Assembly].GetExecutingAssembly()
        Dim MiDir As String = MiEnso.Location

        Dim ContenidoInicial As XmlNode

        ' The path comes from the assembly's own folder, not the working directory, so the file
        ' has to sit next to the executable.
        Dim Ruta As FileInfo = New FileInfo(Path.GetDirectoryName(MiDir) & "\ElriVo.xml")
        Dim Documento As XmlDocument = New XmlDocument
        Documento.Load(Ruta.FullName)

        '================================================================================================================
        ' El documento se recorre nodo a nodo. Si el nodo es el inicial, entonces entra y lee todo los nodos 
        ' hijos de este.
        '================================================================================================================
        For Each ContenidoInicial In Documento.Item("configuration").Item("Usuario")
            ' Only add elements are examined, so comments or other children under Usuario are
            ' skipped. Every add element needs a key attribute, and a matching one a value
            ' attribute, because GetNamedItem returns Nothing for a missing attribute and reading
            ' Value from it throws.
            If ContenidoInicial.Name = "add" Then
                ' If the form's Name were Rutas, the keys read would be Rutas, RutasColor1 and
                ' RutasColor2; any value other than "1" for the first key gives a normal window.
                If ContenidoInicial.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    '============================================================================================================
                    ' Si el nodo del archivo de configuracion local se llama igual a el formulario. 
                    ' y en el atributo value hay un 1 entonces quiere decir que tiene que cargarse maximizado.
                    '============================================================================================================
                    If ContenidoInicial.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If ContenidoInicial.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    TopLeftColor.Color = ColorDesdeNombre(ContenidoInicial. _
                            Attributes.GetNamedItem("value").Value.ToString)
                End If
                If ContenidoInicial.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    BottomRightColor.Color = ColorDesdeNombre(ContenidoInicial. _
                            Attributes.GetNamedItem("value").Value.ToString())
                End If
                '============================================================================================================
                ' Sino, no carga nada y lo hace diferente a como esta.
                '============================================================================================================
            End If
        Next
    End Sub
    ''' <summary>
    ''' Mirrors Configuraciones: for each matching add key it overwrites the value with the current
    ''' window state ("1" when maximized, "0" otherwise) or the stored colour name, then saves the
    ''' file in place. No keys are created, so a setting is persisted only if its add element
    ''' already exists in the file.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        '================================================================================================================
        ' Primero se crea un objeto de Ensamblado, este objeto obtiene la información referente al ensamblado actual.
        ' Se crea un objeto para FileInfo el cuál recibe como parametro la ubicación media del ensamblado actual.
        '================================================================================================================
        Dim MiEnso As [Assembly] = [Assembly].GetExecutingAssembly()
        Dim MiDir As String = MiEnso.Location
        Dim ContenidoInicial As XmlNode
        Dim Ruta As FileInfo = New FileInfo(Path.GetDirectoryName(MiDir) & "\ElriVo.xml")
        Dim Documento As XmlDocument = New XmlDocument

        '================================================================================================================
        ' Luego creamos un nuevo objeto para "documento" xml y se carga en él el contenido del
        ' archivo de configuración.
        '================================================================================================================
        Documento.Load(Ruta.FullName)

        '================================================================================================================
        ' El documento se recorre nodo a nodo. Si el nodo es el inicial, entonces entra y lee todo los nodos
        ' hijos de este.
        '================================================================================================================
        For Each ContenidoInicial In Documento.Item("configuration").Item("Usuario")
            If ContenidoInicial.Name = "add" Then
                If ContenidoInicial.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    '============================================================================================================
                    ' Si el nodo del archivo de configuracion local se llama igual a el formulario.
                    ' y su estado de Ventana es Maximizado entonces cambio el estado del nodo del XML a 1.
                    '============================================================================================================
                    If Me.WindowState = FormWindowState.Maximized Then
                        ContenidoInicial.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        ContenidoInicial.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If ContenidoInicial.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    ContenidoInicial.Attributes.GetNamedItem("value").Value = Color1
                End If

                If ContenidoInicial.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    ContenidoInicial.Attributes.GetNamedItem("value").Value = Color2
                End If
                '============================================================================================================
                ' Sino, no carga nada y lo hace diferente a como esta.
                '============================================================================================================
            End If
        Next

        '================================================================================================================
        ' Ahora, guardar el archivo y cargar los datos en la caja de configuración.
        '================================================================================================================
        Documento.Save(Ruta.FullName)
    End Sub
    ''' <summary>
    ''' Attached to the form's KeyPress in Texto; character 27 is Escape. Whether it also sees keys
    ''' typed in child controls depends on the form's KeyPreview setting.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim keyAscii As Short = Asc(e.KeyChar)
        If keyAscii = 27 Then
            Close()
        End If
    End Sub
    ''' <summary>
    ''' Returns the form to the first step: clears inputs, labels and loaded rows, disables both
    ''' action buttons and selects the Todas option. It needs dtDescripcion to exist, which is why
    ''' Load calls Texto first.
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
    ''' <summary>
    ''' Because Salir is attached with AddHandler rather than Handles, each call of this method adds
    ''' one more handler, so it is called once, from Load.
    ''' </summary>
    Private Sub Texto()
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")

        Label1.Text = "Desde Ruta"
        Label3.Text = "Hasta Ruta"
        Label5.Text = "Exitencia"
        Label8.Text = "Dirección"
        Label9.Text = "Proceso De Exportación de Datos de Rutas"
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
    ''' <summary>
    ''' Order matters: Texto creates dtDescripcion before Limpiar clears it, and Configuraciones
    ''' runs last, so the saved window state and colours take effect after every other setup step.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Texto()
        Limpiar()

        '================================================================================================================
        ' Aquí se cargan los eventos de los botones.
        '================================================================================================================
        AsignarEventos(Me)

        '================================================================================================================
        ' Aquí cargo las configuraciones desde el archivo XML. de ser necesario que esta opción no se vaya a manejar
        ' dcomente esta linea, y listo.
        '================================================================================================================
        Configuraciones()
    End Sub
    ''' <summary>
    ''' generar_nombre_archivo enables Cargar even when the dialog was cancelled and TextBox3 is
    ''' empty; cmdCargar_Click then rejects the empty destination.
    ''' </summary>
    Private Sub cmddireccion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmddireccion.Click
        buscar_direccion()
        generar_nombre_archivo()
        asistente(2)
    End Sub
    Private Sub buscar_direccion()

        direccion.Description = "Seleccione una Direccion para el Archivo"
        direccion.ShowNewFolderButton = True
        ' With the desktop as root folder, browsing is limited to folders under the desktop tree.
        direccion.RootFolder = Environment.SpecialFolder.Desktop

        If direccion.ShowDialog() = DialogResult.OK Then
            ' The chosen folder replaces any earlier text, so a previous file name is dropped
            ' before generar_nombre_archivo appends a new one.
            TextBox3.Text = direccion.SelectedPath
        Else
            TextBox3.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Turns the chosen folder into the full path of the file. Example: folder D:\Out gives
    ''' D:\Out\ImportRoute_ followed by the 14-character FECHA and ".txt". With an empty folder
    ''' nothing is appended.
    ''' </summary>
    Private Sub generar_nombre_archivo()
        generar_fecha()
        If TextBox3.Text.Trim.Length > 0 Then
            If Mid(TextBox3.Text, TextBox3.Text.Trim.Length, 1) = "\" Then
                TextBox3.Text = TextBox3.Text & "\ImportRoute_" & FECHA & ".txt"
            Else
                TextBox3.Text = TextBox3.Text & "\ImportRoute_" & FECHA & ".txt"
            End If
        End If
        cmdCargar.Enabled = True
    End Sub
    Private Sub cmdCargar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCargar.Click
        ' The check uses the text in TextBox3, not the dialog's SelectedPath.
        If TextBox3.Text.Trim <> "" Then
            ' Conditions and rows are rebuilt only when validation passes; a failed validation
            ' keeps any rows and Exportar state from an earlier load.
            If validaciones() = True Then
                armar_condiciones()
                cargar_tabla()
            End If
        Else
            Mensaje("Por Favor Seleccione una dirección de destino para el archivo")
            cmddireccion.Focus()
            Exit Sub
        End If
        ' An empty result has already reset the form through Limpiar and disabled Exportar, so
        ' step 3 appears only after a load that found rows.
        If cmdExportar.Enabled = True Then asistente(3)
    End Sub
    ''' <summary>
    ''' Replaces dtDescripcion with the rows returned for the company in EmpCodigo filtered by
    ''' condiciones. An empty result resets the whole form, including the chosen destination;
    ''' otherwise Exportar is enabled and the count is reported.
    ''' </summary>
    Private Sub cargar_tabla()
        dtDescripcion.Rows.Clear()
        dtDescripcion = SentRutas.CARGAR_DATOS(EmpCodigo, condiciones)

        If dtDescripcion.Rows.Count <= 0 Then
            Mensaje("No existe registros a exportar..Favor Verifique")
            Limpiar()
            Exit Sub
        End If
        cmdExportar.Enabled = True
        cantidad_registros = dtDescripcion.Rows.Count
        Mensaje(cantidad_registros & " - Registros a Exportar")
    End Sub
    Private Sub cmdExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportar.Click
        Crear_Archivo()
    End Sub
    Private Sub Crear_Archivo()
        asistente(4)

        Dim a As Integer = 0
        Try
            FileOpen(1, TextBox3.Text, OpenMode.Output, OpenAccess.Write)
            temp03 = ""
            For i As Long = 0 To dtDescripcion.Rows.Count - 1
                ' CDROUTE and NMROUTE must not be DBNull: the implicit conversion to String
                ' throws, and the Catch then stops the export.
                temp01 = dtDescripcion.Rows(i).Item("CDROUTE")
                temp02 = dtDescripcion.Rows(i).Item("NMROUTE")
                ' The label depends on both the option and CDSTATUS: under Activas only status 1
                ' becomes ACT, under Desactiva only 0 becomes DEACT, and under Todas 1 and 0 map
                ' to ACT and DEACT. Any other status leaves the third column empty, because temp03
                ' is reset before the loop and after each row.
                If RadioButton1.Checked = True And dtDescripcion.Rows(i).Item("CDSTATUS") = 1 Then temp03 = "ACT"
                If RadioButton2.Checked = True And dtDescripcion.Rows(i).Item("CDSTATUS") = 0 Then temp03 = "DEACT"
                If RadioButton3.Checked = True Then
                    If dtDescripcion.Rows(i).Item("CDSTATUS") = 1 Then
                        temp03 = "ACT"
                    ElseIf dtDescripcion.Rows(i).Item("CDSTATUS") = 0 Then
                        temp03 = "DEACT"
                    End If
                End If
                a = temp01.Length
                a = temp02.Length
                a = temp03.Length
                AUX = temp01 & vbTab & temp02 & vbTab & temp03
                Dim l As Long = AUX.Trim.Length

                ' PrintLine writes AUX followed by a line break, so each row ends up on its own
                ' line.
                PrintLine(1, AUX)

                temp03 = ""
            Next
        Catch ex As Exception
            ' Any failure, an invalid path or a bad row value alike, shows the exception text and
            ' then the generic message. Exit Sub skips the success message and Limpiar, so the
            ' loaded rows stay for another try while Finally still closes file 1.
            MsgBox(ex.ToString)
            Mensaje("Dirección No Válida")
            Exit Sub
        Finally
            'Cerramos el archivo
            FileClose(1)
        End Try

        Mensaje("Operación Finalizada Exitosamente....!!!")
        Limpiar()
    End Sub
    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Limpiar()
    End Sub
    ''' <summary>
    ''' Shows the hint for steps 1 to 4 in Label10; any other number leaves the text unchanged.
    ''' </summary>
    Private Sub asistente(ByVal pasos As Integer)
        Select Case pasos
            Case 1 'primer paso a cumplir
                Label10.Text = "Seleccione una dirección, haga click en el botón Destino"
            Case 2 'segundo paso
                Label10.Text = "Cargue los registros a generar haciendo click en el botón Cargar"
            Case 3 'tercer paso
                Label10.Text = "Genere el archivo, haga click en el Botón Exportar"
            Case 4 'cuarto paso
                Label10.Text = "Atención este paso no tiene reversión."
        End Select
    End Sub
    ''' <summary>
    ''' Builds the filter from the route range and the status option. Example: Desde 010, Hasta 020
    ''' and Activas give "AND RU.NUMRUTA &gt;= '010' AND RU.NUMRUTA &lt;= '020' AND RU.ESTADO &gt; 0
    ''' ". Single quotes are doubled, so a quote typed in a box stays inside the SQL string literal.
    ''' </summary>
    Private Sub armar_condiciones()
        condiciones = ""
        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length > 0 Then
            condiciones = "AND RU.NUMRUTA >= '" & TextBox1.Text.Trim.Replace("'", "''") & "' AND RU.NUMRUTA <= '" & TextBox2.Text.Trim.Replace("'", "''") & "' "
        Else
            If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length = 0 Then
                condiciones = condiciones & "AND RU.NUMRUTA >= '" & TextBox1.Text.Trim.Replace("'", "''") & "' "
            End If
            If TextBox1.Text.Trim.Length = 0 And TextBox2.Text.Trim.Length > 0 Then
                condiciones = condiciones & "AND RU.NUMRUTA <= '" & TextBox2.Text.Trim.Replace("'", "''") & "' "
            End If
        End If
        ' Todas adds ESTADO >= 0 rather than no status clause, so rows with a negative ESTADO are
        ' excluded even then.
        If RadioButton1.Checked = True Then
            condiciones = condiciones & "AND RU.ESTADO > 0 "
        End If
        If RadioButton2.Checked = True Then
            condiciones = condiciones & "AND RU.ESTADO = 0 "
        End If
        If RadioButton3.Checked = True Then
            condiciones = condiciones & "AND RU.ESTADO >= 0"
        End If
    End Sub
    ''' <summary>
    ''' The two entries are compared as strings, not numbers, so "9" counts as greater than "10" and
    ''' that pair is rejected. On failure both boxes and their descriptions are cleared.
    ''' </summary>
    Function validaciones() As Boolean
        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length > 0 Then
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

        If RadioButton1.Checked = False And RadioButton2.Checked = False And RadioButton3.Checked = False Then
            Mensaje("Seleccione una opción de Existencia por favor")
            RadioButton1.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Up wraps from the first box to the destination box, and Down moves to TextBox2.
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
    ''' Enter (13) moves to TextBox2. An asterisk (42) opens the RUTAS search, and when a route is
    ''' picked (nonzero key) its key, number and description fill the box, its Tag and Label2.
    ''' Setting keyAscii to 0 marks the key handled, so the asterisk is never typed into the box.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim keyAscii As Long = Asc(e.KeyChar)
        If keyAscii = 13 Then
            TextBox2.Focus()
        End If

        If keyAscii = 42 Then
            MdBuscador.Buscar_Tabla("RUTAS", "DESRUTA", "CODRUTA", "NUMRUTA", "Buscar Rutas", "", "", "", "", "", "", "", "", "", "", "", "")
            If Not (MdBuscador.Campo_clave_tablas = 0) Then
                TextBox1.Tag = MdBuscador.Campo_clave_tablas
                TextBox1.Text = MdBuscador.Campo_numero_tablas
                Label2.Text = MdBuscador.Campo_descripcion_tablas
            End If
            keyAscii = 0
        End If
        If keyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Mensaje(funcion.descripcion_rango(TextBox1, Label2, "NUMRUTA", "RUTAS", "DESRUTA", EmpCodigo))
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
    ''' Enter goes to Cargar only once a destination has enabled it; otherwise it asks for a
    ''' destination. The asterisk search works as in TextBox1 but fills TextBox2 and Label4.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim keyAscii As Long = Asc(e.KeyChar)
        If keyAscii = 13 Then
            If cmdCargar.Enabled = True Then
                cmdCargar.Focus()
            Else
                Mensaje("Seleccione una direccion")
                cmddireccion.Focus()
            End If
        End If
        If keyAscii = 42 Then
            MdBuscador.Buscar_Tabla("RUTAS", "DESRUTA", "CODRUTA", "NUMRUTA", "Buscar Rutas", "", "", "", "", "", "", "", "", "", "", "", "")
            If Not (MdBuscador.Campo_clave_tablas = 0) Then
                TextBox2.Tag = MdBuscador.Campo_clave_tablas
                TextBox2.Text = MdBuscador.Campo_numero_tablas
                Label4.Text = MdBuscador.Campo_descripcion_tablas
            End If
            keyAscii = 0
        End If
        If keyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Mensaje(funcion.descripcion_rango(TextBox2, Label4, "NUMRUTA", "RUTAS", "DESRUTA", EmpCodigo))
    End Sub
    ''' <summary>
    ''' Cuts fixed character positions from the culture-formatted date and time, so it needs a
    ''' dd/MM/yyyy short date and a long time with a two-digit hour. Example: time 09:07:45 gives HH
    ''' 09, MIN 07, SS 45, and FECHA orders the parts year, month, day, hour, minute, second.
    ''' </summary>
    Private Sub generar_fecha()
        DD = Mid(Now.ToShortDateString, 1, 2)
        MM = Mid(Now.ToShortDateString, 4, 2)
        AA = Mid(Now.ToShortDateString, 7, 4)
        HH = Mid(Now.ToLongTimeString, 1, 2)
        MIN = Mid(Now.ToLongTimeString, 4, 2)
        SS = Mid(Now.ToLongTimeString, 7, 2)
        FECHA = AA & MM & DD & HH & MIN & SS
    End Sub
End Class
