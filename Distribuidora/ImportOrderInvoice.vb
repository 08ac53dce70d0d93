' This form exports order and invoice records to a tab-separated text file. The user picks a
' destination folder, which gets a timestamped file name. Cargar checks the inputs, builds a
' date-range SQL fragment from Fecha1 and Fecha2, and loads the matching rows through SentImports
' into dtDescripcion. Exportar writes one line per row, running two extra lookups per row through
' funcion, and then resets the form. Label10 shows the current step of this flow, set by asistente
' from 1 to 4. Window state and the two background gradient colours are read from ElriVo.xml
' beside the executable on load and written back on close.
Imports SentImport
Imports funcion
Public Class ImportOrderInvoice
    Dim CargarDatos As Boolean = True
    Dim SentImport As New SentImports()
    Dim funcionCadena As Cadenas = New Cadenas()
    Private dtCodigo As DataTable
    ''' <summary>
    ''' Holds the rows loaded by cargar_tabla and written by Crear_Archivo. Texto must create it
    ''' before Limpiar first runs, because Limpiar clears its rows.
    ''' </summary>
    Private dtDescripcion As DataTable
    Private Cantlineas As DataTable
    ''' <summary>
    ''' The timestamp parts are filled by generar_fecha, and FECHA is their concatenation.
    ''' condiciones holds the SQL fragment built by armar_condiciones for the load query.
    ''' </summary>
    Private AA, MM, DD, HH, MIN, SS, FECHA, condiciones As String
    Private cantidad_registros As Integer
    Private FechaDesde, FechaHasta, PRESUPUESTO, CODIGOVENTA As String
    ''' <summary>
    ''' Colour names kept current by ColorChanged and written to ElriVo.xml by _Closing under the
    ''' keys form name plus Color1 and Color2.
    ''' </summary>
    Private Color1 As String
    Private Color2 As String
    ''' <summary>
    ''' Buffers for one output line, in column order temp01 to temp16. They are class fields, so
    ''' each keeps the previous row's value until Crear_Archivo overwrites it.
    ''' </summary>
    Private temp01, temp02, temp03, temp04, temp05, temp06, temp07, temp08 As String
    Private temp09, temp10, temp11, temp12, temp13, temp14, temp15, temp16 As String
    Private AUX As String
