Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
''' <summary>
''' Keeps user accounts and, for the user on screen, the permissions that user has in each module of
''' each system. Navigation runs as a cascade: moving in the user list rebinds the user's detail,
''' which advances the system list, which reloads that system's modules, which reloads the stored
''' permission row for that user, system and module. Nine hidden text boxes hold the permission
''' values as 1 or 0, and nine check boxes mirror them. The caption of cmdGrabar doubles as the
''' insert or modify state.
''' </summary>
Public Class Usuario
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Used for system seeding and table lookups. Buscar, Buscar_tabla and BuscarCodigo_producto
    ''' each declare a local variable with the same name, which hides this field inside those
    ''' methods.
    ''' </summary>
    Dim sentFuncion As New Funcion.Funcion

    ''' <summary>
    ''' Every read and write of users, modules and permission rows goes through this instance.
    ''' </summary>
    Dim sentUsuario As New sentUsuario.Usuario
    Dim sentModulo As New sentUsuario.Usuario

    Dim estado As Integer = 0
    Dim ann As New Funcion.Sistema

    ''' <summary>
    ''' There is one reload flag per level of the cascade: CargarDatos for ds, then systems, modules
    ''' and permission rows. While a flag is True, the matching Verificar method fetches its DataSet
    ''' again and then sets the flag to False. Saving, cancelling and rebinding a parent level set
    ''' the flags back to True, so the next move starts from fresh rows.
    ''' </summary>
    Dim CargarDatos As Boolean = True
    Dim CargarDatosSistemas As Boolean = True
    Dim CargarDatosModulos As Boolean = True
    Dim CargarDatosModulosUsuarios As Boolean = True

    ''' <summary>
    ''' dsSistemas is walked with Button1 and Button2, dsModulos with Button3 and Button4, and
    ''' dsModulosUsuarios holds the permission row that the nine hidden text boxes bind to.
    ''' </summary>
    Dim dsSistemas As New DataSet
    Dim dsModulos As New DataSet
    Dim dsModulos1 As New DataSet
    Dim dsModulosUsuarios As New DataSet
    Dim dsModulosSistemas As New DataSet
    Dim dsModulosSist As New DataSet

    ''' <summary>
    ''' ds is the user list that drives TextBox1. dsMover holds the current user's description,
    ''' password and level. dsMoverModulo holds the module picked through Zoom2.
    ''' </summary>
    Dim ds As New DataSet
    Dim dsMover As New DataSet
    Dim dsMoverModulo As New DataSet

    ''' <summary>
    ''' These hold the color names captured by ColorChanged, and they are written back to ElriVo.xml
    ''' when the form closes.
    ''' </summary>
    Dim color1 As String
    Dim color2 As String
    ''' <summary>
    ''' Starts False. It turns True only after TextBox3_Validated has matched the current password,
    ''' and from then on Grabar sends TextBox3 as the password instead of the stored one in
    ''' TextBox7.
    ''' </summary>
    Dim EstadoModificacion As Boolean = False
    Dim detModulos As New DataTable("detModulos")
    ''' <summary>
    ''' Holds the module position saved by cmdGrabar1, so the next reload of dsModulos resumes next
    ''' to it. Zero means nothing is saved, so a save at position 0 is not remembered and the reload
    ''' simply starts at 0.
    ''' </summary>
    Dim Ubicacion As Integer = 0
    ''' <summary>
    ''' Filled by Validar_Tabla in cargarModulos and passed to the module existence check and the
    ''' insert.
    ''' </summary>
    Private codsistema As Long

    ''' <summary>
    ''' Holds the code returned by the last search dialog. Buscar_tabla and BuscarCodigo_producto
    ''' reset it to 0 first, so a cancelled dialog leaves "0" in this String field.
    ''' </summary>
    Dim campo_clave_tablas As String
    Private condicion As Boolean = True

    ''' <summary>
    ''' Refresh repaints the whole gradient with the new colors. Color.Name gives the known color
    ''' name, or a hex ARGB string for a custom color, and that string is what Closing saves.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Refresh()
        color1 = TopLeftColor.Color.Name.ToString
        color2 = BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Paints the whole client area with a diagonal gradient that runs from TopLeftColor to
    ''' BottomRightColor, instead of the plain back color.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As _
        System.Windows.Forms.PaintEventArgs)
        Dim b As Brush
        Try
            ' LinearGradientBrush throws for a rectangle of zero width or height, for example
            ' while the form is minimized. The empty Catch then skips painting for that pass.
            b = New LinearGradientBrush(ClientRectangle, _
                TopLeftColor.Color, BottomRightColor.Color, LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(b, ClientRectangle)
        Catch
        Finally
            ' b stays Nothing when the constructor threw, hence the check before Dispose.
            If Not (b Is Nothing) Then b.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The gradient is computed over ClientRectangle, so the whole form is repainted on every size
    ''' change rather than only the area newly exposed.
    ''' </summary>
    Private Sub Usuario_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Refresh()
    End Sub

    ''' <summary>
    ''' Restores the window state and the two gradient colors from the add entries of the
    ''' configuration/Usuario section of ElriVo.xml. That file is read from the folder of the
    ''' executing assembly. A missing file, section or attribute raises an exception to the caller,
    ''' which is Usuario_Load.
    ''' </summary>
    Public Sub Configuraciones()
        Dim currentAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim path As String = currentAssembly.Location
        Dim directory As String = path
        directory = System.IO.Path.GetDirectoryName(path)

        Dim archivo As New System.IO.FileInfo(directory + "\ElriVo.xml")
        Dim doc As New System.Xml.XmlDocument
        doc.Load(archivo.FullName)

        For Each nodo As System.Xml.XmlNode In doc.Item("configuration").Item("Usuario")
            If nodo.Name = "add" Then
                If nodo.Attributes.GetNamedItem("key").Value = "Usuario" Then
                    ' Only the exact value "1" maximizes the form; any other value leaves it
                    ' Normal.
                    If nodo.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If nodo.Attributes.GetNamedItem("key").Value = "UsuarioColor1" Then
                    Me.TopLeftColor.Color = ColorDesdeNombre(nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If nodo.Attributes.GetNamedItem("key").Value = "UsuarioColor2" Then
                    Me.BottomRightColor.Color = ColorDesdeNombre(nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors Configuraciones in reverse. It reloads the file, rewrites only the Usuario,
    ''' UsuarioColor1 and UsuarioColor2 values, and saves the file, leaving every other entry as it
    ''' was.
    ''' </summary>
    Private Sub Usuario_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        Dim currentAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim path As String = currentAssembly.Location
        Dim directory As String = path
        directory = System.IO.Path.GetDirectoryName(path)

        Dim archivo As New System.IO.FileInfo(directory + "\ElriVo.xml")
        Dim doc As New System.Xml.XmlDocument
        doc.Load(archivo.FullName)

        For Each nodo As System.Xml.XmlNode In doc.Item("configuration").Item("Usuario")
            If nodo.Name = "add" Then
                If nodo.Attributes.GetNamedItem("key").Value = "Usuario" Then
                    ' This uses the same "1"/"0" encoding that Configuraciones reads back.
                    If Me.WindowState = FormWindowState.Maximized Then
                        nodo.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        nodo.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If nodo.Attributes.GetNamedItem("key").Value = "UsuarioColor1" Then
                    nodo.Attributes.GetNamedItem("value").Value = color1
                End If
                If nodo.Attributes.GetNamedItem("key").Value = "UsuarioColor2" Then
                    nodo.Attributes.GetNamedItem("value").Value = color2
                End If
            End If
        Next

        doc.Save(archivo.FullName)
    End Sub

    ''' <summary>
    ''' Browse mode: the record and navigation buttons are on, and Grabar and Cancelar are off, the
    ''' reverse of DeshabilitarBotones.
    ''' </summary>
    Public Sub HabilitarBotones()
        cmdNuevo.Enabled = True
        cmdModificar.Enabled = True
        cmdGrabar.Enabled = False
        cmdCancelar.Enabled = False
        cmdEliminar.Enabled = True
        cmdBuscarCodigo.Enabled = True
        cmdPrimero.Enabled = True
        cmdAnterior.Enabled = True
        cmdSiguiente.Enabled = True
        cmdUltimo.Enabled = True

        Button1.Enabled = True
        Button2.Enabled = True

        cmdGrabar1.Enabled = True
        cmdContrasena.Enabled = True

        cmdHabilitar.Enabled = True
        cmdDeshabilitar.Enabled = True
    End Sub

    ''' <summary>
    ''' Edit mode: only Grabar and Cancelar stay usable, so the user cannot move away from a
    ''' half-entered record. Modificar turns cmdGrabar1 back on after calling this.
    ''' </summary>
    Public Sub DeshabilitarBotones()

        Button1.Enabled = False
        Button2.Enabled = False
        cmdGrabar1.Enabled = False


        cmdNuevo.Enabled = False
        cmdModificar.Enabled = False
        cmdGrabar.Enabled = True
        cmdCancelar.Enabled = True
        cmdEliminar.Enabled = False
        cmdBuscarCodigo.Enabled = False
        cmdPrimero.Enabled = False
        cmdAnterior.Enabled = False
        cmdSiguiente.Enabled = False
        cmdUltimo.Enabled = False
        cmdContrasena.Enabled = False

        cmdHabilitar.Enabled = False
        cmdDeshabilitar.Enabled = False
    End Sub

    ''' <summary>
    ''' The order of the items fixes the level numbers stored in the database as SelectedIndex + 1:
    ''' Administrador is 1, Supervisor is 2 and Operador is 3. Each call adds the three items again,
    ''' so this runs once, from Load.
    ''' </summary>
    Public Sub Texto()
        comboNivel.Items.Add("Administrador")
        comboNivel.Items.Add("Supervisor")
        comboNivel.Items.Add("Operador")

        Label1.Text = "Descripción"
        Label2.Text = "Contraseña"
        Label3.Text = "Contraseña"
        Label4.Text = "Nivel"

        Label5.Text = "Sistema"
        Label6.Text = "Descripción"

        cmdNuevo.Text = "&Nuevo"
        cmdModificar.Text = "&Modificar"
        cmdGrabar.Text = "&Grabar"
        cmdCancelar.Text = "&Cancelar"
        cmdEliminar.Text = "&Eliminar"
        cmdBuscarCodigo.Text = "&Buscar"
        cmdPrimero.Text = "&Primero"
        cmdAnterior.Text = "&Anterior"
        cmdSiguiente.Text = "&Siguiente"
        cmdUltimo.Text = "&Ultimo"
    End Sub

    ''' <summary>
    ''' Empties and hides the nine permission text boxes and the helper text boxes, blanks the
    ''' module and system labels, and disables the module controls.
    ''' </summary>
    Public Sub Limpiar()

        txtSelect.Text = ""
        txtSelect.Visible = False
        txtInsert.Text = ""
        txtInsert.Visible = False
        txtUpdate.Text = ""
        txtUpdate.Visible = False
        txtDelete.Text = ""
        txtDelete.Visible = False
        txtImprimir.Text = ""
        txtImprimir.Visible = False
        txtVencidas.Text = ""
        txtVencidas.Visible = False
        txtLimiteCredito.Text = ""
        txtLimiteCredito.Visible = False
        txtDescuentos.Text = ""
        txtDescuentos.Visible = False
        txtAnular.Text = ""
        txtAnular.Visible = False

        Call DesHabilitarModulos()

        Label7.Text = ""
        Label8.Text = ""
        TextBox1.Text = ""
        TextBox2.Text = ""
        TextBox3.Text = ""
        TextBox4.Text = ""
        TextBox5.Text = ""
        TextBox6.Text = ""
        TextBox1.Visible = False
        TextBox7.Visible = False
        TextBox8.Visible = False
        TextBox9.Visible = False
        TextBox10.Visible = False

        ' Setting "3" fires TextBox8_TextChanged, which selects index 2, so a cleared form shows
        ' Operador as its level.
        TextBox8.Text = 3
    End Sub

    ''' <summary>
    ''' Walks only the direct children of elControl; controls nested inside a GroupBox are not
    ''' reached. Types are matched by their exact Name, so a subclass with another name keeps its
    ''' designer font. Each size is the configured size plus 0.25 points, so a TAMANO1 of 8 gives
    ''' 8.25. The ForeColor is built from the red, green and blue parts that f extracts from the
    ''' CONCOLOR values.
    ''' </summary>
    Private Sub AsignarEventos(ByVal elControl As Control)

        Dim loTextBox As Control
        Dim lnFuenteTamano As Single
        Dim lnFuenteTamano2 As Single
        Dim lnFuenteTamano3 As Single
        Dim lnFuenteTamano4 As Single
        Dim f As New Funcion.Funcion
        lnFuenteTamano = TAMANO1 + 0.25
        lnFuenteTamano2 = TAMANO2 + 0.25
        lnFuenteTamano3 = TAMANO3 + 0.25
        lnFuenteTamano4 = TAMANO4 + 0.25
        For Each loTextBox In elControl.Controls
            ' Every direct child gets Salir, whatever its type, so Escape closes the form from any
            ' of them.
            AddHandler loTextBox.KeyPress, AddressOf Salir
            If loTextBox.GetType.Name = "TextBox" Or loTextBox.GetType.Name = "RadioButton" Or loTextBox.GetType.Name = "TxtConta" Or loTextBox.GetType.Name = "FlatComboBox" Then
                loTextBox.Font = New Font("Microsoft Sans Serif", lnFuenteTamano, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                loTextBox.ForeColor = System.Drawing.Color.FromArgb(CType(f.ColorRed(CONCOLOR1), Byte), CType(f.ColorGreen(CONCOLOR1), Byte), CType(f.ColorBlue(CONCOLOR1), Byte))
            End If
            If loTextBox.GetType.Name = "Label" Or loTextBox.GetType.Name = "GroupBox" Then
                loTextBox.Font = New Font("Microsoft Sans Serif", lnFuenteTamano2, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                loTextBox.ForeColor = System.Drawing.Color.FromArgb(CType(f.ColorRed(CONCOLOR2), Byte), CType(f.ColorGreen(CONCOLOR2), Byte), CType(f.ColorBlue(CONCOLOR2), Byte))
            End If
            If loTextBox.GetType.Name = "CheckBox" Then
                loTextBox.Font = New Font("Microsoft Sans Serif", lnFuenteTamano, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                loTextBox.ForeColor = System.Drawing.Color.FromArgb(CType(f.ColorRed(CONCOLOR4), Byte), CType(f.ColorGreen(CONCOLOR4), Byte), CType(f.ColorBlue(CONCOLOR4), Byte))
            End If
            If loTextBox.GetType.Name = "Button" Then
                loTextBox.Font = New Font("Microsoft Sans Serif", lnFuenteTamano3, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                loTextBox.ForeColor = System.Drawing.Color.FromArgb(CType(f.ColorRed(CONCOLOR3), Byte), CType(f.ColorGreen(CONCOLOR3), Byte), CType(f.ColorBlue(CONCOLOR3), Byte))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Key code 27 is Escape. Closing the form runs Usuario_Closing, which saves the window
    ''' settings.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short
        KeyAscii = CShort(Asc(e.KeyChar))
        If KeyAscii = 27 Then Me.Close()
    End Sub

    ''' <summary>
    ''' Texto must run before Limpiar. Limpiar sets TextBox8 to 3, which selects combo index 2, and
    ''' that index only exists once Texto has added the items. VerificarDatos then loads the user
    ''' list and, through the cascade, the first system, module and permission row.
    ''' </summary>
    Private Sub Usuario_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AsignarEventos(Me)
        Texto()
        Limpiar()
        HabilitarBotones()
        Configuraciones()
        VerificarDatos()
        cmdNuevo.Focus()
    End Sub

    ''' <summary>
    ''' Keeps the four Linea controls framing GroupBox1 from outside it. For a group box at (10, 20)
    ''' sized 300 by 100, the top line is (10, 25, 300, 2), the right line is (309, 26, 2, 92), the
    ''' bottom line is (10, 118, 300, 2) and the left line is (10, 25, 2, 95).
    ''' </summary>
    Private Sub GroupBox1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupBox1.Resize
        Linea1.SetBounds(GroupBox1.Location.X, GroupBox1.Location.Y + 5, GroupBox1.Width, 2)
        Linea2.SetBounds(GroupBox1.Location.X + GroupBox1.Width - 1, GroupBox1.Location.Y + 6, 2, GroupBox1.Height - 8)
        Linea3.SetBounds(GroupBox1.Location.X, GroupBox1.Location.Y + GroupBox1.Height - 2, GroupBox1.Width, 2)
        Linea4.SetBounds(GroupBox1.Location.X, GroupBox1.Location.Y + 5, 2, GroupBox1.Height - 5)
    End Sub

    ''' <summary>
    ''' Seeding runs before the fetch, so any system newly listed in ElriVo.xml is already in the
    ''' table when dsSistemas is replaced.
    ''' </summary>
    Public Sub VerificarDatosSistemas()

        If CargarDatosSistemas = True Then
            cargarSistemas()
            dsSistemas.Clear()
            dsSistemas = sentUsuario.DsRecorrerSistemas(EmpCodigo)
            CargarDatosSistemas = False
        End If
    End Sub

    ''' <summary>
    ''' For each add entry under configuration/Sistemas, it takes the codigo and nombre attributes
    ''' and inserts the system for the company when SistemasExiste reports that it is missing.
    ''' Entries that already exist are left unchanged.
    ''' </summary>
    Public Sub cargarSistemas()
        Dim currentAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim path As String = currentAssembly.Location
        Dim directory As String = path
        directory = System.IO.Path.GetDirectoryName(path)
        Dim archivo As New System.IO.FileInfo(directory + "\ElriVo.xml")
        Dim doc As New System.Xml.XmlDocument
        Dim codigo_sistema As String
        Dim descripcion_sistema As String
        doc.Load(archivo.FullName)
        For Each nodo As System.Xml.XmlNode In doc.Item("configuration").Item("Sistemas")
            If nodo.Name = "add" Then
                codigo_sistema = nodo.Attributes.GetNamedItem("codigo").Value.ToString
                descripcion_sistema = nodo.Attributes.GetNamedItem("nombre").Value.ToString
                If Not sentFuncion.SistemasExiste(codigo_sistema, EmpCodigo) Then sentFuncion.InsertarSistemas(UsuCodigo, EmpCodigo, codigo_sistema, descripcion_sistema)
            End If
        Next
    End Sub

    ''' <summary>
    ''' TextBox5 carries the system key CODSISTEMAS in its Tag and the NUMSISTEMAS value as its
    ''' Text. Later queries read the Tag. Clearing the bindings first avoids a duplicate-binding
    ''' error on the same property.
    ''' </summary>
    Private Sub AsignarDataBindsSistemas(ByVal dsSistemas As DataSet)

        TextBox5.DataBindings.Clear()
        TextBox6.DataBindings.Clear()

        TextBox5.DataBindings.Add(New Binding("Tag", dsSistemas, "Table.CODSISTEMAS"))
        TextBox5.DataBindings.Add(New Binding("Text", dsSistemas, "Table.NUMSISTEMAS"))

        TextBox6.DataBindings.Add(New Binding("Text", dsSistemas, "Table.DESSISTEMAS"))

        ' At position 0 of 4 rows, the label reads "1/4".
        Label8.Text = BindingContext(dsSistemas, "Table").Position + 1 & "/" & dsSistemas.Tables("Table").Rows.Count
        Label8.Visible = True

        Call HabilitarModulos()

        ' A different system means a different module list, so the flag forces SiguienteModulos to
        ' reload and start at that system's first module.
        CargarDatosModulos = True
        SiguienteModulos()
    End Sub

    ''' <summary>
    ''' The local CargarDatos captures the reload flag before VerificarDatosSistemas resets it. This
    ''' is how the method knows to go to position 0 after a fresh load instead of stepping forward.
    ''' With the flag True, the first call shows row 0, and each later call shows the next row.
    ''' Nothing happens while no user code is shown in TextBox1.
    ''' </summary>
    Public Sub SiguienteSistemas()
        Dim CargarDatos As Boolean
        If TextBox1.Text <> "" Then
            CargarDatos = CargarDatosSistemas
            VerificarDatosSistemas()

            If CargarDatos Then
                BindingContext(dsSistemas, "Table").Position = 0
            Else
                ' The currency manager keeps Position inside the rows, so stepping past the last
                ' system leaves it on the last one.
                BindingContext(dsSistemas, "Table").Position += 1
            End If
            AsignarDataBindsSistemas(dsSistemas)
        End If
    End Sub

    ''' <summary>
    ''' This does not reset to 0 after a fresh load. Position 0 minus 1 stays at 0 because the
    ''' currency manager clamps it.
    ''' </summary>
    Public Sub AnteriorSistemas()
        If TextBox1.Text <> "" Then
            VerificarDatosSistemas()
            BindingContext(dsSistemas, "Table").Position -= 1
            AsignarDataBindsSistemas(dsSistemas)
        End If
    End Sub

    ''' <summary>
    ''' This runs after a system is picked with '*' in TextBox5, and it fetches and shows the
    ''' modules of the system whose key is now in TextBox5.Tag.
    ''' </summary>
    Public Sub actualizar_sistemas()
        If Me.TextBox5.Text <> "" Then
            VerificarModulosSistemas()
            AsignarDataBindsModulosSist(dsModulosSist)
        End If
    End Sub

    ''' <summary>
    ''' This fetches on every call, without a reload flag, using the company and the system key held
    ''' in TextBox5.Tag.
    ''' </summary>
    Public Sub VerificarModulosSistemas()
        dsModulosSistemas.Clear()
        dsModulosSistemas = sentUsuario.DsRecorrerSistemas1(EmpCodigo, TextBox5.Tag)
    End Sub

    ''' <summary>
    ''' The bindings on TextBox5 and TextBox6 are cleared so the number and description set by the
    ''' search stay in place. The counter in Label8 is still computed from dsSistemas.
    ''' </summary>
    Public Sub AsignarDataBindsModulosSist(ByVal dsModulosSist1 As DataSet)
        TextBox5.DataBindings.Clear()
        TextBox6.DataBindings.Clear()

        Label8.Text = BindingContext(dsSistemas, "Table").Position + 1 & "/" & dsSistemas.Tables("Table").Rows.Count
        Label8.Visible = True

        Call HabilitarModulos()

        CargarDatosModulos = True
        SiguienteModulos()
    End Sub

    ''' <summary>
    ''' Seeds the modules from ElriVo.xml and then fetches dsModulos for the system in TextBox5.Tag.
    ''' Both happen only when the module reload flag is set.
    ''' </summary>
    Public Sub VerificarDatosModulos()

        If CargarDatosModulos = True Then
            cargarModulos()
            dsModulos.Clear()
            dsModulos = sentUsuario.DsRecorrerModulos(TextBox5.Tag, EmpCodigo)
            CargarDatosModulos = False
            Poner_Check()
        End If
    End Sub

    ''' <summary>
    ''' For each add entry under configuration/Modulos, it inserts the module named by the key
    ''' attribute under the system code returned by Validar_Tabla, unless ExisteModulo already finds
    ''' it for the company.
    ''' </summary>
    Public Sub cargarModulos()
        Dim currentAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim path As String = currentAssembly.Location
        Dim directory As String = path
        directory = System.IO.Path.GetDirectoryName(path)
        Dim archivo As New System.IO.FileInfo(directory + "\ElriVo.xml")
        Dim doc As New System.Xml.XmlDocument
        doc.Load(archivo.FullName)
        Dim num_sistemas As String
        For Each nodo As System.Xml.XmlNode In doc.Item("configuration").Item("Modulos")
            If nodo.Name = "add" Then
                num_sistemas = nodo.Attributes.GetNamedItem("key").Value.ToString
                codsistema = sentFuncion.Validar_Tabla("CODSISTEMAS", "SISTEMAS", "NUMSISTEMAS", NumSistemas, EmpCodigo)
                If Not sentUsuario.ExisteModulo(num_sistemas, codsistema, EmpCodigo) Then sentUsuario.InsertarModulo(num_sistemas, codsistema, UsuCodigo, EmpCodigo)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Label7 receives the module key in its Tag and the description as its Text. Then a counter is
    ''' appended: at position 2 of 12 rows, the label reads the trimmed description, three spaces
    ''' and "3/12".
    ''' </summary>
    Private Sub AsignarDataBindsModulos(ByVal dsModulos As DataSet)
        Label7.DataBindings.Clear()

        Label7.DataBindings.Add(New Binding("Tag", dsModulos, "Table.CODMODULO"))
        Label7.DataBindings.Add(New Binding("Text", dsModulos, "Table.DESMODULO"))

        If Label7.Text.TrimStart <> "0/0" Then Label7.Text = Label7.Text.Trim & "   " & BindingContext(dsModulos, "Table").Position + 1 & "/" & dsModulos.Tables("Table").Rows.Count

        ' Removing the bindings keeps the pushed Tag and Text values. Later moves on dsModulos
        ' then no longer overwrite the label and drop its counter.
        Label7.DataBindings.Clear()


        ' Each module change forces the permission row for user, system and module to be fetched
        ' again.
        CargarDatosModulosUsuarios = True
        SiguienteModulosUsuarios()
    End Sub

    ''' <summary>
    ''' Shows the module picked through Zoom2. Label7 stays bound to dsMoverModulo and gets no
    ''' counter. The permission row is then reloaded for the Tag that binding supplies.
    ''' </summary>
    Private Sub AsignarDataBindsModulosBuscarCodigo(ByVal parametro_busqueda As Long)
        Label7.DataBindings.Clear()

        dsMoverModulo.Dispose()
        dsMoverModulo.Clear()

        dsMoverModulo = sentUsuario.DsRecorrerModulosDescripcion(Val(parametro_busqueda))

        Label7.DataBindings.Add(New Binding("Tag", dsMoverModulo, "Table.CODMODULO"))
        Label7.DataBindings.Add(New Binding("Text", dsMoverModulo, "Table.DESMODULO"))

        CargarDatosModulosUsuarios = True
        SiguienteModulosUsuarios()
    End Sub

    ''' <summary>
    ''' This follows the same pattern as SiguienteModulos. It captures the flag before the fetch
    ''' resets it, then jumps to Ubicacion + 1 when a saved position exists. Otherwise it goes to 0
    ''' after a fresh load, or steps forward by one.
    ''' </summary>
    Public Sub SiguienteModulosUsuarios()
        Dim CargarDatos As Boolean = CargarDatosModulosUsuarios
        VerificarDatosModulosUsuarios()

        If Ubicacion <> 0 Then
            BindingContext(dsModulosUsuarios, "Table").Position = Ubicacion + 1
            Ubicacion = 0
        Else
            If CargarDatos Then
                BindingContext(dsModulosUsuarios, "Table").Position = 0
            Else
                BindingContext(dsModulosUsuarios, "Table").Position += 1
            End If
        End If
        AsignarDataBindsModulosUsuarios(dsModulosUsuarios)
    End Sub

    ''' <summary>
    ''' When cmdGrabar1 saved module position 4, the reload here lands on position 5 and clears
    ''' Ubicacion. The permission step called through AsignarDataBindsModulos then sees Ubicacion as
    ''' 0.
    ''' </summary>
    Public Sub SiguienteModulos()
        Dim CargarDatos As Boolean = CargarDatosModulos
        VerificarDatosModulos()

        If Ubicacion <> 0 Then
            BindingContext(dsModulos, "Table").Position = Ubicacion + 1
            Ubicacion = 0
        Else
            If CargarDatos Then
                BindingContext(dsModulos, "Table").Position = 0
            Else
                BindingContext(dsModulos, "Table").Position += 1
            End If
        End If

        AsignarDataBindsModulos(dsModulos)
    End Sub

    ''' <summary>
    ''' A saved Ubicacion is applied as one step back. Without one, the method moves back by one
    ''' from the current position, and the currency manager keeps it at 0 at the start.
    ''' </summary>
    Public Sub AnteriorModulos()

        VerificarDatosModulos()

        If Ubicacion <> 0 Then
            BindingContext(dsModulos, "Table").Position = Ubicacion - 1
            Ubicacion = 0
            AsignarDataBindsModulos(dsModulos)
        Else
            BindingContext(dsModulos, "Table").Position -= 1
            AsignarDataBindsModulos(dsModulos)
        End If

    End Sub

    ''' <summary>
    ''' Clearing Label7 also hides it, through Label7_TextChanged, until a module description is
    ''' bound.
    ''' </summary>
    Public Sub HabilitarModulos()
        Label7.Text = ""

        Button3.Enabled = True
        Button4.Enabled = True

        CheckBox1.Enabled = True
        CheckBox2.Enabled = True
        CheckBox3.Enabled = True
        CheckBox4.Enabled = True

        CheckBox5.Enabled = True
        CheckBox6.Enabled = True
        CheckBox7.Enabled = True
        CheckBox8.Enabled = True
        CheckBox9.Enabled = True
    End Sub

    ''' <summary>
    ''' This is the counterpart of HabilitarModulos, called from Limpiar, so no module or permission
    ''' control stays usable while no system is shown.
    ''' </summary>
    Public Sub DesHabilitarModulos()
        Label7.Text = ""

        Button3.Enabled = False
        Button4.Enabled = False

        CheckBox1.Enabled = False
        CheckBox2.Enabled = False
        CheckBox3.Enabled = False
        CheckBox4.Enabled = False

        CheckBox5.Enabled = False
        CheckBox6.Enabled = False
        CheckBox7.Enabled = False
        CheckBox8.Enabled = False
        CheckBox9.Enabled = False


    End Sub

    ''' <summary>
    ''' The label is visible only while it has text, so an empty module slot leaves no blank box on
    ''' the form.
    ''' </summary>
    Private Sub Label7_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label7.TextChanged
        If Label7.Text = "" Then
            Label7.Visible = False
        Else
            Label7.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' These bindings pair each hidden text box with one column of the permission row. Poner_Check
    ''' then maps them onto the check boxes: 1 SELECTS, 2 INSERTS, 3 UPDATES, 4 DELETES, 5 PRINTS, 6
    ''' VENCIDAS, 7 LIMITECREDITO, 8 DESCS and 9 ANULAR.
    ''' </summary>
    Private Sub AsignarDataBindsModulosUsuarios(ByVal dsModuloUsuario As DataSet)

        txtSelect.DataBindings.Clear()
        txtInsert.DataBindings.Clear()
        txtUpdate.DataBindings.Clear()
        txtDelete.DataBindings.Clear()

        txtImprimir.DataBindings.Clear()
        txtVencidas.DataBindings.Clear()
        txtLimiteCredito.DataBindings.Clear()
        txtDescuentos.DataBindings.Clear()
        txtAnular.DataBindings.Clear()

        txtSelect.DataBindings.Add(New Binding("Text", dsModuloUsuario, "Table.SELECTS"))
        txtInsert.DataBindings.Add(New Binding("Text", dsModuloUsuario, "Table.INSERTS"))
        txtUpdate.DataBindings.Add(New Binding("Text", dsModuloUsuario, "Table.UPDATES"))
        txtDelete.DataBindings.Add(New Binding("Text", dsModuloUsuario, "Table.DELETES"))

        txtImprimir.DataBindings.Add(New Binding("Text", dsModuloUsuario, "Table.PRINTS"))
        txtLimiteCredito.DataBindings.Add(New Binding("Text", dsModuloUsuario, "Table.LIMITECREDITO"))
        txtVencidas.DataBindings.Add(New Binding("Text", dsModuloUsuario, "Table.VENCIDAS"))
        txtDescuentos.DataBindings.Add(New Binding("Text", dsModuloUsuario, "Table.DESCS"))
        txtAnular.DataBindings.Add(New Binding("Text", dsModuloUsuario, "Table.ANULAR"))

        Call Poner_Check()
    End Sub

    ''' <summary>
    ''' A check box is ticked only when Val of the trimmed text equals 1. "1" ticks it, while "0",
    ''' "2" and an empty box, which Val reads as 0, leave it clear.
    ''' </summary>
    Public Sub Poner_Check()
        If Val(txtSelect.Text.Trim) = 1 Then CheckBox1.Checked = True Else CheckBox1.Checked = False
        If Val(txtInsert.Text.Trim) = 1 Then CheckBox2.Checked = True Else CheckBox2.Checked = False
        If Val(txtUpdate.Text.Trim) = 1 Then CheckBox3.Checked = True Else CheckBox3.Checked = False
        If Val(txtDelete.Text.Trim) = 1 Then CheckBox4.Checked = True Else CheckBox4.Checked = False

        If Val(txtImprimir.Text.Trim) = 1 Then CheckBox5.Checked = True Else CheckBox5.Checked = False
        If Val(txtVencidas.Text.Trim) = 1 Then CheckBox6.Checked = True Else CheckBox6.Checked = False
        If Val(txtLimiteCredito.Text.Trim) = 1 Then CheckBox7.Checked = True Else CheckBox7.Checked = False
        If Val(txtDescuentos.Text.Trim) = 1 Then CheckBox8.Checked = True Else CheckBox8.Checked = False
        If Val(txtAnular.Text.Trim) = 1 Then CheckBox9.Checked = True Else CheckBox9.Checked = False
    End Sub

    ''' <summary>
    ''' This is the reverse of Poner_Check. Each ticked box writes "1" into its text box and each
    ''' clear box writes "0". cmdGrabar1 sends these values.
    ''' </summary>
    Public Sub Ver_Check()
        If CheckBox1.Checked Then txtSelect.Text = 1 Else txtSelect.Text = 0
        If CheckBox2.Checked Then txtInsert.Text = 1 Else txtInsert.Text = 0
        If CheckBox3.Checked Then txtUpdate.Text = 1 Else txtUpdate.Text = 0
        If CheckBox4.Checked Then txtDelete.Text = 1 Else txtDelete.Text = 0

        If CheckBox5.Checked Then txtImprimir.Text = 1 Else txtImprimir.Text = 0
        If CheckBox6.Checked Then txtVencidas.Text = 1 Else txtVencidas.Text = 0
        If CheckBox7.Checked Then txtLimiteCredito.Text = 1 Else txtLimiteCredito.Text = 0
        If CheckBox8.Checked Then txtDescuentos.Text = 1 Else txtDescuentos.Text = 0
        If CheckBox9.Checked Then txtAnular.Text = 1 Else txtAnular.Text = 0
    End Sub

    ''' <summary>
    ''' Grants every permission by writing "1" into all nine text boxes. cmdHabilitar sends these
    ''' values for every module.
    ''' </summary>
    Public Sub Ver_Check2()
        txtSelect.Text = 1
        txtInsert.Text = 1
        txtUpdate.Text = 1
        txtDelete.Text = 1

        txtImprimir.Text = 1
        txtVencidas.Text = 1
        txtLimiteCredito.Text = 1
        txtDescuentos.Text = 1
        txtAnular.Text = 1
    End Sub
    ''' <summary>
    ''' Revokes every permission by writing "0" into all nine text boxes. cmdDeshabilitar sends
    ''' these values.
    ''' </summary>
    Public Sub Ver_Check3()
        txtSelect.Text = 0
        txtInsert.Text = 0
        txtUpdate.Text = 0
        txtDelete.Text = 0

        txtImprimir.Text = 0
        txtVencidas.Text = 0
        txtLimiteCredito.Text = 0
        txtDescuentos.Text = 0
        txtAnular.Text = 0
    End Sub
    ''' <summary>
    ''' Button1 and Button2 move through the systems, and Button3 and Button4 move through the
    ''' modules of the current system.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        AnteriorSistemas()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        SiguienteSistemas()
    End Sub

    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click
        AnteriorModulos()
    End Sub

    Private Sub Button4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button4.Click
        SiguienteModulos()
    End Sub

    ''' <summary>
    ''' A character not found in StringCadena is swallowed by setting Handled. Enter moves on to
    ''' TextBox3 only when StringCadena contains it, because the membership test runs first.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                TextBox3.Focus()
            End If
        End If

        If KeyAscii = 0 Then
            e.Handled = True
        End If

    End Sub

    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                TextBox4.Focus()
            End If
        End If

        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                comboNivel.Focus()
            End If
        End If

        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Only backspace (8) and Enter pass. Enter goes to Grabar while an edit is open, and to Nuevo
    ''' otherwise.
    ''' </summary>
    Private Sub comboNivel_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr("" & Chr(8) & vbCr, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                If cmdGrabar.Enabled Then cmdGrabar.Focus() Else cmdNuevo.Focus()
            End If
        End If

        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' The arrow keys cycle through TextBox2, TextBox3, TextBox4 and comboNivel. Up from TextBox2
    ''' wraps around to the combo.
    ''' </summary>
    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                comboNivel.Focus()
            Case Keys.Down
                TextBox3.Focus()
        End Select
    End Sub

    Private Sub TextBox3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox3.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox2.Focus()
            Case Keys.Down
                TextBox4.Focus()
        End Select
    End Sub

    Private Sub TextBox4_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox4.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox3.Focus()
            Case Keys.Down
                comboNivel.Focus()
        End Select
    End Sub

    ''' <summary>
    ''' Each toolbar button only forwards to the public method of the same action.
    ''' </summary>
    Private Sub cmdNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNuevo.Click
        Nuevo()
    End Sub

    Private Sub cmdModificar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdModificar.Click
        Modificar()
    End Sub

    Private Sub cmdGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGrabar.Click
        Grabar()
    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Cancelar()
    End Sub

    Private Sub cmdEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEliminar.Click
        Eliminar()
    End Sub

    Private Sub cmdPrimero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrimero.Click
        Primero()
    End Sub

    Private Sub cmdAnterior_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnterior.Click
        Anterior()
    End Sub

    Private Sub cmdSiguiente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSiguiente.Click
        Siguiente()
    End Sub

    Private Sub cmdUltimo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUltimo.Click
        Ultimo()
    End Sub

    Private Sub cmdBuscarCodigo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuscarCodigo.Click
        Buscar()
    End Sub

    ''' <summary>
    ''' Index 0 overrides the Operador default that Limpiar set, so a new user starts at the first
    ''' level, Administrador. Errors in this sequence are swallowed by the empty Catch.
    ''' </summary>
    Public Sub Nuevo()
        Try
            Limpiar()
            DeshabilitarBotones()
            cmdGrabar.Text = "&Grabar"
            TextBox2.Focus()
            Label2.BackColor = Label1.BackColor

            cmdGrabar1.Enabled = False
            comboNivel.SelectedIndex = 0
        Catch
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The caption "&amp;Grabar Mod." marks modify mode. With EstadoModificacion False, focus on
    ''' TextBox3 starts the current-password check in TextBox3_GotFocus before a new password is
    ''' accepted.
    ''' </summary>
    Public Sub Modificar()
        Try
            TextBox2.Focus()
            EstadoModificacion = False

            DeshabilitarBotones()
            cmdGrabar.Text = "&Grabar Mod."
            Label2.Text = "Contraseña Actual"
            Label2.BackColor = Color.Red
            cmdGrabar1.Enabled = True
        Catch
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Requires a description, then inserts or modifies according to the caption of cmdGrabar.
    ''' Afterwards it returns to browse mode and marks the user, system and module levels for
    ''' reload.
    ''' </summary>
    Private Sub Grabar()
        If TextBox2.Text.Length = 0 Then
            Mensaje("La descripción no puede quedar en blanco")
            TextBox2.Focus()
        Else
            If cmdGrabar.Text = "&Grabar" Then
                ' The level sent is the combo index plus 1, so Supervisor at index 1 is stored as
                ' 2. The returned code is kept in TextBox1 and is read as saved when greater than
                ' 0.
                TextBox1.Text = sentUsuario.Insertar(EmpCodigo, TextBox2.Text.Trim, TextBox3.Text, comboNivel.SelectedIndex + 1, UsuCodigo)

                If TextBox1.Text > 0 Then
                    Mensaje("Registro guardado correctamente")
                Else
                    Mensaje("El registro no se ha guardado")
                    Call Limpiar()
                End If
            End If
            ' Both captions are accepted: "&Grabar Mod." when TextBox3 never took focus, and
            ' "&Grabar Mod.." once the password check has started.
            If cmdGrabar.Text = "&Grabar Mod." Or cmdGrabar.Text = "&Grabar Mod.." Then
                Dim Result As Boolean
                ' Until the current password has been confirmed, the stored password in TextBox7
                ' is sent back, so a plain edit of the description or level leaves the password
                ' unchanged.
                Result = sentUsuario.Modificar(TextBox1.Text.Trim, EmpCodigo, TextBox2.Text.Trim, If(EstadoModificacion, TextBox3.Text, TextBox7.Text), comboNivel.SelectedIndex + 1, UsuCodigo)
                If Result Then
                    Mensaje("Registro Modificado")
                Else
                    Mensaje("El registro no se ha modificado")
                End If
            End If
            TextBox2.ReadOnly = False
            HabilitarBotones()
            cmdNuevo.Focus()

            CargarDatos = True
            CargarDatosSistemas = True
            CargarDatosModulos = True

            ' Only the exact caption "&Grabar Mod." is reset here. Every other case reloads the
            ' user list and moves to its last row, which is where a newly inserted user shows.
            If cmdGrabar.Text = "&Grabar Mod." Then
                cmdGrabar.Text = "&Grabar"
            Else
                Limpiar()
                VerificarDatos()
                BindingContext(ds, "Table").Position = BindingContext(ds, "Table").Count - 1
                AsignarDataBinds(ds)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the reload flag before VerificarDatos, so the user list is fetched again. The fresh
    ''' DataSet starts its binding at row 0.
    ''' </summary>
    Public Sub Cancelar()
        If cmdGrabar.Text = "&Grabar Mod." Then
            cmdGrabar.Text = "&Grabar"
        End If
        Limpiar()
        cmdNuevo.Focus()
        HabilitarBotones()
        CargarDatos = True
        VerificarDatos()
        Label2.BackColor = Label1.BackColor
        cmdGrabar1.Enabled = False
    End Sub

    ''' <summary>
    ''' Deletes the user whose code is in TextBox1, but only after the frmMensaje dialog returns
    ''' Yes. On success, the list is reloaded.
    ''' </summary>
    Public Sub Eliminar()
        Dim msg As New frmMensaje
        msg.lblMensaje.Text = "Esta seguro de eliminar al Usuario " + TextBox2.Text + "?"
        msg.ShowDialog()
        If msg.DialogResult = Windows.Forms.DialogResult.Yes Then
            If sentUsuario.Eliminar(TextBox1.Text, EmpCodigo) Then
                Call Limpiar()
                CargarDatos = True
                VerificarDatos()
                Mensaje("Registro Eliminado")
            Else
                Mensaje("El registro no se ha Eliminado")
            End If
        End If
        cmdNuevo.Focus()
    End Sub

    ''' <summary>
    ''' Each move calls AsignarDataBinds, which fetches the user's detail again and then runs the
    ''' whole system, module and permission cascade. Resetting the Label2 color removes the red
    ''' current-password highlight.
    ''' </summary>
    Public Sub Siguiente()
        VerificarDatos()
        BindingContext(ds, "Table").Position += 1
        AsignarDataBinds(ds)
        Label2.BackColor = Label1.BackColor
    End Sub

    Public Sub Anterior()
        VerificarDatos()
        BindingContext(ds, "Table").Position -= 1
        AsignarDataBinds(ds)
        Label2.BackColor = Label1.BackColor
    End Sub

    Public Sub Ultimo()
        VerificarDatos()
        BindingContext(ds, "Table").Position = BindingContext(ds, "Table").Count - 1
        AsignarDataBinds(ds)
        Label2.BackColor = Label1.BackColor
    End Sub

    Public Sub Primero()
        VerificarDatos()
        BindingContext(ds, "Table").Position = 0
        AsignarDataBinds(ds)
        Label2.BackColor = Label1.BackColor
    End Sub

    ''' <summary>
    ''' The search dialog gets the USUARIO table and its code, description and level columns through
    ''' the shared values set before ShowDialog. On OK, the chosen user is shown and the cascade
    ''' starts from that user's first system.
    ''' </summary>
    Public Sub Buscar()
        Dim msg As New BuscarCodigo
        Dim sentFuncion As New Funcion.Funcion

        CodigoBus = "CODUSUARIO"
        DescripcionBus = "DESUSUARIO"
        NumCodigoBus = "NIVELCUENTA"

        NombretablaBus = "USUARIO"

        msg.Text = "Usuario"

        msg.ShowDialog()
        If msg.DialogResult = Windows.Forms.DialogResult.OK Then
            Dim resultado As parametros = msg.ResultadoBusqueda
            TextBox1.Text = resultado.CodBuscar

            AsignarDataBindsBuscarCodigo(resultado.CodBuscar)
            SiguienteSistemas()
            TextBox5.Focus()
        End If
        msg.Dispose()
    End Sub

    ''' <summary>
    ''' This forces the system and module levels to reload, and binds the description, password and
    ''' level of the found user from dsMover. TextBox1 already holds the code set by Buscar.
    ''' </summary>
    Private Sub AsignarDataBindsBuscarCodigo(ByVal parametro_busqueda As Long)

        CargarDatosSistemas = True
        CargarDatosModulos = True

        TextBox2.DataBindings.Clear()
        TextBox5.DataBindings.Clear()
        TextBox6.DataBindings.Clear()
        TextBox7.DataBindings.Clear()
        TextBox8.DataBindings.Clear()

        dsMover.Dispose()
        dsMover.Clear()

        dsMover = sentUsuario.DsRecorrerUsuarioDescripcion(Val(parametro_busqueda))

        TextBox2.DataBindings.Add(New Binding("Text", dsMover, "Table.DESUSUARIO"))

        TextBox7.DataBindings.Add(New Binding("Text", dsMover, "Table.PASSUSUARIO"))
        TextBox8.DataBindings.Add(New Binding("Text", dsMover, "Table.NIVELCUENTA"))

    End Sub

    ''' <summary>
    ''' Fetches the company's user list only when CargarDatos is set. The password entry boxes are
    ''' emptied so typed text does not carry over to another user.
    ''' </summary>
    Public Sub VerificarDatos()
        If CargarDatos = True Then
            ds.Clear()
            TextBox3.Text = ""
            TextBox4.Text = ""
            ds = sentUsuario.DsRecorrerUsuario(EmpCodigo)
            AsignarDataBinds(ds)
            CargarDatos = False
        End If
    End Sub

    ''' <summary>
    ''' Limpiar runs first, so the previous user's permissions never show. TextBox1 is bound to the
    ''' current CODUSUARIO, and then its Text is read to fetch that user's detail. An empty list
    ''' leaves TextBox1 empty, and Val turns that into code 0.
    ''' </summary>
    Private Sub AsignarDataBinds(ByVal ds As DataSet)
        CargarDatosSistemas = True
        CargarDatosModulos = True

        Call Limpiar()
        TextBox1.DataBindings.Clear()

        TextBox2.DataBindings.Clear()
        TextBox7.DataBindings.Clear()
        TextBox8.DataBindings.Clear()

        TextBox1.DataBindings.Add(New Binding("Text", ds, "Table.CODUSUARIO"))

        dsMover.Dispose()
        dsMover.Clear()

        dsMover = sentUsuario.DsRecorrerUsuarioDescripcion(Val(TextBox1.Text))

        TextBox2.DataBindings.Add(New Binding("Text", dsMover, "Table.DESUSUARIO"))

        TextBox7.DataBindings.Add(New Binding("Text", dsMover, "Table.PASSUSUARIO"))
        TextBox8.DataBindings.Add(New Binding("Text", dsMover, "Table.NIVELCUENTA"))

        Call SiguienteSistemas()
    End Sub

    ''' <summary>
    ''' In edit mode, the confirmation in TextBox4 must equal TextBox3. On a mismatch, both are
    ''' cleared and entry restarts at TextBox3.
    ''' </summary>
    Private Sub TextBox4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox4.Validated
        If cmdGrabar.Enabled = True Then
            If TextBox4.Text <> TextBox3.Text Then
                Mensaje("La contraseña ingresada no es igual, vuelva a introducirla")
                TextBox3.Text = ""
                TextBox4.Text = ""
                TextBox3.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns the stored level back into a combo index: "2" selects index 1, Supervisor. A value
    ''' outside the three items throws, and the empty Catch leaves the selection unchanged.
    ''' </summary>
    Private Sub TextBox8_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox8.TextChanged
        Try
            If IsNumeric(TextBox8.Text) Then
                comboNivel.SelectedIndex = Val(TextBox8.Text) - 1
            End If
        Catch : End Try
    End Sub

    ''' <summary>
    ''' Compares the current password typed in TextBox3 with the stored one in TextBox7, ignoring
    ''' surrounding spaces. A match sets EstadoModificacion, clears TextBox3 and asks for the new
    ''' password. A mismatch clears both boxes.
    ''' </summary>
    Private Sub TextBox3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.Validated
        If cmdGrabar.Text = "&Grabar Mod.." And Not EstadoModificacion Then
            If TextBox3.Text.Trim <> TextBox7.Text.Trim Then
                Mensaje("La contraseña ingresada no es correcta")
                TextBox3.Text = ""
                TextBox4.Text = ""
                TextBox3.Focus()
            Else
                EstadoModificacion = True
                Label2.Text = "Nueva Contraseña"
                Label2.BackColor = Label1.BackColor
                TextBox3.Text = ""
                Mensaje("Ingrese ahora su nueva contraseña")
                TextBox3.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' On the first focus in modify mode, the caption becomes "&amp;Grabar Mod..". That both starts
    ''' the current-password check and stops this prompt from repeating.
    ''' </summary>
    Private Sub TextBox3_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.GotFocus
        If cmdGrabar.Text = "&Grabar Mod." And Not EstadoModificacion Then
            cmdGrabar.Text = "&Grabar Mod.."
            Label2.Text = "Contraseña Actual"
            Label2.BackColor = Color.Red
            Mensaje("Ingrese su contraseña actual, para luego poder modificarla")
            TextBox3.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Saves the ticked permissions for the module in Label7.Tag, updating the row when
    ''' ExisteModuloUsuario finds one and inserting it otherwise. The module position is stored in
    ''' Ubicacion first, so the next module move after the reload resumes beside it.
    ''' </summary>
    Private Sub CmdGrabar1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGrabar1.Click
        Dim ResultModName As Boolean
        condicion = False
        Call Ver_Check()

        CargarDatosModulos = True
        Ubicacion = BindingContext(dsModulos, "Table").Position
        ResultModName = sentUsuario.ExisteModuloUsuario(TextBox5.Text, TextBox1.Text, Label7.Tag, EmpCodigo)
        If ResultModName Then
            If sentUsuario.ModificarModulosUsuario(Label7.Tag, TextBox1.Text, txtSelect.Text, txtInsert.Text, txtUpdate.Text, txtDelete.Text, txtImprimir.Text, txtVencidas.Text, txtLimiteCredito.Text, txtDescuentos.Text, txtAnular.Text, EmpCodigo) Then
                Mensaje("Modificaciones Establecidas con éxito")
            Else
                Mensaje("Ocurrió un error al establecer las modificaciones")
            End If
        Else
            If sentUsuario.InsertarModulosUsuario(Label7.Tag, TextBox1.Text, txtSelect.Text, txtInsert.Text, txtUpdate.Text, txtDelete.Text, txtImprimir.Text, txtVencidas.Text, txtLimiteCredito.Text, txtDescuentos.Text, txtAnular.Text, EmpCodigo) Then
                Mensaje("Regristro grabado con éxito")
            Else
                Mensaje("Ocurrió un error al insertar esta modificación")
            End If
        End If

        CargarDatos = True
        CargarDatosSistemas = True
        CargarDatosModulos = True
        HabilitarBotones()
        TextBox2.ReadOnly = False
        cmdNuevo.Focus()
        Call Desabilitar_checkboxes()
    End Sub
    ''' <summary>
    ''' Unticks both select-all and clear-all boxes, so neither one stays set for the next module.
    ''' </summary>
    Private Sub Desabilitar_checkboxes()
        FlatCheckBox1.Checked = False
        FlatCheckBox2.Checked = False
    End Sub
    ''' <summary>
    ''' Applies only when UsuNivel is 1, the number the combo stores for its first item. It toggles
    ''' between showing the stored password from TextBox7 in clear text and hiding it again behind
    ''' "*".
    ''' </summary>
    Private Sub cmdContrasena_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdContrasena.Click
        If UsuNivel = 1 Then
            If TextBox3.PasswordChar = "*" Then
                TextBox3.PasswordChar = ""
                TextBox3.Text = TextBox7.Text
            Else
                TextBox3.Text = ""
                TextBox3.PasswordChar = "*"
            End If
        End If
    End Sub
    ''' <summary>
    ''' Emptying the box always restores the "*" mask, including after cmdContrasena has revealed a
    ''' password.
    ''' </summary>
    Private Sub TextBox3_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged
        If TextBox3.Text = "" Then
            TextBox3.PasswordChar = "*"
        End If
    End Sub
    ''' <summary>
    ''' Fetches the permission row for the system key in TextBox5.Tag, the user code in TextBox1 and
    ''' the module key in Label7.Tag. So it needs all three set first, which the cascade guarantees.
    ''' </summary>
    Public Sub VerificarDatosModulosUsuarios()

        If CargarDatosModulosUsuarios = True Then
            dsModulosUsuarios.Clear()
            dsModulosUsuarios = sentUsuario.DsRecorrerModulosUsuarios(TextBox5.Tag, TextBox1.Text, Label7.Tag, EmpCodigo)
            CargarDatosModulosUsuarios = False
            Poner_Check()
        End If
    End Sub

    ''' <summary>
    ''' Reads the key, value and cod attributes of each add entry under configuration/Modulos, and
    ''' asks ModulosExiste about cod and value for the user in TextBox1.
    ''' </summary>
    Public Sub cargarModulosUsuarios()
        Dim currentAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim path As String = currentAssembly.Location
        Dim directory As String = path
        directory = System.IO.Path.GetDirectoryName(path)
        Dim archivo As New System.IO.FileInfo(directory + "\ElriVo.xml")
        Dim doc As New System.Xml.XmlDocument
        Dim valor As String
        doc.Load(archivo.FullName)
        Dim num_sistemas As String
        For Each nodo As System.Xml.XmlNode In doc.Item("configuration").Item("Modulos")
            If nodo.Name = "add" Then
                num_sistemas = nodo.Attributes.GetNamedItem("key").Value.ToString
                valor = nodo.Attributes.GetNamedItem("value").Value.ToString
                Dim cod_modulo As String = nodo.Attributes.GetNamedItem("cod").Value.ToString
                If Not sentFuncion.ModulosExiste(cod_modulo, valor, TextBox1.Text) Then

                End If
            End If
        Next
    End Sub

    Private Sub Zoom2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Zoom2.Click
        BuscarCodigoModulos()
    End Sub
    ''' <summary>
    ''' Lets the user pick a module of the current system from a search dialog. The chosen code is
    ''' resolved through DsRecorrerTabla into TextBox10.Tag, and that module's permissions are then
    ''' shown.
    ''' </summary>
    Public Sub BuscarCodigoModulos()
        Dim dsPrB As New DataSet

        BuscarCodigo_producto("MODULOS M,  SISTEMAS S", "M.DESMODULO", "M.CODMODULO", "M.CODMODULO", 2)

        TextBox10.DataBindings.Clear()
        dsPrB.Dispose()
        dsPrB.Clear()


        dsPrB = sentFuncion.DsRecorrerTabla("CODMODULO", "MODULOS", "CODMODULO", campo_clave_tablas, EmpCodigo)
        TextBox10.DataBindings.Add(New Binding("Tag", dsPrB, "Table.NUMCODIGO"))
        TextBox10.DataBindings.Add(New Binding("Text", dsPrB, "Table.NUMCODIGO"))

        AsignarDataBindsModulosBuscarCodigo(TextBox10.Tag)

    End Sub

    ''' <summary>
    ''' The where clause limits the dialog to modules joined to their system and belonging to the
    ''' system key in TextBox5.Tag. The column names and the table go to the dialog through the
    ''' shared values set before ShowDialog.
    ''' </summary>
    Public Sub BuscarCodigo_producto(ByVal nombre_tabla As String, ByVal nombre_campo_descripcion As String, ByVal nombre_campo_codigo As String, ByVal nombre_campo_numcodigo As String, Optional ByVal orden As Long = Nothing)

        Dim msg As New BuscarCodigo
        Dim sentFuncion As New Funcion.Funcion
        campo_clave_tablas = 0
        CodigoBus = nombre_campo_codigo
        DescripcionBus = nombre_campo_descripcion
        NumCodigoBus = nombre_campo_numcodigo
        NombretablaBus = nombre_tabla
        Dim tabla_sistemas As String
        tabla_sistemas = " M.CODSISTEMAS = S.CODSISTEMAS AND M.CODSISTEMAS = " & Val(TextBox5.Tag) & " AND M.CODEMPRESA = "

        msg.Text = nombre_tabla
        msg.sentencia_where = tabla_sistemas
        msg.ShowDialog()
        If msg.DialogResult = Windows.Forms.DialogResult.OK Then
            Dim resultado As parametros = msg.ResultadoBusqueda
            campo_clave_tablas = resultado.CodBuscar
        End If
        msg.Dispose()
    End Sub

    ''' <summary>
    ''' Grants all nine permissions in every module of the current system. Each module row is
    ''' updated when it exists and inserted otherwise, and a message is shown for each module.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHabilitar.Click
        Dim codmodulo As Long
        Dim ResultModName As Boolean
        Dim contador As Integer
        Call Ver_Check2()
        CargarDatosModulos = True
        For contador = 0 To dsModulos.Tables.Item("Table").Rows.Count - 1
            ' DataRow lookup by name is case-insensitive when only one column matches, so
            ' "codmodulo" reads the CODMODULO column.
            codmodulo = dsModulos.Tables.Item("Table").Rows.Item(contador)("codmodulo")
            ResultModName = sentUsuario.ExisteModuloUsuario(TextBox5.Text, TextBox1.Text, codmodulo, EmpCodigo)
            If ResultModName Then
                If sentUsuario.ModificarModulosUsuario(codmodulo, TextBox1.Text, txtSelect.Text, _
                    txtInsert.Text, txtUpdate.Text, txtDelete.Text, txtImprimir.Text, _
                    txtVencidas.Text, txtLimiteCredito.Text, txtDescuentos.Text, txtAnular.Text, _
                    EmpCodigo) Then

                    Mensaje("Modificaciones Establecidas con éxito")
                    Call habilitar_checkbox()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                End If
            Else
                If sentUsuario.InsertarModulosUsuario(codmodulo, TextBox1.Text, txtSelect.Text, _
                    txtInsert.Text, txtUpdate.Text, txtDelete.Text, txtImprimir.Text, _
                    txtVencidas.Text, txtLimiteCredito.Text, txtDescuentos.Text, txtAnular.Text, _
                    EmpCodigo) Then

                    Mensaje("Regristro grabado con éxito")
                Else
                    Mensaje("Ocurrió un error al insertar esta modificación")
                End If
            End If
        Next
        CargarDatos = True
        CargarDatosSistemas = True
        CargarDatosModulos = True
        HabilitarBotones()
        TextBox2.ReadOnly = False
        cmdNuevo.Focus()
    End Sub

    ''' <summary>
    ''' Revokes all nine permissions in every module that already has a permission row. Modules
    ''' without a row are skipped, because there is no insert branch.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeshabilitar.Click
        Dim codmodulo As Long
        Dim ResultModName As Boolean
        Dim contador As Integer
        Call Ver_Check3()
        CargarDatosModulos = True
        For contador = 0 To dsModulos.Tables.Item("Table").Rows.Count - 1
            codmodulo = dsModulos.Tables.Item("Table").Rows.Item(contador)("codmodulo")
            ResultModName = sentUsuario.ExisteModuloUsuario(TextBox5.Text, TextBox1.Text, codmodulo, EmpCodigo)
            If ResultModName Then
                If sentUsuario.ModificarModulosUsuario(codmodulo, TextBox1.Text, txtSelect.Text, _
                    txtInsert.Text, txtUpdate.Text, txtDelete.Text, txtImprimir.Text, _
                    txtVencidas.Text, txtLimiteCredito.Text, txtDescuentos.Text, txtAnular.Text, _
                    EmpCodigo) Then

                    Mensaje("Modificaciones Establecidas con éxito")
                    Call desabilitar_checkbox()
                    Call AnteriorModulos()
                    ' AnteriorModulos rebinds the nine text boxes to stored values, so zeros are
                    ' written again before the next module in the loop sends them.
                    Call Ver_Check3()

                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                End If
            End If
        Next
        CargarDatos = True
        CargarDatosSistemas = True
        CargarDatosModulos = True
        HabilitarBotones()
        TextBox2.ReadOnly = False
        cmdNuevo.Focus()
    End Sub
    ''' <summary>
    ''' Clears all nine permission boxes and leaves only the clear-all box ticked. Setting
    ''' FlatCheckBox2 fires its handler, which calls this method again with no further change.
    ''' </summary>
    Private Sub desabilitar_checkbox()
        Me.CheckBox1.Checked = False
        Me.CheckBox2.Checked = False
        Me.CheckBox3.Checked = False
        Me.CheckBox4.Checked = False

        Me.CheckBox5.Checked = False
        Me.CheckBox6.Checked = False
        Me.CheckBox7.Checked = False
        Me.CheckBox8.Checked = False
        Me.CheckBox9.Checked = False
        Me.FlatCheckBox1.Checked = False
        Me.FlatCheckBox2.Checked = True
    End Sub
    ''' <summary>
    ''' Ticks all nine permission boxes and leaves only the select-all box ticked. Nothing is saved
    ''' until cmdGrabar1 reads the boxes through Ver_Check.
    ''' </summary>
    Private Sub habilitar_checkbox()
        Me.CheckBox1.Checked = True
        Me.CheckBox2.Checked = True
        Me.CheckBox3.Checked = True
        Me.CheckBox4.Checked = True

        Me.CheckBox5.Checked = True
        Me.CheckBox6.Checked = True
        Me.CheckBox7.Checked = True
        Me.CheckBox8.Checked = True
        Me.CheckBox9.Checked = True
        Me.FlatCheckBox1.Checked = True
        Me.FlatCheckBox2.Checked = False
    End Sub
    ''' <summary>
    ''' Enter moves on to TextBox6. An asterisk (42) opens the system search instead, and Handled
    ''' keeps the asterisk out of the box.
    ''' </summary>
    Private Sub TextBox5_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox5.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If KeyAscii = 13 Then
            TextBox6.Focus()
        End If

        If KeyAscii = 42 Then
            Dim dsPrB As New DataSet

            Call Buscar_tabla("SISTEMAS", "RTRIM(DESSISTEMAS)", "CODSISTEMAS", "NUMSISTEMAS", 2)

            TextBox5.DataBindings.Clear()
            TextBox6.DataBindings.Clear()

            dsPrB.Dispose()
            dsPrB.Clear()

            ' DsRecorrerTabla resolves the picked code into the NUMCODIGO column. That value
            ' becomes TextBox5.Tag, and the number and description are then looked up by it.
            dsPrB = sentFuncion.DsRecorrerTabla("CODSISTEMAS", "SISTEMAS", "CODSISTEMAS", campo_clave_tablas, EmpCodigo)
            TextBox5.DataBindings.Add(New Binding("Tag", dsPrB, "Table.NUMCODIGO"))

            TextBox5.Text = sentFuncion.Descripcion_Tabla("RTRIM(NUMSISTEMAS)", "SISTEMAS", "CODSISTEMAS", TextBox5.Tag, EmpCodigo)
            TextBox6.Text = sentFuncion.Descripcion_Tabla("RTRIM(DESSISTEMAS)", "SISTEMAS", "CODSISTEMAS", TextBox5.Tag, EmpCodigo)

            ' The lookups return "0" when nothing matches, for example after a cancelled search,
            ' and those results are shown as empty boxes.
            If TextBox5.Text = "0" Then TextBox5.Text = ""
            If TextBox6.Text = "0" Then TextBox6.Text = ""

            Call actualizar_sistemas()
            Label8.Visible = False
            e.Handled = True

        End If
        If KeyAscii = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' This works like BuscarCodigo_producto but passes no extra where clause, so the dialog lists
    ''' the whole table it is given.
    ''' </summary>
    Public Sub Buscar_tabla(ByVal nombre_tabla As String, ByVal nombre_campo_descripcion As String, ByVal nombre_campo_codigo As String, ByVal nombre_campo_numcodigo As String, Optional ByVal orden As Long = Nothing)

        Dim msg As New BuscarCodigo
        Dim sentFuncion As New Funcion.Funcion
        campo_clave_tablas = 0
        CodigoBus = nombre_campo_codigo
        NumCodigoBus = nombre_campo_numcodigo
        DescripcionBus = nombre_campo_descripcion
        NombretablaBus = nombre_tabla


        msg.Text = nombre_tabla
        msg.ShowDialog()
        If msg.DialogResult = Windows.Forms.DialogResult.OK Then
            Dim resultado As parametros = msg.ResultadoBusqueda
            campo_clave_tablas = resultado.CodBuscar
        End If
        msg.Dispose()
    End Sub

    ''' <summary>
    ''' Only ticking acts here. Unticking the box leaves the nine permission boxes as they are.
    ''' </summary>
    Private Sub FlatCheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlatCheckBox1.CheckedChanged
        If FlatCheckBox1.Checked = True Then
            Call habilitar_checkbox()
        End If
    End Sub

    ''' <summary>
    ''' Only ticking clears the nine permission boxes. Unticking this box changes nothing.
    ''' </summary>
    Private Sub FlatCheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlatCheckBox2.CheckedChanged
        If FlatCheckBox2.Checked = True Then
            Call desabilitar_checkbox()
        End If
    End Sub
End Class
