' Drives a step-by-step export of sales to a fixed-width text file. Picking a destination folder
' builds a file name from the distributor code and the current date and time. Cargar then checks
' the vendor, client and date ranges, turns them into an SQL condition fragment and loads the
' matching rows into dtDescripcion through sentventas. Exportar writes one line per row, and
' Limpiar returns the form to the first step, while asistente shows the hint for each step. Window
' state and the two gradient colours are read from ElriVo.xml on load and written back on close.
Imports System.Windows.Forms
Imports System.IO
Public Class Ventas

    Private CargarDatos As Boolean = True
    ''' <summary>
    ''' Data-access object; cargar_tabla calls its CARGAR_DATOS to fill dtDescripcion.
    ''' </summary>
    Private sentventas As New SentVentas.Ventas
    Private dtCodigo As DataTable
    ''' <summary>
    ''' Rows awaiting export: created in Texto, replaced by each load in cargar_tabla, cleared by
    ''' Limpiar and read row by row by Crear_Archivo.
    ''' </summary>
    Private dtDescripcion As DataTable
    ''' <summary>
    ''' Parts of the current date and time cut out by generar_fecha; FECHA is their year, month,
    ''' day, hour and minute joined, used in the file name.
    ''' </summary>
    Private AA, MM, DD, HH, MIN, FECHA As String
    ''' <summary>
    ''' SQL condition fragment rebuilt by armar_condiciones before each load.
    ''' </summary>
    Private condiciones As String
    ''' <summary>
    ''' Row count of the last successful load; it sets the progress bar maximum and is the divisor
    ''' of the percentage in Crear_Archivo.
    ''' </summary>
    Private cantidad_registros As Integer

    ''' <summary>
    ''' Colour names recorded by ColorChanged and written to ElriVo.xml by _Closing.
    ''' </summary>
    Private Color1, Color2 As String

    ''' <summary>
    ''' Per-row working strings of Crear_Archivo: temp01 to temp10 hold the column values, temp11 to
    ''' temp16 the padded quantity and amount pieces, and AUX the finished line.
    ''' </summary>
    Private temp01, temp02, temp03, temp04, temp05, temp06 As String  'variables de texto
    Private temp07, temp08, temp09, temp10 As String  'variables de cantidad
    Private temp11, temp12, temp13, temp14 As String  'variables de cantidad
    Private temp15, temp16 As String  'variables de cantidad
    Private AUX As String

    ''' <summary>
    ''' Repaints so the gradient uses the new colour, and keeps each colour's Color.Name (a
    ''' known-colour name, or hex ARGB text for other colours) so the close handler can save it.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString()
        Color2 = BottomRightColor.Color.Name.ToString()
    End Sub
    ''' <summary>
    ''' Fills the whole client area with a diagonal gradient from TopLeftColor to BottomRightColor
    ''' in place of the default background.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim myBrush As Brush
        ' Errors from building or drawing the brush, such as one for an empty client area, are
        ' swallowed so painting never throws; Finally disposes the brush only if it was created.
        Try
            myBrush = New System.Drawing.Drawing2D.LinearGradientBrush(ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(myBrush, ClientRectangle)
        Catch
        Finally
            If Not myBrush Is Nothing Then
                myBrush.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The gradient depends on the client size, so a resize forces a full repaint.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Reads ElriVo.xml from the executable's folder. Under configuration/Usuario, the add entry
    ''' keyed by the form name holds "1" for maximized and anything else for normal; keys with
    ''' Color1 and Color2 appended hold colour names. Load throws if the file is missing.
    ''' </summary>
    Private Sub Configuraciones()
        ' The settings file is located next to the running assembly, not in the working directory.
        Dim Ensamblado As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim fiArchivo As New FileInfo(Path.GetDirectoryName(Ensamblado.Location) + "\ElriVo.xml")

        ' Cargar el XML desde el Archivo Físico
        Dim docXML As Xml.XmlDocument = New Xml.XmlDocument
        docXML.Load(fiArchivo.FullName)

        ' Buscamos el Nodo de configuración del Usuario
        For Each ningunNodo As Xml.XmlNode In docXML.Item("configuration").Item("Usuario")
            If ningunNodo.Name = "add" Then
                If ningunNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If ningunNodo.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If ningunNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    TopLeftColor.Color = ColorDesdeNombre(ningunNodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If ningunNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    BottomRightColor.Color = ColorDesdeNombre(ningunNodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Writes the current settings back into the same ElriVo.xml entries Configuraciones reads: "1"
    ''' for a maximized window and "0" otherwise, plus the colour names from ColorChanged. Only
    ''' existing add entries are updated, so a key absent from the file is never created, and the
    ''' file is saved even when nothing matched.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim Ensamblado As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim fiArchivo As New FileInfo(Path.GetDirectoryName(Ensamblado.Location) + "\ElriVo.xml")

        ' Cargar el XML desde el Archivo Físico
        Dim docXML As Xml.XmlDocument = New Xml.XmlDocument
        docXML.Load(fiArchivo.FullName)

        ' Buscamos el Nodo de configuración de cada Control
        For Each ningunNodo As Xml.XmlNode In docXML.Item("configuration").Item("Usuario")
            If ningunNodo.Name = "add" Then
                If ningunNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If WindowState = FormWindowState.Maximized Then
                        ningunNodo.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        ningunNodo.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If ningunNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    ningunNodo.Attributes.GetNamedItem("value").Value = Color1
                End If
                If ningunNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    ningunNodo.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        docXML.Save(fiArchivo.FullName)
    End Sub
    ''' <summary>
    ''' Escape (character code 27) closes the form; Texto attaches this to the form's KeyPress
    ''' event.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Int16 = 0

        KeyAscii = CShort(Asc(e.KeyChar))
        If KeyAscii = 27 Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Returns the form to step 1: clears every filter, label, destination and loaded row, disables
    ''' Cargar and Exportar, hides the progress bar and shows the first hint. dtDescripcion must
    ''' already exist, so Texto has to run before this.
    ''' </summary>
    Private Sub Limpiar()
        TextBox1.Tag = 0
        TextBox1.Text = ""
        TextBox2.Text = ""
        TextBox4.Text = ""
        TextBox5.Text = ""
        TextBox3.Text = ""
        Fecha1.ResetText()
        Fecha2.ResetText()
        Label2.Text = ""
        Label4.Text = ""
        Label5.Text = ""
        Label11.Text = ""
        Label7.Text = ""
        Label15.Text = ""
        dtDescripcion.Rows.Clear()
        cmdExportar.Enabled = False
        cmdCargar.Enabled = False
        asistente(1)
        TextBox1.Focus()
        ProgressBar1.Visible = False
    End Sub
    ''' <summary>
    ''' Creates both tables and sets captions and tooltips; it must run before Limpiar, which clears
    ''' dtDescripcion.
    ''' </summary>
    Private Sub Texto()
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")
        Label1.Text = "Desde Vendedor"
        Label3.Text = "Hasta Vendedor"
        Label6.Text = "Desde Cliente"
        Label12.Text = "Hasta Cliente"
        Label13.Text = "Desde Fecha"
        Label14.Text = "Hasta Fecha"
        Label8.Text = "Dirección"
        Label9.Text = "Proceso De Exportación de Ventas"
        cmddireccion.Text = "&Destino"
        cmdExportar.Text = "&Exportar"
        cmdCancelar.Text = "&Cancelar"
        cmdCargar.Text = "&Cargar"
        Tool1.SetToolTip(Me.cmdExportar, "Generar el Archivo a Exportar")
        Tool1.SetToolTip(Me.cmdCancelar, "Cancela la Operación")
        Tool1.SetToolTip(Me.cmddireccion, "Elija una dirección para el Archivo")
        Tool1.SetToolTip(Me.cmdCargar, "Genera los Registros a Exportar")
        AddHandler KeyPress, AddressOf Salir
    End Sub
    ''' <summary>
    ''' Order matters: Texto creates the table Limpiar clears, and Configuraciones then applies the
    ''' saved window state and colours.
    ''' </summary>
    Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Texto()
        Limpiar()
        AsignarEventos(Me)
        Configuraciones()
    End Sub
    ''' <summary>
    ''' Even when the folder dialog is cancelled and the destination is empty, Cargar is enabled and
    ''' the step 2 hint shown; cmdCargar_Click then stops on the empty destination.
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
        ' A cancelled dialog leaves TextBox3 empty, which generar_nombre_archivo then leaves
        ' untouched.
        If direccion.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TextBox3.Text = direccion.SelectedPath
        Else
            TextBox3.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Appends the file name to the chosen folder, adding a backslash unless the path already ends
    ''' with one, as a drive root does; the name is the distributor code, "sal" and FECHA, then
    ''' ".txt".
    ''' </summary>
    Private Sub generar_nombre_archivo()
        generar_fecha()
        If TextBox3.Text.Trim.Length > 0 Then
            If Mid(TextBox3.Text, TextBox3.Text.Trim.Length, 1) = "\" Then
                TextBox3.Text = TextBox3.Text & Principal.codigodistribuidor & "sal" & FECHA & ".txt"
            Else
                TextBox3.Text = TextBox3.Text & "\" & Principal.codigodistribuidor & "sal" & FECHA & ".txt"
            End If
        End If
        cmdCargar.Enabled = True
    End Sub
    ''' <summary>
    ''' Cuts the parts out of the short date and long time strings by fixed position, so it expects
    ''' day at 1-2, month at 4-5 and year at 7-10 of the date, and hour and minute at 1-2 and 4-5 of
    ''' the time; e.g. a time text of 14:30:15 gives HH 14 and MIN 30.
    ''' </summary>
    Private Sub generar_fecha()
        DD = Mid(Now.ToShortDateString, 1, 2)
        MM = Mid(Now.ToShortDateString, 4, 2)
        AA = Mid(Now.ToShortDateString, 7, 4)
        HH = Mid(Now.ToLongTimeString, 1, 2)
        MIN = Mid(Now.ToLongTimeString, 4, 2)
        FECHA = AA & MM & DD & HH & MIN
    End Sub
    ''' <summary>
    ''' Loads only when a destination exists and the ranges pass validaciones; the step 3 hint
    ''' appears only if the load enabled Exportar.
    ''' </summary>
    Private Sub cmdCargar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCargar.Click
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
        If cmdExportar.Enabled Then asistente(3)
    End Sub
    ''' <summary>
    ''' Clears the previous rows and replaces the table with a fresh result for EmpCodigo, the start
    ''' date text and condiciones. An empty result resets the whole form through Limpiar, so the
    ''' destination has to be chosen again; otherwise it enables Exportar and records the count the
    ''' export's progress display relies on.
    ''' </summary>
    Private Sub cargar_tabla()
        dtDescripcion.Rows.Clear()
        dtDescripcion = sentventas.CARGAR_DATOS(EmpCodigo, Fecha1.FechaCadena, condiciones)
        If dtDescripcion.Rows.Count <= 0 Then
            Mensaje("No existe registros a exportar..Favor Verifique")
            Limpiar()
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
    ''' Writes one fixed-width line per loaded row through file number 1. Each line is the six text
    ''' columns as they are, then the quantity as 18 integer digits plus 2 decimals, the NPS amount
    ''' as 18 integer digits plus 6 decimals, then the start and end dates. Any error, including a
    ''' DBNull column that CType cannot turn into a String, shows the exception and aborts; success
    ''' resets the form with Limpiar.
    ''' </summary>
    Private Sub Crear_Archivo()
        Dim i As Long
        Dim A As Long
        Dim B As Integer
        Dim ARREGLO() As String

        asistente(4)


        Try
            ' Output mode creates the file or truncates an existing one; Finally always closes it,
            ' even after Exit Sub in the Catch.
            FileOpen(1, TextBox3.Text, OpenMode.Output, OpenAccess.Write)
            ProgressBar1.Maximum = cantidad_registros
            ProgressBar1.Minimum = 0
            ProgressBar1.Step = 1
            ProgressBar1.Visible = True
            For A = 0 To dtDescripcion.Rows.Count - 1


                ' The percentage is taken before the row is written, so with 4 rows it reads 0%,
                ' 25%, 50% and 75%; Refresh paints it while the loop keeps the form busy.
                Label15.Text = Math.Round((A * 100) / cantidad_registros, 0) & "%"
                Label15.Refresh()
                temp01 = CType(dtDescripcion.Rows(A).Item("CODIGOSAP"), String)
                temp02 = CType(dtDescripcion.Rows(A).Item("NUMCLIENTE"), String)
                temp03 = CType(dtDescripcion.Rows(A).Item("PROMOCION"), String)
                temp04 = CType(dtDescripcion.Rows(A).Item("NUMVENDEDOR"), String)
                temp05 = CType(dtDescripcion.Rows(A).Item("NUMPRODUCTO"), String)
                temp06 = CType(dtDescripcion.Rows(A).Item("EAN13"), String)
                temp07 = CType(dtDescripcion.Rows(A).Item("CANTIDAD"), String)
                temp08 = CType(dtDescripcion.Rows(A).Item("VENTANPS"), String)
                temp09 = CType(dtDescripcion.Rows(A).Item("FECHAINICIO"), String)
                temp10 = CType(dtDescripcion.Rows(A).Item("FECHAFIN"), String)
                ' The quantity's fraction digits after the comma, at most two; for a whole quantity
                ' none, which the loop below pads to "00".
                temp11 = CDec(temp07) - Int(CDec(temp07))
                ' Appending a comma before splitting keeps index 1 valid when the fraction has
                ' none: a fraction of 0 gives "0," and so an empty string. The split expects the
                ' culture to write decimals with a comma; e.g. quantity 12,5 gives fraction "0,5",
                ' then "5", padded below to "50".
                temp11 = Mid((temp11 & ",").Split(",")(1), 1, 2)
                ' Integer part of the quantity, left-padded below to 18 digits.
                temp12 = CType(Int(CDec(temp07)), String)
                ' Fraction of VENTANPS, whose digits after the comma become the six decimal
                ' places.
                temp13 = CDec(temp08) - Int(CDec(temp08))
                temp14 = CType(Int(CDec(temp08)), String)
                ' A fraction text longer than six characters is rounded to six decimals; e.g.
                ' 0,1234567 (9 characters) becomes 0,123457.
                If temp13.Trim.Length > 6 Then
                    temp13 = CType(Math.Round(CDec(temp13), 6), String)
                End If
                ' A zero fraction has no comma and stays "0", which pads to "000000"; otherwise
                ' only the digits after the comma are kept.
                If InStr(temp13, ",") > 0 Then
                    ARREGLO = temp13.Split(",")
                    temp13 = ARREGLO(1)
                End If
                ' Right-pads the quantity decimals to exactly two digits; when temp11 already has
                ' two the range is empty and nothing is added.
                For i = 1 To 2 - temp11.Length
                    temp11 = temp11 & "0"
                Next

                ' Left-pads to 18 characters; a longer value is left as it is and widens the line.
                For i = 1 To 18 - temp12.Length

                    temp12 = "0" + temp12
                Next

                ' Right-pads the amount decimals to six digits, so 125 becomes 125000.
                For i = 1 To 6 - temp13.Length
                    temp13 = temp13 & "0"
                Next

                For i = 1 To 18 - temp14.Length
                    temp14 = "0" + temp14
                Next
                ' temp15 is 20 characters and temp16 24, both with an implied decimal point; e.g.
                ' quantity 12,5 gives sixteen zeros, then 12, then 50.
                temp15 = temp12 + temp11
                temp16 = temp14 + temp13
                ' Text columns are not padded here, so their widths come from the loaded data.
                AUX = temp01 + temp02 + temp03 + temp04 + temp05 + temp06 + temp15 + temp16 + temp09 + temp10
                B = AUX.Length
                ' PrintLine writes the line followed by a line break.
                PrintLine(1, AUX)
                ProgressBar1.PerformStep()
            Next A

        Catch ex As Exception
            MsgBox(ex.ToString)
            Mensaje("Dirección No Válida")
            Exit Sub
        Finally
            FileClose(1)
        End Try
        ' Reached only when every row was written.
        Mensaje("Operación Finalizada Exitosamente....!!!")
        Limpiar()
    End Sub
    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Limpiar()
    End Sub
    ''' <summary>
    ''' Shows the hint for the current step: 1 choose destination, 2 load, 3 export, 4 warning that
    ''' exporting cannot be undone; other values leave the hint unchanged.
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
    ''' Builds the filter from the optional From/To pairs: both set gives a closed range, one gives
    ''' a one-sided bound, neither adds nothing. Values are trimmed and each single quote doubled so
    ''' they stay inside their SQL literals; e.g. From vendor 10 alone gives "AND VEN.NUMVENDEDOR
    ''' &gt;= '10' ". Every clause starts with AND so the fragment can follow other conditions; with
    ''' every field empty it is an empty string.
    ''' </summary>
    Private Sub armar_condiciones()
        condiciones = ""

        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length > 0 Then
            condiciones = condiciones + "AND VEN.NUMVENDEDOR >= '" & Replace(TextBox1.Text.Trim, "'", "''") & "' AND VEN.NUMVENDEDOR <= '" & Replace(TextBox2.Text.Trim, "'", "''") & "' "
        End If

        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length = 0 Then
            condiciones = condiciones + "AND VEN.NUMVENDEDOR >= '" & Replace(TextBox1.Text.Trim, "'", "''") & "' "
        End If

        If TextBox1.Text.Trim.Length = 0 And TextBox2.Text.Trim.Length > 0 Then
            condiciones = condiciones + "AND VEN.NUMVENDEDOR <= '" & Replace(TextBox2.Text.Trim, "'", "''") & "' "
        End If

        If TextBox4.Text.Trim.Length > 0 And TextBox5.Text.Trim.Length > 0 Then
            condiciones = condiciones + " AND CLI.NUMCLIENTE >= '" & Replace(TextBox4.Text.Trim, "'", "''") & "' AND CLI.NUMCLIENTE <= '" & Replace(TextBox5.Text.Trim, "'", "''") & "' "
        End If

        If TextBox4.Text.Trim.Length > 0 And TextBox5.Text.Trim.Length = 0 Then
            condiciones = condiciones + " AND CLI.NUMCLIENTE >= '" & Replace(TextBox4.Text.Trim, "'", "''") & "' "
        End If

        If TextBox4.Text.Trim.Length = 0 And TextBox5.Text.Trim.Length > 0 Then
            condiciones = condiciones + " AND CLI.NUMCLIENTE <= '" & Replace(TextBox5.Text.Trim, "'", "''") & "'"
        End If

        ' Dates use the controls' FechaCadena text, cast to DATETIME inside the SQL; unlike the
        ' codes they are not trimmed inside the literal.
        If Fecha1.FechaCadena.Trim.Length > 0 And Fecha2.FechaCadena.Trim.Length > 0 Then
            condiciones = condiciones + " AND V.FECHAVENTA >= CAST('" & Replace(Fecha1.FechaCadena, "'", "''") & "' AS DATETIME) AND V.FECHAVENTA <= CAST('" & Replace(Fecha2.FechaCadena, "'", "''") & "' AS DATETIME) "
        End If

        If Fecha1.FechaCadena.Trim.Length > 0 And Fecha2.FechaCadena.Trim.Length = 0 Then
            condiciones = condiciones + " AND V.FECHAVENTA >= CAST('" & Replace(Fecha1.FechaCadena, "'", "''") & "' AS DATETIME) "
        End If

        If Fecha1.FechaCadena.Trim.Length = 0 And Fecha2.FechaCadena.Trim.Length > 0 Then
            condiciones = condiciones + " AND V.FECHAVENTA <= CAST('" & Replace(Fecha2.FechaCadena, "'", "''") & "' AS DATETIME) "
        End If
    End Sub
    ''' <summary>
    ''' Checks the three ranges in order and stops at the first whose From is greater than its To,
    ''' clearing that pair, focusing its first field and returning False. A range with one side
    ''' empty always passes. Codes compare as text, so From 9 with To 10 is rejected because 9 sorts
    ''' after 1; dates compare as FechaDate values.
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

        If TextBox4.Text.Trim.Length > 0 And TextBox5.Text.Trim.Length > 0 Then
            If TextBox4.Text.Trim > TextBox5.Text.Trim Then
                Mensaje("El Hasta no puede ser menor al Desde...Verifique")
                TextBox4.Text = ""
                Label5.Text = ""
                TextBox5.Text = ""
                Label11.Text = ""
                TextBox4.Focus()
                Return False
            End If
        End If
        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena <> "" Then
            If Fecha1.FechaDate > Fecha2.FechaDate Then
                Mensaje("El Hasta no puede ser menor al Desde...Verifique")
                Fecha1.ResetText()
                Fecha2.ResetText()
                Fecha1.Focus()
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Up and Down move along the field chain: vendor From, vendor To, client From, client To,
    ''' start date, end date, destination.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case 38                'flecha arriba
                TextBox2.Focus()
            Case 40                'flecha abajo
                TextBox2.Focus()
        End Select
    End Sub
    'situa el foco en el Text2
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim KeyAscii As Long = 0
        KeyAscii = Asc(e.KeyChar)

        If KeyAscii = 13 Then
            TextBox2.Focus()
        End If

        ' An asterisk opens the vendor lookup; when a record is chosen (nonzero key) it fills the
        ' code, stores the key in Tag and shows the name. Zeroing KeyAscii marks the asterisk
        ' handled so it is not typed, while Enter passes through.
        If KeyAscii = 42 Then
            Buscar_Tabla("VENDEDOR", "DESVENDEDOR", "CODVENDEDOR", "NUMVENDEDOR", "Buscar Vendedor", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas <> 0 Then
                TextBox1.Tag = Campo_clave_tablas
                TextBox1.Text = Campo_numero_tablas
                Label2.Text = Campo_descripcion_tablas
            End If
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then e.Handled = True
    End Sub
    ''' <summary>
    ''' On leaving the field, passes the code, its label, the column names and EmpCodigo to
    ''' funcion.descripcion_rango and shows the returned message.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Mensaje(funcion.descripcion_rango(TextBox1, Label2, "NUMVENDEDOR", "VENDEDOR", "DESVENDEDOR", EmpCodigo))
    End Sub
    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case 38                'flecha arriba
                TextBox1.Focus()
            Case 40                'flecha abajo
                TextBox4.Focus()
        End Select
    End Sub
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim KeyAscii As Long = 0
        KeyAscii = Asc(e.KeyChar)

        If KeyAscii = 13 Then
            TextBox4.Focus()
        End If

        ' Same vendor lookup as the From field, filling the To code, its Tag and Label4.
        If KeyAscii = 42 Then
            Buscar_Tabla("VENDEDOR", "DESVENDEDOR", "CODVENDEDOR", "NUMVENDEDOR", "Buscar Vendedor", "", "", "", "", "", "", "", "", "", "", "", "")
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
        Mensaje(funcion.descripcion_rango(TextBox2, Label4, "NUMVENDEDOR", "VENDEDOR", "DESVENDEDOR", EmpCodigo))
    End Sub
    Private Sub TextBox4_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox4.KeyDown
        Select Case e.KeyCode
            Case 38                'flecha arriba
                TextBox2.Focus()
            Case 40                'flecha abajo
                TextBox5.Focus()
        End Select
    End Sub
    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
        Dim KeyAscii As Long = 0
        KeyAscii = Asc(e.KeyChar)

        If KeyAscii = 13 Then
            TextBox5.Focus()
        End If

        ' Client lookup with the same pattern, filling TextBox4, its Tag and Label5.
        If KeyAscii = 42 Then
            Buscar_Tabla("CLIENTES", "APELLIDO", "CODCLIENTE", "NUMCLIENTE", "Buscar Clientes", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas <> 0 Then
                TextBox4.Tag = Campo_clave_tablas
                TextBox4.Text = Campo_numero_tablas
                Label5.Text = Campo_descripcion_tablas
            End If
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then e.Handled = True
    End Sub
    Private Sub TextBox4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox4.Validated
        Mensaje(funcion.descripcion_rango(TextBox4, Label5, "NUMCLIENTE", "CLIENTES", "APELLIDO", EmpCodigo))
    End Sub
    Private Sub TextBox5_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox5.KeyDown
        Select Case e.KeyCode
            Case 38                'flecha arriba
                TextBox4.Focus()
            Case 40                'flecha abajo
                Fecha1.Focus()
        End Select
    End Sub
    Private Sub TextBox5_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox5.KeyPress
        Dim KeyAscii As Long = 0
        KeyAscii = Asc(e.KeyChar)

        If KeyAscii = 13 Then
            Fecha1.Focus()
        End If

        ' Client lookup for the To field, filling TextBox5, its Tag and Label11.
        If KeyAscii = 42 Then
            Buscar_Tabla("CLIENTES", "APELLIDO", "CODCLIENTE", "NUMCLIENTE", "Buscar Cliente", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas <> 0 Then
                TextBox5.Tag = Campo_clave_tablas
                TextBox5.Text = Campo_numero_tablas
                Label11.Text = Campo_descripcion_tablas
            End If
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then e.Handled = True
    End Sub
    Private Sub TextBox5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox5.Validated
        Mensaje(funcion.descripcion_rango(TextBox5, Label11, "NUMCLIENTE", "CLIENTES", "APELLIDO", EmpCodigo))
    End Sub
    Private Sub Fecha1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown
        Select Case e.KeyCode
            Case 38                'flecha arriba
                TextBox5.Focus()
            Case 40                'flecha abajo
                Fecha2.Focus()
        End Select
    End Sub
    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim KeyAscii As Long = 0
        KeyAscii = Asc(e.KeyChar)

        If KeyAscii = 13 Then
            Fecha2.Focus()
        End If
        ' An asterisk fills today's short date and is swallowed like the lookup keys.
        If KeyAscii = 42 Then
            Fecha1.Text = Now.ToShortDateString
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then e.Handled = True
    End Sub
    ''' <summary>
    ''' Shows the date control's own validation message.
    ''' </summary>
    Private Sub Fecha1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha1.Validated
        Mensaje(Fecha1.Mensaje)
    End Sub
    Private Sub Fecha2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha2.KeyDown
        Select Case e.KeyCode
            Case 38                'flecha arriba
                Fecha1.Focus()
            Case 40                'flecha abajo
                TextBox3.Focus()
        End Select
    End Sub
    Private Sub Fecha2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim KeyAscii As Long = 0
        KeyAscii = Asc(e.KeyChar)

        ' Enter on the last date goes to Cargar if a destination has enabled it, otherwise back to
        ' the destination button with a prompt.
        If KeyAscii = 13 Then
            If cmdCargar.Enabled = True Then
                cmdCargar.Focus()
            Else
                Mensaje("Seleccione una direccion")
                cmddireccion.Focus()
            End If
        End If
        If KeyAscii = 42 Then
            Fecha2.Text = Now.ToShortDateString
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then e.Handled = True
    End Sub
    Private Sub Fecha2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha2.Validated
        Mensaje(Fecha2.Mensaje)
    End Sub
End Class
