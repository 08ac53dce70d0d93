' Exports region and user rows to a tab-separated text file in three guided steps. Destino picks a
' folder and builds a timestamped file path in TextBox3. Cargar checks the route range and status
' choice, then loads the rows into dtDescripcion. Exportar writes one line per row and resets the
' form. Label10 shows the current step through asistente. The window state and the two gradient
' colours are read from ElriVo.xml on load and written back on closing.
Option Explicit On
Imports System.Reflection
Imports System.Xml
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Public Class RegionUser
    Inherits System.Windows.Forms.Form
    Dim CargarDatos As Boolean = True
    Dim SentImports As New SentImport.SentImports
    Dim funcionCadena As New Funcion.Cadenas
    Dim dtCodigo As DataTable
    ''' <summary>
    ''' Created in Texto, replaced by cargar_tabla with the query result, and read row by row by
    ''' Crear_Archivo. Limpiar clears its rows, so it must exist before Limpiar first runs.
    ''' </summary>
    Dim dtDescripcion As DataTable
    ''' <summary>
    ''' Date and time parts filled by generar_fecha; FECHA is their concatenation used in the export
    ''' file name.
    ''' </summary>
    Dim AA As String, MM As String, DD As String, HH As String, MIN As String, SS As String, FECHA As String
    ''' <summary>
    ''' Filter text built by armar_condiciones as a chain of "AND ..." clauses, emptied at the start
    ''' of each build.
    ''' </summary>
    Dim condiciones As String
    ''' <summary>
    ''' Row count of the last successful load, shown in the confirmation message.
    ''' </summary>
    Dim cantidad_registros As Integer
    ''' <summary>
    ''' Colour names captured by ColorChanged and written back to ElriVo.xml by _Closing.
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String
    ''' <summary>
    ''' temp01 to temp12 hold the fields of the line Crear_Archivo is building. temp04 and temp11
    ''' are cleared after each line, so a row whose status matches no branch writes an empty field,
    ''' not the previous row's value.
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
    ''' The assembled tab-separated line for the current row.
    ''' </summary>
    Dim AUX As String
#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' The colour's Name is stored so ColorDesdeNombre can rebuild it on load. A named colour such as
    ''' Moccasin survives the round trip, and so does the hex name of a colour without one.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
        ' Repaints at once so the background gradient shows the new colour.
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Fills the whole client area with a diagonal gradient from the top-left colour to the
    ''' bottom-right colour, replacing the default background fill.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim brush As Brush = Nothing
        ' LinearGradientBrush throws for a zero-width or zero-height rectangle, as when the form
        ' is minimised. The empty Catch skips painting for that pass, and Finally disposes any
        ' brush that was created.
        Try
            brush = New LinearGradientBrush(ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(brush, ClientRectangle)
        Catch
        Finally
            If brush IsNot Nothing Then brush.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The gradient is computed from ClientRectangle, so the whole form is repainted after each
    ''' size change to stretch it over the new area.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Settings come from ElriVo.xml beside the executing assembly, under configuration/Usuario.
    ''' An add entry keyed by the form name holds "1" for maximised. The keys name+"Color1" and
    ''' name+"Color2" hold colour names for ColorDesdeNombre.
    ''' </summary>
    Private Sub Configuraciones()
        ' The settings file is resolved beside the executing assembly's location; XmlDocument.Load
        ' throws if it is absent.
        Dim assembly As Assembly = Assembly.GetExecutingAssembly()
        Dim MDI_Principal As String = assembly.Location
        Dim fila As New IO.FileInfo(IO.Path.GetDirectoryName(MDI_Principal) + "\" + "ElriVo.xml")
        Dim DOCUMENTO As New XmlDocument
        DOCUMENTO.Load(fila.FullName)
        ' Only children of configuration/Usuario are scanned, and nodes not named "add" are
        ' skipped. Each add node is expected to carry a key attribute.
        For Each nodo As XmlNode In DOCUMENTO.Item("configuration").Item("Usuario")
            If nodo.Name = "add" Then
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    ' Any stored value other than "1" restores a normal window.
                    If nodo.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1" Then
                    TopLeftColor.Color = ColorDesdeNombre(nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2" Then
                    BottomRightColor.Color = ColorDesdeNombre(nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors Configuraciones: it updates only entries already present in the file and never adds
    ''' keys. A maximised form stores "1", while a normal or minimised one stores "0".
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim assembly As Assembly = Assembly.GetExecutingAssembly()
        Dim MDI_Principal As String = assembly.Location
        Dim fila As New IO.FileInfo(IO.Path.GetDirectoryName(MDI_Principal) + "\" + "ElriVo.xml")
        Dim DOCUMENTO As New XmlDocument
        DOCUMENTO.Load(fila.FullName)
        For Each nodo As XmlNode In DOCUMENTO.Item("configuration").Item("Usuario")
            If nodo.Name = "add" Then
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        nodo.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        nodo.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1" Then
                    nodo.Attributes.GetNamedItem("value").Value = Color1
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2" Then
                    nodo.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        ' Rewrites the whole document to the same path.
        DOCUMENTO.Save(fila.FullName)
    End Sub

    ''' <summary>
    ''' Esc (code 27) closes the form. It is attached to the form's KeyPress in Texto rather than
    ''' through Handles.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim teclapresionada As Short
        teclapresionada = Asc(e.KeyChar)
        If teclapresionada = 27 Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Returns the form to step 1. It clears the range, path, descriptions and loaded rows,
    ''' disables both actions and selects Todas. It runs at load, on Cancelar, after an empty load
    ''' and after a finished export.
    ''' </summary>
    Private Sub Limpiar()
        ' Zero in Tag drops any route key picked earlier through the search window.
        Me.TextBox1.Tag = 0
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
    ''' Creates both tables. This must run before Limpiar at load because Limpiar clears
    ''' dtDescripcion's rows.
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
        AddHandler Me.KeyPress, AddressOf Salir
    End Sub

    ''' <summary>
    ''' Configuraciones runs last so the saved window state and colours replace what the designer
    ''' set.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Texto()
        Limpiar()
        Call Principal.AsignarEventos(Me)
        Configuraciones()
    End Sub

    ''' <summary>
    ''' The hint moves to step 2 even when the folder dialog was cancelled; cmdCargar_Click catches
    ''' the empty path.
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
        ' A cancelled dialog leaves TextBox3 empty, and generar_nombre_archivo then adds no file
        ' name.
        If direccion.ShowDialog = Windows.Forms.DialogResult.OK Then
            TextBox3.Text = direccion.SelectedPath
        Else
            TextBox3.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Turns the chosen folder into the full export path
    ''' "&lt;folder&gt;\ImportRegionUser_&lt;FECHA&gt;.txt", with FECHA taken from generar_fecha. An
    ''' empty TextBox3 stays empty.
    ''' </summary>
    Private Sub generar_nombre_archivo()

        generar_fecha()
        If TextBox3.Text.Trim.Length > 0 Then
            If Mid(TextBox3.Text, TextBox3.Text.Trim.Length, 1) = "\" Then
                TextBox3.Text = TextBox3.Text + "\" + "ImportRegionUser_" + FECHA + ".txt"
            Else
                TextBox3.Text = TextBox3.Text + "\" + "ImportRegionUser_" + FECHA + ".txt"
            End If
        End If
        ' Cargar is enabled whether or not a path exists; its click handler rejects an empty
        ' destination.
        cmdCargar.Enabled = True
    End Sub

    Private Sub cmdCargar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCargar.Click
        ' The check uses the destination in TextBox3, which a cancelled Destino leaves empty.
        If TextBox3.Text.Trim <> "" Then
            ' Validation runs first; if it fails, no filter is built, nothing is loaded and the
            ' hint stays where it was.
            If validaciones() Then
                armar_condiciones()
                cargar_tabla()
            End If
        Else
            Principal.Mensaje("Por Favor Seleccione una dirección de destino para el archivo")
            cmddireccion.Focus()
            Exit Sub
        End If
        ' Exportar is enabled only when cargar_tabla found rows, so the hint advances to step 3
        ' only then.
        If cmdExportar.Enabled Then asistente(3)
    End Sub
    ''' <summary>
    ''' The load query receives only the company code Principal.EmpCodigo. An empty result calls
    ''' Limpiar, which clears the chosen path too.
    ''' </summary>
    Private Sub cargar_tabla()
        dtDescripcion.Rows.Clear()
        dtDescripcion = SentImports.CARGAR_ImportRegionUser(Principal.EmpCodigo)
        If dtDescripcion.Rows.Count <= 0 Then
            Principal.Mensaje("No existe registros a exportar..Favor Verifique")
            Limpiar()
            Exit Sub
        End If
        cmdExportar.Enabled = True
        cantidad_registros = dtDescripcion.Rows.Count
        Principal.Mensaje(cantidad_registros & " - " & "Registros a Exportar")
    End Sub
    Private Sub cmdExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportar.Click
        Crear_Archivo()
    End Sub

    ''' <summary>
    ''' Writes one line per loaded row to the path in TextBox3 through file number 1.
    ''' OpenMode.Output creates the file or overwrites an existing one. The hint changes to step 4
    ''' before writing starts.
    ''' </summary>
    Private Sub Crear_Archivo()
        asistente(4)
        Dim Cuenta As Integer
        Cuenta = 0
        Dim fila As Long
        Dim fila2 As Long

        Try
            'Abrimos el archivo
            FileOpen(1, TextBox3.Text, OpenMode.Output, OpenAccess.Write, OpenShare.Default)

            temp04 = ""
            temp11 = ""
            ' Region "001" is written as the top territory with a fixed name and no parent, user
            ' or user status. Every other region is written as a ZONE under parent "NORTE".
            For fila = 0 To dtDescripcion.Rows.Count - 1
                temp01 = dtDescripcion.Rows(fila).Item("CDREGION")
                If temp01 = "001" Then
                    temp02 = "TERRI"
                    temp12 = ""
                    temp11 = ""
                Else
                    temp02 = "ZONE"
                    temp12 = "NORTE"
                End If
                If temp01 = "001" Then
                    temp03 = "EMPRESA EJEMPLO"
                Else
                    temp03 = dtDescripcion.Rows(fila).Item("DSREGION")
                End If
                ' Region status follows the Existencia choice. With Activas, only rows with
                ' CDREGIONSTATUS 1 get "ACT"; with Desactiva, only rows with 0 get "DEACT"; with
                ' Todas, both are mapped. Rows that don't match are still written, with an empty
                ' status field.
                If RadioButton1.Checked = True And dtDescripcion.Rows(fila).Item("CDREGIONSTATUS") = 1 Then
                    temp04 = "ACT"
                End If
                If RadioButton2.Checked = True And dtDescripcion.Rows(fila).Item("CDREGIONSTATUS") = 0 Then
                    temp04 = "DEACT"
                End If
                If RadioButton3.Checked = True Then
                    If dtDescripcion.Rows(fila).Item("CDREGIONSTATUS") = 1 Then
                        temp04 = "ACT"
                    ElseIf dtDescripcion.Rows(fila).Item("CDREGIONSTATUS") = 0 Then
                        temp04 = "DEACT"
                    End If
                End If
                If temp01 = "001" Then
                    temp05 = ""
                Else
                    temp05 = dtDescripcion.Rows(fila).Item("CDUSER")
                End If
                temp06 = dtDescripcion.Rows(fila).Item("NMFIRSTNAME")
                ' An empty first or last name falls back to the region description, so neither
                ' name field is written blank.
                If temp06 = "" Then temp06 = dtDescripcion.Rows(fila).Item("DSREGION")
                temp07 = dtDescripcion.Rows(fila).Item("NMLASTNAME")
                If temp07 = "" Then temp07 = dtDescripcion.Rows(fila).Item("DSREGION")
                temp08 = dtDescripcion.Rows(fila).Item("NROPHONE1")
                temp09 = dtDescripcion.Rows(fila).Item("NROPHONE2")
                temp10 = dtDescripcion.Rows(fila).Item("EMAIL")
                ' User status is mapped from CDSTATUS only for non-"001" regions; values other
                ' than 0 or 1 leave it empty.
                If temp01 = "001" Then
                    temp11 = ""
                Else
                    If dtDescripcion.Rows(fila).Item("CDSTATUS") = 1 Then
                        temp11 = "ACT"
                    ElseIf dtDescripcion.Rows(fila).Item("CDSTATUS") = 0 Then
                        temp11 = "DEACT"
                    End If
                End If
                ' The "001" code is written as "NORTE", the same text other regions carry in the
                ' parent column.
                If temp01 = "001" Then temp01 = "NORTE"
                Cuenta = temp01.Length
                Cuenta = temp02.Length
                Cuenta = temp03.Length
                Cuenta = temp04.Length
                Cuenta = temp05.Length
                Cuenta = temp06.Length
                Cuenta = temp07.Length
                Cuenta = temp08.Length
                Cuenta = temp09.Length
                Cuenta = temp10.Length
                Cuenta = temp11.Length
                Cuenta = temp12.Length

                ' Field order is code, type, name, region status, parent, user, first name, last
                ' name, phone 1, phone 2, email, user status. For example, region "005" with
                ' DSREGION "SUR", status 1, user "U1" and an empty first name under Todas starts
                ' "005<TAB>ZONE<TAB>SUR<TAB>ACT<TAB>NORTE<TAB>U1<TAB>SUR".
                AUX = temp01 + vbTab + _
                temp02 + vbTab + _
                temp03 + vbTab + _
                temp04 + vbTab + _
                temp12 + vbTab + _
                temp05 + vbTab + _
                temp06 + vbTab + _
                temp07 + vbTab + _
                temp08 + vbTab + _
                temp09 + vbTab + _
                temp10 + vbTab + _
                temp11

                fila2 = AUX.Trim.Length

                'escribimos
                PrintLine(1, AUX)
                ' Cleared so the next row starts without this row's status values.
                temp04 = ""
                temp11 = ""
            Next

        Catch ex As Exception
            ' Any failure while opening or writing ends here, including a row value that cannot
            ' convert to String, such as DBNull. Finally still closes file 1. Limpiar is not
            ' called, so the loaded rows and path stay for another attempt.
            MsgBox(ex.ToString)
            Principal.Mensaje("Dirección No Válida")
            Exit Sub
        Finally
            'cerramos el archivo
            FileClose(1)
        End Try
        ' Only a completed write reaches this point; the form then goes back to step 1.
        Principal.Mensaje("Operación Finalizada Exitosamente....!!!")
        Limpiar()
    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Limpiar()
    End Sub

    ''' <summary>
    ''' Sets the Label10 hint for steps 1 to 4; any other number leaves it unchanged.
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
    ''' Builds SQL clauses from the route range and the status choice. For example, Desde "A'1" with
    ''' Hasta empty and Activas checked gives "AND RU.NUMRUTA &gt;= 'A''1' AND RU.ESTADO &gt; 0 ".
    ''' </summary>
    Private Sub armar_condiciones()
        condiciones = ""
        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length > 0 Then
            ' Single quotes are doubled so the typed route numbers stay inside the SQL string
            ' literals.
            condiciones = condiciones + "AND RU.NUMRUTA >= '" + TextBox1.Text.Trim.Replace("'", "''") + "' AND RU.NUMRUTA <= '" + TextBox2.Text.Trim.Replace("'", "''") + "' "
        End If
        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length = 0 Then
            condiciones = condiciones + "AND RU.NUMRUTA >= '" + TextBox1.Text.Trim.Replace("'", "''") + "' "
        End If
        If TextBox1.Text.Trim.Length = 0 And TextBox2.Text.Trim.Length > 0 Then
            condiciones = condiciones + "AND RU.NUMRUTA <= '" + TextBox2.Text.Trim.Replace("'", "''") + "' "
        End If
        ' Activas keeps ESTADO above zero, Desactiva keeps exactly zero, and Todas keeps zero or
        ' more.
        If RadioButton1.Checked Then
            condiciones += "AND RU.ESTADO > 0 "
        End If

        If RadioButton2.Checked Then
            condiciones += "AND RU.ESTADO = 0 "
        End If
        If RadioButton3.Checked Then
            condiciones += "AND RU.ESTADO >= 0"
        End If
    End Sub

    ''' <summary>
    ''' Rejects a Desde above Hasta and a missing Existencia choice, showing a message and moving
    ''' focus in each case.
    ''' </summary>
    Public Function validaciones() As Boolean
        If TextBox1.Text.Trim.Length > 0 And TextBox2.Text.Trim.Length > 0 Then
            ' The comparison is on text, so Desde "B" with Hasta "A" is rejected, while "9" ranks
            ' above "10".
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

        ' Limpiar always checks Todas, so this branch applies only if the user has cleared every
        ' option afterwards.
        If Not RadioButton1.Checked And Not RadioButton2.Checked And Not RadioButton3.Checked Then
            Principal.Mensaje("Seleccione una opción de Existencia por favor")
            RadioButton1.Focus()
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Up and Down arrows move focus along TextBox3, TextBox1, TextBox2 and cmddireccion.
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
    ''' Enter moves to Hasta. An asterisk opens the route search and never appears in the box.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim teclapresionada As Long
        teclapresionada = Asc(e.KeyChar)
        If teclapresionada = 13 Then TextBox2.Focus()
        If teclapresionada = 42 Then
            ' Searches the RUTAS table. The chosen key, number and description come back through
            ' MdBuscador's Campo_* members.
            MdBuscador.Buscar_Tabla("RUTAS", "DESRUTA", "CODRUTA", "NUMRUTA", "Buscar Rutas", "", "", "", "", "", "", "", "", "", "", "", "")
            ' A zero key means nothing was chosen, so the box and label keep their contents.
            If CDbl(MdBuscador.Campo_clave_tablas) <> 0 Then
                TextBox1.Tag = MdBuscador.Campo_clave_tablas
                TextBox1.Text = MdBuscador.Campo_numero_tablas
                Label2.Text = MdBuscador.Campo_descripcion_tablas
            End If
            ' Setting the code to 0 makes the check below mark the key as handled, which
            ' suppresses the typed asterisk.
            teclapresionada = 0
        End If
        If teclapresionada = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        ' After leaving the box, the route is looked up in RUTAS by NUMRUTA for the current
        ' company, with Label2 passed in, and the returned text is shown as a message.
        Principal.Mensaje(Principal.funcion.descripcion_rango(TextBox1, Label2, "NUMRUTA", "RUTAS", "DESRUTA", Principal.EmpCodigo))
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
    ''' Enter goes to Cargar only once a destination has enabled it; otherwise it sends the user to
    ''' Destino.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim teclapresionada As Long
        teclapresionada = Asc(e.KeyChar)
        If teclapresionada = 13 Then
            If cmdCargar.Enabled Then
                cmdCargar.Focus()
            Else
                Principal.Mensaje("Seleccione una direccion")
                cmddireccion.Focus()
            End If
        End If
        If teclapresionada = 42 Then
            MdBuscador.Buscar_Tabla("RUTAS", "DESRUTA", "CODRUTA", "NUMRUTA", "Buscar Rutas", "", "", "", "", "", "", "", "", "", "", "", "")
            If CDbl(MdBuscador.Campo_clave_tablas) <> 0 Then
                TextBox2.Tag = MdBuscador.Campo_clave_tablas
                TextBox2.Text = MdBuscador.Campo_numero_tablas
                Label4.Text = MdBuscador.Campo_descripcion_tablas
            End If
            teclapresionada = 0
        End If
        If teclapresionada = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Principal.Mensaje(Principal.funcion.descripcion_rango(TextBox2, Label4, "NUMRUTA", "RUTAS", "DESRUTA", Principal.EmpCodigo))
    End Sub

    ''' <summary>
    ''' Slices fixed positions from the culture-formatted date and time. For a short date laid out
    ''' as dd/MM/yyyy and a long time as HH:mm:ss, FECHA is the 14 characters yyyyMMddHHmmss. Other
    ''' culture layouts slice different characters.
    ''' </summary>
    Private Sub generar_fecha()
        DD = Mid(Now.ToShortDateString, 1, 2)
        MM = Mid(Now.ToShortDateString, 4, 2)
        AA = Mid(Now.ToShortDateString, 7, 4)
        HH = Mid(Now.ToLongTimeString, 1, 2)
        MIN = Mid(Now.ToLongTimeString, 4, 2)
        SS = Mid(Now.ToLongTimeString, 7, 2)
        FECHA = AA + MM + DD + HH + MIN + SS
    End Sub

End Class
