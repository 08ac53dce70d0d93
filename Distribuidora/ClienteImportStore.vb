' Exports client records to a tab-separated text file through a three-step wizard whose current
' hint is shown in Label10. First the user picks a destination folder, which gets a timestamped
' file name. Then Cargar checks the client-number range and status choice, turns them into a
' condition string and loads the matching rows into dtDescripcion. Finally Exportar writes one
' line per row. Window state and the two gradient colours are read from ElriVo.xml next to the
' executable on load and written back on closing; Limpiar resets the wizard after cancel, an empty
' load or a finished export.
Imports SentClientes
Imports System.IO
Public Class ClienteImportStore
    Inherits System.Windows.Forms.Form

    Private CargarDatos As Boolean = True
    ''' <summary>
    ''' Source of the export rows; cargar_tabla passes it the company code and the condition string.
    ''' </summary>
    Private SentCliente As SentImport.SentImports
    Private funcionCadena As Funcion.Cadenas
    ''' <summary>
    ''' dtDescripcion holds the rows from the last load; Crear_Archivo reads it and Limpiar empties
    ''' it, so it must exist before Limpiar first runs.
    ''' </summary>
    Private dtCodigo, dtDescripcion As DataTable
    ''' <summary>
    ''' Timestamp parts filled by generar_fecha; FECHA is their 14-character concatenation.
    ''' </summary>
    Private AA, MM, DD, HH, MIN, SS, FECHA As String
    ''' <summary>
    ''' Condition fragment rebuilt by armar_condiciones before every load.
    ''' </summary>
    Private condiciones As String
    Private cantidad_registros As Integer
    Private Color1 As String
    Private Color2 As String
    ''' <summary>
    ''' temp01 to temp14 hold the columns of the output line being built; temp02 is reset after each
    ''' row.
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
    Private AUX As String
    Private temp15, temp16 As String

#Region " Windows Form Designer generated code "

	Public Sub New()
		MyBase.New()

        SentCliente = New SentImport.SentImports
        funcionCadena = New Funcion.Cadenas
		'Requerido para el Diseñador de Windows Forms
		
        InitializeComponent()

		'Agregar cualquier inicialización después de la llamada a InitializeComponent()

	End Sub

