''' <summary>
''' Borderless yes/no dialog. Its background is a diagonal gradient between two colour pickers, and
''' those colours plus the window state are read from and written to ElriVo.xml.
''' </summary>
Public Class frmMensaje
    Private ImagenEncabezado As New System.Windows.Forms.PictureBox
    Private btnMaximizar1 As New System.Windows.Forms.PictureBox
    Private btnCerrar As New System.Windows.Forms.PictureBox
    Private btnMinimizar As New System.Windows.Forms.PictureBox
    Private btnMaximizar2 As New System.Windows.Forms.PictureBox
    Private PanBtn As New System.Windows.Forms.Panel
    Private lblNombre As New System.Windows.Forms.Label
    Private PictureBox6 As New System.Windows.Forms.PictureBox
    Private Linea1 As New System.Windows.Forms.Label
    Private Linea2 As New System.Windows.Forms.Label
    Private Linea3 As New System.Windows.Forms.Label

    ''' <summary>
    ''' Hold the last colour names read from the two pickers; only ColorChanged assigns them, and
    ''' frmMensaje_Closing writes them back to the frmMensajeColor1 and frmMensajeColor2 entries.
    ''' </summary>
    Private color1 As String
    Private color2 As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows form designer.
        InitializeComponent()
        ' Skin has to run after InitializeComponent because it sizes and places its controls from
        ' Me.Size, which already holds the designer's size at this point.
        Skin()
    End Sub

    ''' <summary>
    ''' Builds the custom title bar, the three 2-pixel border strips and the two colour pickers in
    ''' code. Every position is worked out from the form's current size, so a form 300 wide and 150
    ''' high puts btnCerrar at x 280, Linea2 at x 298, Linea3 at y 148 and BottomRightColor at (287,
    ''' 137).
    ''' </summary>
    Public Sub Skin()
        ' Images come from the resources of the Madre type, not from this form's own resources, so
        ' each GetObject key used below must exist there.
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Madre))

        Me.PanBtn.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImagenEncabezado
        '
        Me.ImagenEncabezado.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ImagenEncabezado.Cursor = System.Windows.Forms.Cursors.Default
        Me.ImagenEncabezado.Image = CType(resources.GetObject("ImagenEncabezado.Image"), System.Drawing.Image)
        Me.ImagenEncabezado.Location = New System.Drawing.Point(0, 0)
        Me.ImagenEncabezado.Name = "ImagenEncabezado"
        ' The header spans the full width once here and then follows later width changes through
        ' its Top, Left and Right anchors.
        Me.ImagenEncabezado.Size = New System.Drawing.Size(Me.Size.Width, 19)
        Me.ImagenEncabezado.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.ImagenEncabezado.TabIndex = 5
        Me.ImagenEncabezado.TabStop = False
        '
        'btnMaximizar1
        '
        Me.btnMaximizar1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.btnMaximizar1.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnMaximizar1.Image = CType(resources.GetObject("btnMaximizar1.Image"), System.Drawing.Image)
        Me.btnMaximizar1.Location = New System.Drawing.Point(18, 0)
        Me.btnMaximizar1.Name = "btnMaximizar1"
        Me.btnMaximizar1.Size = New System.Drawing.Size(19, 19)
        Me.btnMaximizar1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.btnMaximizar1.TabIndex = 13
        Me.btnMaximizar1.TabStop = False
        '
        'btnCerrar
        '
        Me.btnCerrar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.btnCerrar.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnCerrar.Image = CType(resources.GetObject("btnCerrar.Image"), System.Drawing.Image)
        Me.btnCerrar.Location = New System.Drawing.Point(Me.Size.Width - 20, 0)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(20, 19)
        Me.btnCerrar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.btnCerrar.TabIndex = 12
        Me.btnCerrar.TabStop = False
        '
        'btnMinimizar
        '
        Me.btnMinimizar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.btnMinimizar.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.btnMinimizar.Image = CType(resources.GetObject("btnMinimizar.Image"), System.Drawing.Image)
        Me.btnMinimizar.Location = New System.Drawing.Point(0, 0)
        Me.btnMinimizar.Name = "btnMinimizar"
        Me.btnMinimizar.Size = New System.Drawing.Size(19, 19)
        Me.btnMinimizar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.btnMinimizar.TabIndex = 10
        Me.btnMinimizar.TabStop = False
        '
        'btnMaximizar2
        '
        Me.btnMaximizar2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.btnMaximizar2.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnMaximizar2.Image = CType(resources.GetObject("btnMaximizar2.Image"), System.Drawing.Image)
        Me.btnMaximizar2.Location = New System.Drawing.Point(18, 0)
        Me.btnMaximizar2.Name = "btnMaximizar2"
        Me.btnMaximizar2.Size = New System.Drawing.Size(19, 19)
        Me.btnMaximizar2.TabIndex = 9
        Me.btnMaximizar2.TabStop = False
        Me.btnMaximizar2.Visible = False
        '
        'PanBtn
        '
        Me.PanBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.PanBtn.Location = New System.Drawing.Point(Me.Size.Width - 19, 0)
        Me.PanBtn.Name = "PanBtn"
        Me.PanBtn.Size = New System.Drawing.Size(19, 19)
        Me.PanBtn.TabIndex = 14
        '
        'lblNombre
        '
        Me.lblNombre.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNombre.ForeColor = System.Drawing.Color.White
        Me.lblNombre.Image = CType(resources.GetObject("lblNombre.Image"), System.Drawing.Image)
        Me.lblNombre.Location = New System.Drawing.Point(20, 1)
        Me.lblNombre.Name = "lblNombre"
        Me.lblNombre.Size = New System.Drawing.Size(180, 16)
        Me.lblNombre.TabIndex = 16
        Me.lblNombre.Text = "ElriVo"
        '
        'PictureBox6
        '
        Me.PictureBox6.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox6.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox6.Image = CType(resources.GetObject("PictureBox6.Image"), System.Drawing.Image)
        Me.PictureBox6.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(19, 19)
        Me.PictureBox6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox6.TabIndex = 15
        Me.PictureBox6.TabStop = False
        '
        'Linea1
        '
        Me.Linea1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        ' The three border strips use the same dark grey, 64 in each of red, green and blue, and
        ' stay on the left, right and bottom edges through their anchors.
        Me.Linea1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Linea1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Linea1.Location = New System.Drawing.Point(0, 0)
        Me.Linea1.Name = "Linea1"
        Me.Linea1.Size = New System.Drawing.Size(2, Me.Size.Height)
        Me.Linea1.TabIndex = 272
        '
        'Linea2
        '
        Me.Linea2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Linea2.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Linea2.Cursor = System.Windows.Forms.Cursors.SizeWE
        Me.Linea2.Location = New System.Drawing.Point(Me.Size.Width - 2, 0)
        Me.Linea2.Name = "Linea2"
        Me.Linea2.Size = New System.Drawing.Size(2, Me.Size.Height)
        Me.Linea2.TabIndex = 273
        '
        'Linea3
        '
        Me.Linea3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Linea3.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Linea3.Cursor = System.Windows.Forms.Cursors.SizeNS
        Me.Linea3.Location = New System.Drawing.Point(0, Me.Size.Height - 2)
        Me.Linea3.Name = "Linea3"
        Me.Linea3.Size = New System.Drawing.Size(Me.Size.Width, 2)
        Me.Linea3.TabIndex = 274
        '
        'TopLeftColor
        '
        Me.TopLeftColor.Color = System.Drawing.Color.SteelBlue
        Me.TopLeftColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.TopLeftColor.ForeColor = System.Drawing.Color.Cyan
        Me.TopLeftColor.Location = New System.Drawing.Point(0, 19)
        Me.TopLeftColor.Name = "TopLeftColor"
        Me.TopLeftColor.Size = New System.Drawing.Size(12, 12)
        Me.TopLeftColor.TabIndex = 277
        Me.TopLeftColor.Text = "ColorPicker1"
        Me.TopLeftColor.TextDisplayed = False
        '
        'BottomRightColor
        '
        Me.BottomRightColor.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BottomRightColor.Color = System.Drawing.Color.PapayaWhip
        Me.BottomRightColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BottomRightColor.Location = New System.Drawing.Point(Me.Size.Width - 13, Me.Size.Height - 13)
        Me.BottomRightColor.Name = "BottomRightColor"
        Me.BottomRightColor.Size = New System.Drawing.Size(12, 12)
        Me.BottomRightColor.TabIndex = 278
        Me.BottomRightColor.Text = "ColorPicker1"
        Me.BottomRightColor.TextDisplayed = False
        '
        'frmMensaje
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(Me.Size.Width, Me.Size.Height)
        ' The order of these adds sets the z-order, because a control added earlier sits in front
        ' of one added later. That keeps the border strips and pickers drawn above the header
        ' image and the close box.
        Me.Controls.Add(Me.Linea3)
        Me.Controls.Add(Me.Linea2)
        Me.Controls.Add(Me.Linea1)
        Me.Controls.Add(Me.TopLeftColor)
        Me.Controls.Add(Me.BottomRightColor)
        Me.Controls.Add(Me.lblNombre)
        Me.Controls.Add(Me.ImagenEncabezado)
        Me.Controls.Add(Me.btnCerrar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Text = "Buscar Cuentas"
        ' ResumeLayout(False) ends the suspension without forcing an immediate layout pass.
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Paints the whole client area with a diagonal gradient running from TopLeftColor at the
    ''' top-left to BottomRightColor at the bottom-right. The base method is not called, so
    ''' BackColor itself never shows.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim brush As Drawing.Brush = Nothing
        Try
            ' LinearGradientBrush throws ArgumentException on an empty rectangle, for example when
            ' the window is minimised to zero client size. The Catch below swallows that, so
            ' nothing is painted in that case.
            brush = New Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(brush, Me.ClientRectangle)
        Catch
        Finally
            ' The brush holds a GDI+ handle and is created on every background paint, so it is
            ' released here whether or not painting succeeded.
            If Not brush Is Nothing Then brush.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' The gradient depends on the whole client rectangle, so these handlers repaint everything.
    ''' Otherwise only the newly exposed strip would be redrawn and it would not match the old
    ''' gradient.
    ''' </summary>
    Private Sub BuscarCuenta_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.BackColorChanged
        Me.Refresh()
    End Sub

    Private Sub BuscarCuenta_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Picking a new colour in either picker repaints the gradient at once and records both names
    ''' for saving on close.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
        Me.Refresh()
        ' Color.Name gives "SteelBlue" for a named colour, which ColorDesdeNombre reads back in
        ' Configuraciones.
        Me.color1 = Me.TopLeftColor.Color.Name.ToString
        ' For a colour built from ARGB values rather than picked by name, Color.Name returns its
        ' hexadecimal ARGB digits instead of a word.
        Me.color2 = Me.BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Applies font sizes and text colours from Principal to the direct children of the control
    ''' passed in. It does not recurse, so controls nested inside a GroupBox or Panel keep their own
    ''' fonts.
    ''' </summary>
    Private Sub AsignarEventos(ByVal elControl As Control)
        Dim control As Control
        Dim f As New Funcion.Funcion
        ' The 0.25 is added to each configured size, so a Principal.TAMANO1 of 8 gives an
        ' 8.25-point font.
        Dim TAMANO1 As Single = CType(Principal.TAMANO1, Double) + 0.25
        Dim TAMANO2 As Single = CType(Principal.TAMANO2, Double) + 0.25
        Dim TAMANO3 As Single = CType(Principal.TAMANO3, Double) + 0.25
        Dim TAMANO4 As Single = CType(Principal.TAMANO4, Double) + 0.25

        For Each control In elControl.Controls
            ' Matching is on the exact runtime type name, so a subclass with a different name,
            ' such as a derived TextBox, is skipped. TxtConta is picked up only by its own name.
            If control.GetType.Name = "TextBox" Or control.GetType.Name = "RadioButton" Or control.GetType.Name = "TxtConta" Or control.GetType.Name = "ComboBox" Then
                control.Font = New Font("Microsoft Sans Serif", TAMANO1, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                ' CByte throws OverflowException if a channel value returned by f is outside 0 to
                ' 255.
                control.ForeColor = Color.FromArgb(CByte(f.ColorRed(Principal.CONCOLOR1)), CByte(f.ColorGreen(Principal.CONCOLOR1)), CByte(f.ColorBlue(Principal.CONCOLOR1)))
            End If
            If control.GetType.Name = "Label" Or control.GetType.Name = "GroupBox" Then
                control.Font = New Font("Microsoft Sans Serif", TAMANO2, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                control.ForeColor = Color.FromArgb(CByte(f.ColorRed(Principal.CONCOLOR2)), CByte(f.ColorGreen(Principal.CONCOLOR2)), CByte(f.ColorBlue(Principal.CONCOLOR2)))
            End If
            ' CheckBoxes share the TAMANO1 size with the text inputs but take their colour from
            ' CONCOLOR4.
            If control.GetType.Name = "CheckBox" Then
                control.Font = New Font("Microsoft Sans Serif", TAMANO1, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                control.ForeColor = Color.FromArgb(CByte(f.ColorRed(Principal.CONCOLOR4)), CByte(f.ColorGreen(Principal.CONCOLOR4)), CByte(f.ColorBlue(Principal.CONCOLOR4)))
            End If
            If control.GetType.Name = "Button" Then
                control.Font = New Font("Microsoft Sans Serif", TAMANO3, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                control.ForeColor = Color.FromArgb(CByte(f.ColorRed(Principal.CONCOLOR3)), CByte(f.ColorGreen(Principal.CONCOLOR3)), CByte(f.ColorBlue(Principal.CONCOLOR3)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' The order matters: fonts and colours are applied first and the saved settings are read last,
    ''' so the XML values replace the picker defaults set in Skin.
    ''' </summary>
    Private Sub frmMensaje_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Refresh()
        Me.AsignarEventos(Me)
        ' Clicking cmdSi closes the dialog and returns DialogResult.Yes to the ShowDialog caller.
        Me.cmdSi.DialogResult = DialogResult.Yes
        ' cmdNo returns DialogResult.Cancel rather than DialogResult.No, so a caller that wants
        ' the No answer must test for Cancel.
        Me.cmdNo.DialogResult = DialogResult.Cancel
        Me.Configuraciones()
    End Sub

    ''' <summary>
    ''' Reads the window state and both gradient colours from the add entries under
    ''' configuration/Usuario in ElriVo.xml, which sits in the folder of the executing assembly.
    ''' </summary>
    Public Sub Configuraciones()
        Dim asse As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        ' The path is built from the assembly location, not from the current working directory, so
        ' it stays the same whichever folder the program is started from.
        Dim archivoEe As New System.IO.FileInfo(System.IO.Path.GetDirectoryName(asse.Location) & "\ElriVo.xml")
        Dim xml As New System.Xml.XmlDocument
        Dim nodos As System.Xml.XmlNode
        ' With no resolver, Load does not fetch external DTDs or entities named in the file.
        xml.XmlResolver = Nothing
        ' A missing file makes Load throw FileNotFoundException, and malformed XML throws
        ' XmlException. Neither is caught here, so the failure reaches the Load handler.
        xml.Load(archivoEe.FullName)
        ' If the configuration or Usuario element is missing, Item returns Nothing and the loop
        ' throws NullReferenceException. Child nodes that are not add elements are skipped.
        For Each nodos In xml.Item("configuration").Item("Usuario")
            If nodos.Name = "add" Then
                ' An add element without a key attribute makes GetNamedItem return Nothing, which
                ' ends in NullReferenceException. When a key appears more than once, the last
                ' entry wins.
                If nodos.Attributes.GetNamedItem("key").Value = "frmMensajeEstado" Then
                    ' Only the exact string "1" maximises the window; "0", an empty value or any
                    ' other text restores Normal.
                    If nodos.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
#Region "Colores del Formulario"
                If nodos.Attributes.GetNamedItem("key").Value = "frmMensajeColor1" Then
                    ' ColorDesdeNombre does not throw on an unknown name; it returns a colour that
                    ' is not a known colour.
                    Me.TopLeftColor.Color = ColorDesdeNombre(nodos.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If nodos.Attributes.GetNamedItem("key").Value = "frmMensajeColor2" Then
                    Me.BottomRightColor.Color = ColorDesdeNombre(nodos.Attributes.GetNamedItem("value").Value.ToString)
                End If
#End Region
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the current window state and colours back into the same add entries and saves the
    ''' file. This runs on every close, including the close triggered by cmdSi or cmdNo.
    ''' </summary>
    Private Sub frmMensaje_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim asse As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim archivoEe As New System.IO.FileInfo(System.IO.Path.GetDirectoryName(asse.Location) & "\ElriVo.xml")
        Dim xml As New System.Xml.XmlDocument
        Dim nodos As System.Xml.XmlNode
        xml.XmlResolver = Nothing
        xml.Load(archivoEe.FullName)

        ' Only entries that already exist are updated; a key missing from the file is not added.
        ' The same null rules as in Configuraciones apply to missing elements or attributes.
        For Each nodos In xml.Item("configuration").Item("Usuario")
            If nodos.Name = "add" Then
                If nodos.Attributes.GetNamedItem("key").Value = "frmMensajeEstado" Then
                    ' Minimised counts as not maximised and is stored as "0", so the next open
                    ' restores Normal.
                    If Me.WindowState = FormWindowState.Maximized Then
                        nodos.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        nodos.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
#Region "Colores del Formulario"
                ' The stored name is exactly the string ColorChanged took from Color.Name, so
                ' ColorDesdeNombre receives the same text on the next load.
                If nodos.Attributes.GetNamedItem("key").Value = "frmMensajeColor1" Then
                    nodos.Attributes.GetNamedItem("value").Value = color1
                End If
                If nodos.Attributes.GetNamedItem("key").Value = "frmMensajeColor2" Then
                    nodos.Attributes.GetNamedItem("value").Value = color2
                End If
#End Region
            End If
        Next
        ' Save rewrites the whole file, so every other entry in it is written back as loaded.
        xml.Save(archivoEe.FullName)  ' Guardamos los cambios
    End Sub

    ''' <summary>
    ''' cmdNo and cmdSi have LostFocus handlers wired, but their bodies contain no statements.
    ''' </summary>
    Private Sub cmdNo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNo.LostFocus

    End Sub

    Private Sub cmdSi_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSi.LostFocus

    End Sub

End Class