#Region "FONDO Color"
    ''' <summary>
    ''' Refreshing repaints the background with the new colours through OnPaintBackground.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString()
        Color2 = BottomRightColor.Color.Name.ToString()
    End Sub
    ''' <summary>
    ''' Paints a diagonal gradient from the top-left colour to the bottom-right colour across the
    ''' whole client area, in place of the default background fill.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim LGB As Drawing.Brush
        Try
            'IMPORTANTE: Las propiedades ClientRectangle y DisplayRectangle 
            'retornan lo mismo..
            LGB = New Drawing.Drawing2D.LinearGradientBrush( _
            Me.ClientRectangle, _
            TopLeftColor.Color, _
            BottomRightColor.Color, _
            Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(LGB, Me.ClientRectangle)
        Catch
        Finally
            ' LGB stays Nothing when the brush constructor throws, as LinearGradientBrush does for
            ' an empty rectangle such as a minimized window's. The empty Catch lets painting
            ' continue without an error.
            If Not LGB Is Nothing Then LGB.Dispose()
        End Try
    End Sub
#End Region
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The gradient is stretched over the client area, so any size change needs a full repaint,
        ' not just the newly exposed strip.
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Reads ElriVo.xml from the folder of the executing assembly. Both the file and the
    ''' configuration/Usuario element must exist, or Load or the loop throws.
    ''' </summary>
    Private Sub Configuraciones()
        Dim oAssemblyProperty As System.Reflection.Assembly
        Dim ArchivoConfig As System.IO.FileInfo
        oAssemblyProperty = System.Reflection.Assembly.GetExecutingAssembly()
        Dim oDocument As New System.Xml.XmlDocument()
        Dim oxmlhijo As System.Xml.XmlNode
        Dim AppPath As String = oAssemblyProperty.Location
        Dim FilePath As String = AppPath
        FilePath = System.IO.Path.GetDirectoryName(AppPath)
        ArchivoConfig = New System.IO.FileInfo(FilePath & "\ElriVo.xml")
        ' With no resolver, external DTDs and entities referenced by the XML are not fetched while
        ' loading.
        oDocument.XmlResolver = Nothing
        oDocument.Load(ArchivoConfig.FullName)
        ' Only "add" children of configuration/Usuario are read. The key names this form (Me.Name)
        ' for the window state, or the form name plus Color1 or Color2 for the gradient colours.
        For Each oxmlhijo In oDocument.Item("configuration").Item("Usuario")
            If oxmlhijo.Name = "add" Then
                If oxmlhijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString() Then
                    ' Only the value "1" maximizes the window. Any other value gives a normal
                    ' window.
                    If oxmlhijo.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If oxmlhijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString() + "Color1" Then
                    Me.TopLeftColor.Color = ColorDesdeNombre(oxmlhijo.Attributes.GetNamedItem("value").Value.ToString())
                End If
                If oxmlhijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString() + "Color2" Then
                    Me.BottomRightColor.Color = ColorDesdeNombre(oxmlhijo.Attributes.GetNamedItem("value").Value.ToString())
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Reloads ElriVo.xml, rewrites the values of the entries whose keys match this form, and saves
    ''' the file. Keys that are missing from the file are not added, so their settings are not
    ''' persisted.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim oAssemblyProperty As System.Reflection.Assembly
        Dim ArchivoConfig As System.IO.FileInfo
        oAssemblyProperty = System.Reflection.Assembly.GetExecutingAssembly()
        Dim oDocument As New System.Xml.XmlDocument()
        Dim oxmlhijo As System.Xml.XmlNode
        Dim AppPath As String = oAssemblyProperty.Location
        Dim FilePath As String = AppPath
        FilePath = System.IO.Path.GetDirectoryName(AppPath)
        ArchivoConfig = New System.IO.FileInfo(FilePath & "\ElriVo.xml")
        oDocument.XmlResolver = Nothing
        oDocument.Load(ArchivoConfig.FullName)
        For Each oxmlhijo In oDocument.Item("configuration").Item("Usuario")
            If oxmlhijo.Name = "add" Then
                If oxmlhijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString() Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        oxmlhijo.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        oxmlhijo.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If oxmlhijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString() + "Color1" Then
                    oxmlhijo.Attributes.GetNamedItem("value").Value = Color1
                End If
                If oxmlhijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString() + "Color2" Then
                    oxmlhijo.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        'Finalmente grabamos el archivo de configuracion
        oDocument.Save(ArchivoConfig.FullName)
    End Sub
    ''' <summary>
    ''' Attached to the form's KeyPress in Texto. It sees keystrokes typed into child controls only
    ''' when the form's KeyPreview is enabled.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        ' 27 is the Escape character.
        Dim Key As Short = CShort(Asc(e.KeyChar))
        If Key = 27 Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Returns the form to step 1. It runs on load, on Cancelar, after a load that finds no rows
    ''' and after a successful export. Checking RadioButton3 means the option check in validaciones
    ''' passes after any reset.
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
        Cantlineas.Rows.Clear()
        cmdExportar.Enabled = False
        cmdCargar.Enabled = False
        asistente(1)
        TextBox1.Focus()
        Fecha1.ResetText()
        Fecha1.Text = Now.ToShortDateString
        Fecha2.ResetText()
        Fecha2.Text = Now.ToShortDateString
        ' Hiding the two client boxes leaves them empty after each reset, so the range check in
        ' validaciones has nothing to compare unless they are filled another way.
        TextBox1.Visible = False
        TextBox2.Visible = False
        RadioButton1.Checked = False
        RadioButton2.Checked = False
        RadioButton3.Checked = True
    End Sub
    ''' <summary>
    ''' Creates the tables and sets the captions and tooltips. It must run before Limpiar, which
    ''' clears dtDescripcion and Cantlineas.
    ''' </summary>
    Private Sub Texto()
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")
        Cantlineas = New DataTable("DESCRIPCION")
        Label1.Text = "Desde Fecha"
        Label3.Text = "Hasta Fecha"
        Label5.Text = "Exitencia"
        Label8.Text = "Dirección"
        Label9.Text = "Proceso De Exportación de Datos de Pedidos/Ventas"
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
        ' Texto runs once from _Load, so Salir is attached once.
        AddHandler Me.KeyPress, AddressOf Me.Salir
    End Sub
    ''' <summary>
    ''' Order matters: Texto creates the tables that Limpiar clears, and Configuraciones runs last
    ''' so the saved window state and colours override the designer defaults.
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
        asistente(2)
    End Sub
    Private Sub buscar_direccion()
        direccion.Description = "Seleccione una Direccion para el Archivo"
        direccion.ShowNewFolderButton = True
        direccion.RootFolder = Environment.SpecialFolder.Desktop
        ' Cancelling the dialog blanks TextBox3. generar_nombre_archivo then adds no file name,
        ' and cmdCargar_Click refuses to load.
        If direccion.ShowDialog = DialogResult.OK Then
            TextBox3.Text = direccion.SelectedPath
        Else
            TextBox3.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Appends "\ImportOrderInvoice_" plus the FECHA timestamp and ".txt" to the chosen folder. An
    ''' empty folder is left empty.
    ''' </summary>
    Private Sub generar_nombre_archivo()
        generar_fecha()
        If TextBox3.Text.Trim.Length > 0 Then
            If Mid(TextBox3.Text, TextBox3.Text.Trim.Length, 1) = "\" Then
                TextBox3.Text = TextBox3.Text + "\ImportOrderInvoice_" + FECHA + ".txt"
            Else
                TextBox3.Text = TextBox3.Text + "\ImportOrderInvoice_" + FECHA + ".txt"
            End If
        End If
        ' Cargar is enabled whatever the dialog returned. The real guard is the destination check
        ' in cmdCargar_Click.
        cmdCargar.Enabled = True
    End Sub
    ''' <summary>
    ''' Loading needs a non-empty destination and a passing validaciones. The step guide moves to 3
    ''' only when rows were found, because a load with no rows calls Limpiar, which disables
    ''' Exportar and shows step 1.
    ''' </summary>
    Private Sub cmdCargar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCargar.Click
        If TextBox3.Text <> "" Then
            If validaciones() = True Then
                armar_condiciones()
                cargar_tabla()
            End If
        Else

            Mensaje("Por Favor Seleccione una dirección de destino para el archivo")
            cmddireccion.Focus()
            Exit Sub

        End If
        If cmdExportar.Enabled Then asistente(3)
    End Sub
    ''' <summary>
    ''' Clears the old table's rows, then replaces the reference with the table returned for the
    ''' company code and the current condiciones.
    ''' </summary>
    Private Sub cargar_tabla()
        dtDescripcion.Rows.Clear()
        dtDescripcion = SentImport.CARGAR_ImportOrderInvoice(EmpCodigo, condiciones)
        If dtDescripcion.Rows.Count > 0 Then
            cmdExportar.Enabled = True
            cantidad_registros = dtDescripcion.Rows.Count
            Mensaje(cantidad_registros & " - Registros a Exportar")
        Else
            Mensaje("No existe registros a exportar..Favor Verifique")
            Limpiar()
        End If
    End Sub
    Private Sub cmdExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportar.Click
        Crear_Archivo()
    End Sub
    ''' <summary>
    ''' Writes every loaded row to the path in TextBox3, then resets the form. Step 4 is shown first
    ''' to warn that the write cannot be undone.
    ''' </summary>
    Private Sub Crear_Archivo()
        Dim i As Long
        Dim POS As Long
        Dim cntD As Integer = 0
        'Asistente
        asistente(4)
        Try
            ' OpenMode.Output creates the file or truncates an existing one. File number 1 is the
            ' handle that PrintLine writes to and that Finally closes.
            FileOpen(1, TextBox3.Text, OpenMode.Output, OpenAccess.Write)
            For i = 0 To dtDescripcion.Rows.Count - 1

                ' Column values are assigned to String fields through implicit conversion. A null
                ' column value throws here and ends the export in the Catch below.
                temp01 = dtDescripcion.Rows(i)("CDORDER")
                temp02 = dtDescripcion.Rows(i)("CDCREATIONUSER")
                temp03 = dtDescripcion.Rows(i)("CDSTORE")
                temp04 = dtDescripcion.Rows(i)("CDREGION")
                temp05 = dtDescripcion.Rows(i)("DTORDER")

                temp06 = dtDescripcion.Rows(i)("VIDISCUONTTOTAL")
                temp06 = temp06.Trim
                temp07 = dtDescripcion.Rows(i)("VITOTALORDER")
                temp07 = temp07.Trim
                temp09 = dtDescripcion.Rows(i)("CDROUTE")
                temp10 = "APPRO"
                temp11 = dtDescripcion.Rows(i)("CDINVOICE")
                temp12 = dtDescripcion.Rows(i)("DSDISPLAYTEXT")
                temp13 = dtDescripcion.Rows(i)("DTINVOICE")
                temp14 = dtDescripcion.Rows(i)("VITOTALINVOICE")
                temp14 = temp14.Trim
                temp16 = "LIBER"

                PRESUPUESTO = dtDescripcion.Rows(i)("PRESUPUESTO")
                CODIGOVENTA = dtDescripcion.Rows(i)("CODIGOVENTA")
                ' temp08 is the result of a COUNT over PRESUPUESTOVENTASDETALLE for this row's
                ' PRESUPUESTO. temp15 comes from a SUM of CANTIDADVENTA over VENTASDETALLE for
                ' this row's CODIGOVENTA, formatted by STR with no decimals and then trimmed.
                temp08 = funcion.DescripcionALVIREN_Tabla("COUNT(CODPRESUPUESTO)", "PRESUPUESTOVENTASDETALLE", "CODPRESUPUESTO", PRESUPUESTO)
                temp15 = funcion.DescripcionALVIREN_Tabla("STR(SUM(CANTIDADVENTA),20,0)", "VENTASDETALLE", "CODVENTA", CODIGOVENTA)
                temp15 = temp15.Trim

                ' Decimal points in the three amounts become commas, so "125.50" is written as
                ' "125,50".
                temp06 = temp06.Replace(".", ",")
                temp07 = temp07.Replace(".", ",")
                temp14 = temp14.Replace(".", ",")

                ' Sixteen fields joined by tab characters. temp10 and temp16 are the fixed texts
                ' APPRO and LIBER. PrintLine ends each record with a line terminator.
                AUX = temp01 + Chr(9) + temp02 + Chr(9) + temp03 + Chr(9) + temp04 + Chr(9) + temp05 + Chr(9) + temp06 + Chr(9) + temp07 + Chr(9) + temp08 + Chr(9) + temp09 + Chr(9) + temp10 + Chr(9) + temp11 + Chr(9) + temp12 + Chr(9) + temp13 + Chr(9) + temp14 + Chr(9) + temp15 + Chr(9) + temp16
                POS = AUX.Trim.Length
                PrintLine(1, AUX)
                temp02 = ""
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
            Mensaje("Dirección No Válida")
            Exit Sub
        Finally
            ' Runs on both success and failure, including after the Exit Sub in Catch, so file
            ' number 1 is always released.
            FileClose(1)
        End Try
        Mensaje("Operación Finalizada Exitosamente....!!!")
        Limpiar()
    End Sub
    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Limpiar()
    End Sub
    ''' <summary>
    ''' Sets the step hint in Label10. Values other than 1 to 4 leave the current hint unchanged.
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
    ''' Rebuilds condiciones from the two date controls. Each fragment starts with AND and ends with
    ''' a space, so fragments can be concatenated.
    ''' </summary>
    Private Sub armar_condiciones()

        condiciones = ""

        ' Text is overwritten with the control's FechaANSI value. The substrings below read it as
        ' eight characters in yyyyMMdd order.
        Fecha1.Text = Fecha1.FechaANSI
        Fecha2.Text = Fecha2.FechaANSI

        ' Characters 0-3, 4-5 and 6-7 become yyyy/MM/dd. For example, yyyyMMdd text 20231105
        ' becomes 2023/11/05.
        FechaDesde = Fecha1.Text.Substring(0, 4) + "/" + Fecha1.Text.Substring(4, 2) + "/" + Fecha1.Text.Substring(6, 2)
        FechaHasta = Fecha2.Text.Substring(0, 4) + "/" + Fecha2.Text.Substring(4, 2) + "/" + Fecha2.Text.Substring(6, 2)

        ' Both dates present gives an inclusive range on PR.FECHAPRESUPUESTO. The next two
        ' branches give an open-ended bound from the FechaCadena value when only one date is
        ' present.
        If Fecha1.Text.Trim.Length <> 0 And Fecha2.Text.Trim.Length <> 0 Then
            condiciones = condiciones + "AND PR.FECHAPRESUPUESTO >= '" + FechaDesde + "'  AND PR.FECHAPRESUPUESTO <= '" + FechaHasta + "' "
        End If

        If Fecha1.Text.Trim.Length <> 0 And Fecha2.Text.Trim.Length = 0 Then
            condiciones = condiciones + "AND PR.FECHAPRESUPUESTO >= CAST('" + Fecha1.FechaCadena + "' AS DATETIME) "
        End If

        If Fecha1.Text.Trim.Length = 0 And Fecha2.Text.Trim.Length <> 0 Then
            condiciones = condiciones + "AND PR.FECHAPRESUPUESTO <= CAST('" + Fecha2.FechaCadena + "' AS DATETIME) "
        End If

    End Sub
    ''' <summary>
    ''' Returns False when a client range is reversed or when no existence option is chosen. On a
    ''' reversed range it also clears the range boxes and their labels.
    ''' </summary>
    Public Function validaciones() As Boolean
        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length > 0 Then
            ' The comparison is on trimmed text, not numbers, so "9" is greater than "10" and that
            ' pair is rejected.
            If (TextBox1.Text.Trim > TextBox2.Text.Trim) Then
                Mensaje("El Hasta no puede ser menor al Desde....Verifique")
                TextBox1.Text = ""
                Label2.Text = ""
                TextBox2.Text = ""
                Label4.Text = ""
                TextBox1.Focus()

                Return False
            End If
        End If
        If (RadioButton1.Checked = False) And (RadioButton2.Checked = False) And (RadioButton3.Checked = False) Then
            Mensaje("Seleccione una opción de Existencia por favor")
            RadioButton1.Focus()
            Return False
        Else
            Return True
        End If
    End Function
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox3.Focus()
            Case Keys.Down
                TextBox2.Focus()
        End Select
    End Sub
    ''' <summary>
    ''' Enter moves focus to TextBox2. The asterisk (42) opens the client search, and its result
    ''' fills the key (Tag), number (Text) and name (Label2) only when a non-zero key comes back.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim Key As Long = Asc(e.KeyChar)

        If Key = 13 Then
            TextBox2.Focus()
        End If
        If Key = 42 Then
            Buscar_Tabla("CLIENTES", "APELLIDO", "CODCLIENTE", "NUMCLIENTE", "Buscar Clientes", "", "", "", "", "", "", "", "", "", "", "", "")
            If MdBuscador.Campo_clave_tablas <> 0 Then
                TextBox1.Tag = MdBuscador.Campo_clave_tablas
                TextBox1.Text = MdBuscador.Campo_numero_tablas
                Label2.Text = MdBuscador.Campo_descripcion_tablas
            End If
            ' Setting Key to 0 marks the keystroke handled, so the asterisk is not typed into the
            ' box.
            Key = 0
        End If
        If Key = 0 Then
            e.Handled = True
        End If
    End Sub
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Mensaje(funcion.descripcion_rango(TextBox1, Label2, "NUMCLIENTE", "CLIENTES", "APELLIDO", EmpCodigo))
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
        Dim Key As Long = Asc(e.KeyChar)

        ' Enter goes on to Cargar only once a destination has enabled it. Otherwise focus returns
        ' to the destination button.
        If Key = 13 Then
            If cmdCargar.Enabled = True Then
                cmdCargar.Focus()
            Else
                Mensaje("Seleccione una direccion")
                cmddireccion.Focus()
            End If

        End If
        If Key = 42 Then
            Buscar_Tabla("CLIENTES", "APELLIDO", "CODCLIENTE", "NUMCLIENTE", "Buscar Clientes", "", "", "", "", "", "", "", "", "", "", "", "")
            If MdBuscador.Campo_clave_tablas <> 0 Then
                TextBox2.Tag = MdBuscador.Campo_clave_tablas
                TextBox2.Text = MdBuscador.Campo_numero_tablas
                Label4.Text = MdBuscador.Campo_descripcion_tablas
            End If
            Key = 0
        End If
        If Key = 0 Then
            e.Handled = True
        End If
    End Sub
    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Mensaje(funcion.descripcion_rango(TextBox2, Label4, "NUMCLIENTE", "CLIENTES", "APELLIDO", EmpCodigo))
    End Sub
    ''' <summary>
    ''' Mid is 1-based: characters 1-2, 4-5 and 7-10 of the short date and 1-2, 4-5 and 7-8 of the
    ''' long time. FECHA therefore reads yyyyMMddHHmmss when the culture formats dates as dd/MM/yyyy
    ''' and times as HH:mm:ss.
    ''' </summary>
    Private Sub generar_fecha()
        DD = Mid(Now.ToShortDateString(), 1, 2)
        MM = Mid(Now.ToShortDateString(), 4, 2)
        AA = Mid(Now.ToShortDateString(), 7, 4)
        HH = Mid(Now.ToLongTimeString(), 1, 2)
        MIN = Mid(Now.ToLongTimeString(), 4, 2)
        SS = Mid(Now.ToLongTimeString(), 7, 2)
        FECHA = AA + MM + DD + HH + MIN + SS
    End Sub
    ''' <summary>
    ''' Up and Down move focus between TextBox3, Fecha1 and Fecha2. Marking the key handled stops
    ''' the date control from also acting on the arrow.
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
    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim key As Short = CShort(Asc(e.KeyChar))
        If key = 13 Then
            Fecha2.Focus()
        End If
        ' The asterisk shows the date control's own Mensaje text. Fecha2_KeyPress does the same
        ' for Fecha2.
        If key = 42 Then
            Mensaje(Fecha1.Mensaje)
        End If
    End Sub
    Private Sub Fecha2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim key As Short = CShort(Asc(e.KeyChar))
        If key = 13 Then
            TextBox3.Focus()
        End If
        If key = 42 Then
            Mensaje(Fecha2.Mensaje)
        End If
    End Sub
End Class