#End Region

    ''' <summary>
    ''' Any colour change repaints the gradient and records the colour name for _Closing to save.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        'Cause a repaint with every color change
        Me.Refresh()
        ' Colour names are stored so that ColorDesdeNombre in Configuraciones can read them back.
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub
    ''' <summary>
    ''' Paints a diagonal gradient from TopLeftColor to BottomRightColor over the client area
    ''' instead of the plain background.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim linearBrush As System.Drawing.Brush

        ' When the form is minimised the client rectangle can be empty and the brush constructor
        ' throws; the empty Catch lets painting be skipped, and Finally disposes the brush only if
        ' it was created.
        Try
            'Use the ColorPicker's Color property to set the start and end
            'colors of the gradient
            linearBrush = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)

            'fill the background
            e.Graphics.FillRectangle(linearBrush, Me.ClientRectangle)
        Catch
        Finally
            If Not linearBrush Is Nothing Then linearBrush.Dispose()
        End Try

    End Sub
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        'Refresh form when Resized
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Applies saved settings from the Usuario section: an add entry whose key equals the form name
    ''' sets maximised ("1") or normal, and keys with suffix Color1 or Color2 set the gradient
    ''' colours.
    ''' </summary>
    Private Sub Configuraciones()
        Dim raizInfo As New FileInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
        Dim doc As New System.Xml.XmlDocument
        Dim configuracion As New FileInfo(raizInfo.Directory.FullName + "\ElriVo.xml")
        ' Throws if ElriVo.xml is missing next to the executable, or if it lacks
        ' configuration/Usuario.
        doc.Load(configuracion.FullName)
        '
        For Each subNode As System.Xml.XmlNode In doc.Item("configuration").Item("Usuario")
            If subNode.Name = "add" Then
                If (subNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString) Then
                    If (subNode.Attributes.GetNamedItem("value").Value = "1") Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If (subNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1") Then
                    Me.TopLeftColor.Color = ColorDesdeNombre(subNode.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If (subNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2") Then
                    Me.BottomRightColor.Color = ColorDesdeNombre(subNode.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Mirrors Configuraciones in reverse: updates the value of existing add entries for this form
    ''' and saves the file. Keys that are absent are not added.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim raizInfo As New FileInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
        Dim doc As New System.Xml.XmlDocument
        Dim configuracion As New FileInfo(raizInfo.Directory.FullName + "\ElriVo.xml")
        doc.Load(configuracion.FullName)
        '
        For Each subNode As System.Xml.XmlNode In doc.Item("configuration").Item("Usuario")
            If subNode.Name = "add" Then
                If (subNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString) Then
                    If (Me.WindowState = FormWindowState.Maximized) Then
                        subNode.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        subNode.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If (subNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1") Then
                    subNode.Attributes.GetNamedItem("value").Value = Color1
                End If
                If (subNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2") Then
                    subNode.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        doc.Save(configuracion.FullName)
    End Sub

    ''' <summary>
    ''' Esc (character 27) closes the form; attached to the form's KeyPress in Texto.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Dim tecla As Short = Asc(e.KeyChar)
        If tecla = 27 Then Me.Close()
    End Sub
    ''' <summary>
    ''' Returns the wizard to step 1: clears inputs, labels and loaded rows, disables both action
    ''' buttons and selects the all-status option, so any load must start again from choosing a
    ''' destination.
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
    ''' Creates the data tables and sets captions and tooltips; it must run before Limpiar, which
    ''' clears dtDescripcion's rows.
    ''' </summary>
    Private Sub Texto()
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

    ''' <summary>
    ''' Order matters: Texto creates the tables Limpiar uses, and Configuraciones runs last so the
    ''' saved window state and colours override defaults.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Texto()
        Limpiar()
        AsignarEventos(Me)
        Configuraciones()
    End Sub

    ''' <summary>
    ''' Choosing a destination builds the full file path in TextBox3 and moves the hint to step 2.
    ''' </summary>
    Private Sub cmddireccion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmddireccion.Click
        buscar_direccion()
        generar_nombre_archivo()


        asistente(2)

    End Sub
    Private Sub buscar_direccion()
        direccion.Description = "Seleccione una Direccion para el Archivo"
        direccion.ShowNewFolderButton = True
        direccion.RootFolder = Environment.SpecialFolder.Desktop
        ' Cancelling the dialog leaves TextBox3 empty, which keeps Cargar disabled in
        ' generar_nombre_archivo.
        If direccion.ShowDialog() = DialogResult.OK Then
            TextBox3.Text = direccion.SelectedPath
        Else
            TextBox3.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Appends "ImportStore_" plus the timestamp and ".txt" to the chosen folder, adding a
    ''' backslash only when the path does not already end in one.
    ''' </summary>
    Private Sub generar_nombre_archivo()
        generar_fecha()

        If TextBox3.Text.Trim.Length > 0 Then
            ' Checks the character at the trimmed length. For a root folder such as "D:\" (length
            ' 3) that character is "\", so no separator is added.
            If Mid(TextBox3.Text, TextBox3.Text.Trim.Length, 1) = "\" Then
                TextBox3.Text = TextBox3.Text + "ImportStore_" + FECHA + ".txt"
            Else
                TextBox3.Text = TextBox3.Text + "\ImportStore_" + FECHA + ".txt"
            End If
        End If

        cmdCargar.Enabled = TextBox3.Text.Trim.Length > 0

    End Sub

    ''' <summary>
    ''' Step 2: validates, builds the conditions and loads rows; the hint only advances to step 3
    ''' when the load enabled Exportar, that is, found rows.
    ''' </summary>
    Private Sub cmdCargar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCargar.Click

        ' Tests the destination path in TextBox3.
        If TextBox3.Text.Trim <> "" Then
            If validaciones() Then
                armar_condiciones()
                cargar_tabla()
                If cmdExportar.Enabled Then asistente(3)
            End If
        Else
            Mensaje("Por Favor Seleccione una dirección de destino para el archivo")
            cmddireccion.Focus()
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Replaces dtDescripcion with the table returned for the company and conditions. With no rows
    ''' the wizard is reset; otherwise Exportar is enabled and the count is reported.
    ''' </summary>
    Private Sub cargar_tabla()
        dtDescripcion.Rows.Clear()
        dtDescripcion = SentCliente.CARGAR_ImportStore(EmpCodigo, condiciones)
        If dtDescripcion.Rows.Count <= 0 Then
            Mensaje("No existe registros a exportar..Favor Verifique")
            Limpiar()
            Exit Sub
        Else
            cmdExportar.Enabled = True
            cantidad_registros = dtDescripcion.Rows.Count
            Mensaje(cantidad_registros & " - Registros a Exportar")
        End If
    End Sub

    Private Sub cmdExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportar.Click
        Crear_Archivo()
    End Sub
    ''' <summary>
    ''' Step 3: writes every loaded row to the path in TextBox3 through file number 1, which Finally
    ''' always closes.
    ''' </summary>
    Private Sub Crear_Archivo()
        asistente(4)
        Dim i As Integer = 0
        Try
            ' Output mode creates the file or overwrites an existing one.
            FileOpen(1, TextBox3.Text, OpenMode.Output, OpenAccess.Write)
            For n As Long = 0 To dtDescripcion.Rows.Count - 1
                temp01 = dtDescripcion.Rows(n).Item("cdStore")
                ' Status text comes from CDSTATUS: 1 gives "ACT" and 0 gives "DEACT". With a
                ' single-status option, rows of the other status get an empty field.
                If RadioButton1.Checked And dtDescripcion.Rows(n).Item("CDSTATUS") = 1 Then temp02 = "ACT"
                If RadioButton2.Checked And dtDescripcion.Rows(n).Item("CDSTATUS") = 0 Then temp02 = "DEACT"
                If RadioButton3.Checked Then
                    If dtDescripcion.Rows(n).Item("CDSTATUS") = 1 Then
                        temp02 = "ACT"
                    ElseIf dtDescripcion.Rows(n).Item("CDSTATUS") = 0 Then
                        temp02 = "DEACT"
                    End If
                End If

                ' Each line has 14 tab-separated fields: store code, status, the constant "LATAM",
                ' name, corporate name, two class codes, city, region, address, the constant "0"
                ' and three empty fields.
                temp03 = "LATAM"
                ' Values are converted to String implicitly; a DBNull in any column throws and is
                ' handled by the Catch below.
                temp04 = dtDescripcion.Rows(n).Item("dsName")
                temp05 = dtDescripcion.Rows(n).Item("dsCorporateName")
                temp06 = dtDescripcion.Rows(n).Item("cdClass1")
                temp07 = dtDescripcion.Rows(n).Item("cdClass2")
                temp08 = dtDescripcion.Rows(n).Item("cdCity")
                temp09 = dtDescripcion.Rows(n).Item("cdRegion")
                temp10 = dtDescripcion.Rows(n).Item("nmAddress")

                ' An empty address is replaced by the region code.
                If temp10 = "" Then temp10 = temp09
                temp11 = "0"
                temp12 = ""
                temp13 = ""
                temp14 = ""

                i = temp12.Length
                i = temp13.Length
                i = temp14.Length


                AUX = temp01 + vbTab + temp02 + vbTab + temp03 + vbTab + temp04 + vbTab + temp05 + vbTab + temp06 + vbTab + temp07 + vbTab + temp08 + vbTab + temp09 + vbTab + temp10 + vbTab + temp11 + vbTab + temp12 + vbTab + temp13 + vbTab + temp14

                Dim cadena As Long = AUX.Trim.Length
                PrintLine(1, AUX)

                temp02 = ""
            Next
        Catch exc As Exception
            MsgBox(exc.ToString)
            Mensaje("Dirección No Válida")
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
    ''' Shows the hint for wizard step 1 to 4 in Label10; any other value leaves the label
    ''' unchanged.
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
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' Builds the SQL condition fragment. Each clause starts with "AND" and quotes are doubled
    ''' inside the values. For Desde "100", an empty Hasta and the all-status option, the result is
    ''' "AND C.NUMCLIENTE &gt;= '100' AND (C.CLIENTEACTIVO= 0 OR C.CLIENTEACTIVO= 1) ".
    ''' </summary>
    Private Sub armar_condiciones()
        condiciones = ""
        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length > 0 Then
            ' Client numbers are quoted, so the range compares as text.
            condiciones = condiciones & "AND C.NUMCLIENTE >= '" & TextBox1.Text.Trim.Replace("'", "''") & "' AND C.NUMCLIENTE <= '" & TextBox2.Text.Trim.Replace("'", "''") & "' "
        End If
        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length = 0 Then
            condiciones = condiciones & "AND C.NUMCLIENTE >= '" & TextBox1.Text.Trim.Replace("'", "''") & "' "
        End If
        If TextBox1.Text.Trim.Length = 0 And TextBox2.Text.Trim.Length > 0 Then
            condiciones = condiciones & "AND C.NUMCLIENTE <= '" & TextBox2.Text.Trim.Replace("'", "''") & "' "
        End If

        If RadioButton1.Checked Then
            condiciones = condiciones & "AND C.CLIENTEACTIVO = 1 "
        End If

        If RadioButton2.Checked Then
            condiciones = condiciones & "AND C.CLIENTEACTIVO = 0 "
        End If

        If RadioButton3.Checked Then
            condiciones = condiciones & "AND (C.CLIENTEACTIVO= 0 OR C.CLIENTEACTIVO= 1) "
        End If
    End Sub
    ''' <summary>
    ''' Rejects a range whose Desde is greater than Hasta and clears both boxes. The check compares
    ''' text, so "9" against "10" is refused as out of order. It also requires one status option to
    ''' be selected.
    ''' </summary>
    Public Function validaciones() As Boolean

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
    ''' Up and Down arrows move focus through the fields: TextBox1 goes up to TextBox3 and down to
    ''' TextBox2.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case (e.KeyCode)
            Case Keys.Up
                TextBox3.Focus()
            Case Keys.Down
                TextBox2.Focus()
        End Select
    End Sub
    ''' <summary>
    ''' Enter (13) moves to TextBox2. "*" (42) opens the client lookup, and the box, its Tag and
    ''' Label2 are updated only when Campo_clave_tablas comes back non-zero.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim tecla As Long = Asc(e.KeyChar)
        If tecla = 13 Then TextBox2.Focus()
        If tecla = 42 Then
            Buscar_Tabla("CLIENTES", "APELLIDO", "CODCLIENTE", "NUMCLIENTE", "Buscar Clientes", _
                                                                            "", "", "", "", "", "", "", _
                                                                            "", "", "", "", "")
            If Campo_clave_tablas <> 0 Then
                TextBox1.Tag = Campo_clave_tablas
                TextBox1.Text = Campo_numero_tablas
                Label2.Text = Campo_descripcion_tablas
            End If
            ' Setting tecla to 0 marks the key handled, so the "*" is not typed into the box.
            tecla = 0
        End If
        If tecla = 0 Then e.Handled = True

    End Sub
    Private Sub TextBox1_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Mensaje(funcion.descripcion_rango(TextBox1, Label2, "NUMCLIENTE", "CLIENTES", "APELLIDO", EmpCodigo))
    End Sub

    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case (e.KeyCode)
            Case Keys.Up
                TextBox1.Focus()
            Case Keys.Down
                cmddireccion.Focus()
        End Select
    End Sub
    ''' <summary>
    ''' Enter goes to Cargar when a destination already enabled it, otherwise prompts for the
    ''' destination; "*" works as in TextBox1.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim tecla As Long = Asc(e.KeyChar)
        If tecla = 13 Then
            If cmdCargar.Enabled Then
                cmdCargar.Focus()
            Else
                Mensaje("Seleccione una direccion")
                cmddireccion.Focus()
            End If

        End If
        If tecla = 42 Then
            Buscar_Tabla("CLIENTES", "APELLIDO", "CODCLIENTE", "NUMCLIENTE", "Buscar Clientes", _
                                                                            "", "", "", "", "", "", "", _
                                                                            "", "", "", "", "")
            If Campo_clave_tablas <> 0 Then
                TextBox2.Tag = Campo_clave_tablas
                TextBox2.Text = Campo_numero_tablas
                Label4.Text = Campo_descripcion_tablas
            End If
            tecla = 0
        End If
        If tecla = 0 Then e.Handled = True

    End Sub
    Private Sub TextBox2_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Mensaje(funcion.descripcion_rango(TextBox2, Label4, "NUMCLIENTE", "CLIENTES", "APELLIDO", EmpCodigo))
    End Sub
    ''' <summary>
    ''' Cuts the day, month and year from fixed positions 1, 4 and 7 of the short date, and the
    ''' hour, minute and second from positions 1, 4 and 7 of the long time. It then joins them as
    ''' year, month, day, hour, minute, second.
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



    Private Sub Label4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label4.Click

    End Sub
End Class
