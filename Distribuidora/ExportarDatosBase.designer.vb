<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExportarDatosBase
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.direccion = New System.Windows.Forms.FolderBrowserDialog
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnExportar = New System.Windows.Forms.Button
        Me.btnDesmarcar = New System.Windows.Forms.Button
        Me.btnMarcar = New System.Windows.Forms.Button
        Me.BottomRightColor = New LaMarvin.Windows.Forms.ColorPicker
        Me.TopLeftColor = New LaMarvin.Windows.Forms.ColorPicker
        Me.Tool1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.chxAgencia = New System.Windows.Forms.CheckBox
        Me.chxRegimen = New System.Windows.Forms.CheckBox
        Me.chxMarca = New System.Windows.Forms.CheckBox
        Me.chxLinea = New System.Windows.Forms.CheckBox
        Me.chxUMedida = New System.Windows.Forms.CheckBox
        Me.chxZona = New System.Windows.Forms.CheckBox
        Me.btnSalir = New System.Windows.Forms.Button
        Me.chxTipo = New System.Windows.Forms.CheckBox
        Me.chxDivision = New System.Windows.Forms.CheckBox
        Me.chxMoneda = New System.Windows.Forms.CheckBox
        Me.chxListaPrecio = New System.Windows.Forms.CheckBox
        Me.chxVendedor = New System.Windows.Forms.CheckBox
        Me.chxRamo = New System.Windows.Forms.CheckBox
        Me.chxCanal = New System.Windows.Forms.CheckBox
        Me.chxProveedor = New System.Windows.Forms.CheckBox
        Me.chxCuenta = New System.Windows.Forms.CheckBox
        Me.chxArticulo = New System.Windows.Forms.CheckBox
        Me.chxClasificacion = New System.Windows.Forms.CheckBox
        Me.chxMotivo = New System.Windows.Forms.CheckBox
        Me.btnCodigo = New System.Windows.Forms.Button
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.Label3 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.CheckBox3 = New System.Windows.Forms.CheckBox
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.Font = New System.Drawing.Font("Courier New", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 27)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(628, 24)
        Me.Label2.TabIndex = 136
        Me.Label2.Text = "Label2"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.Font = New System.Drawing.Font("Courier New", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 1)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(628, 24)
        Me.Label1.TabIndex = 135
        Me.Label1.Text = "Label1"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnExportar
        '
        Me.btnExportar.BackColor = System.Drawing.Color.Transparent
        Me.btnExportar.Location = New System.Drawing.Point(134, 363)
        Me.btnExportar.Name = "btnExportar"
        Me.btnExportar.Size = New System.Drawing.Size(364, 47)
        Me.btnExportar.TabIndex = 134
        Me.btnExportar.Text = "Exportar Datos"
        Me.btnExportar.UseVisualStyleBackColor = False
        '
        'btnDesmarcar
        '
        Me.btnDesmarcar.BackColor = System.Drawing.Color.Transparent
        Me.btnDesmarcar.Location = New System.Drawing.Point(525, 111)
        Me.btnDesmarcar.Name = "btnDesmarcar"
        Me.btnDesmarcar.Size = New System.Drawing.Size(102, 23)
        Me.btnDesmarcar.TabIndex = 133
        Me.btnDesmarcar.Text = "Desmarcar Todo"
        Me.btnDesmarcar.UseVisualStyleBackColor = False
        '
        'btnMarcar
        '
        Me.btnMarcar.BackColor = System.Drawing.Color.Transparent
        Me.btnMarcar.Location = New System.Drawing.Point(525, 78)
        Me.btnMarcar.Name = "btnMarcar"
        Me.btnMarcar.Size = New System.Drawing.Size(102, 23)
        Me.btnMarcar.TabIndex = 132
        Me.btnMarcar.Text = "Marcar Todo"
        Me.btnMarcar.UseVisualStyleBackColor = False
        '
        'BottomRightColor
        '
        Me.BottomRightColor.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BottomRightColor.Color = System.Drawing.Color.LightCoral
        Me.BottomRightColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BottomRightColor.ForeColor = System.Drawing.Color.Cyan
        Me.BottomRightColor.Location = New System.Drawing.Point(629, 424)
        Me.BottomRightColor.Name = "BottomRightColor"
        Me.BottomRightColor.Size = New System.Drawing.Size(12, 12)
        Me.BottomRightColor.TabIndex = 120
        Me.BottomRightColor.Text = "ColorPicker1"
        Me.BottomRightColor.TextDisplayed = False
        '
        'TopLeftColor
        '
        Me.TopLeftColor.Color = System.Drawing.Color.Moccasin
        Me.TopLeftColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.TopLeftColor.ForeColor = System.Drawing.Color.Cyan
        Me.TopLeftColor.Location = New System.Drawing.Point(0, 1)
        Me.TopLeftColor.Name = "TopLeftColor"
        Me.TopLeftColor.Size = New System.Drawing.Size(12, 12)
        Me.TopLeftColor.TabIndex = 121
        Me.TopLeftColor.Text = "ColorPicker1"
        Me.TopLeftColor.TextDisplayed = False
        '
        'chxAgencia
        '
        Me.chxAgencia.AutoSize = True
        Me.chxAgencia.BackColor = System.Drawing.Color.Transparent
        Me.chxAgencia.Location = New System.Drawing.Point(12, 78)
        Me.chxAgencia.Name = "chxAgencia"
        Me.chxAgencia.Size = New System.Drawing.Size(82, 17)
        Me.chxAgencia.TabIndex = 141
        Me.chxAgencia.Text = "chxAgencia"
        Me.chxAgencia.UseVisualStyleBackColor = False
        '
        'chxRegimen
        '
        Me.chxRegimen.AutoSize = True
        Me.chxRegimen.BackColor = System.Drawing.Color.Transparent
        Me.chxRegimen.Location = New System.Drawing.Point(12, 258)
        Me.chxRegimen.Name = "chxRegimen"
        Me.chxRegimen.Size = New System.Drawing.Size(85, 17)
        Me.chxRegimen.TabIndex = 142
        Me.chxRegimen.Text = "chxRegimen"
        Me.chxRegimen.UseVisualStyleBackColor = False
        '
        'chxMarca
        '
        Me.chxMarca.AutoSize = True
        Me.chxMarca.BackColor = System.Drawing.Color.Transparent
        Me.chxMarca.Location = New System.Drawing.Point(192, 108)
        Me.chxMarca.Name = "chxMarca"
        Me.chxMarca.Size = New System.Drawing.Size(73, 17)
        Me.chxMarca.TabIndex = 143
        Me.chxMarca.Text = "chxMarca"
        Me.chxMarca.UseVisualStyleBackColor = False
        '
        'chxLinea
        '
        Me.chxLinea.AutoSize = True
        Me.chxLinea.BackColor = System.Drawing.Color.Transparent
        Me.chxLinea.Location = New System.Drawing.Point(192, 258)
        Me.chxLinea.Name = "chxLinea"
        Me.chxLinea.Size = New System.Drawing.Size(69, 17)
        Me.chxLinea.TabIndex = 144
        Me.chxLinea.Text = "chxLinea"
        Me.chxLinea.UseVisualStyleBackColor = False
        '
        'chxUMedida
        '
        Me.chxUMedida.AutoSize = True
        Me.chxUMedida.BackColor = System.Drawing.Color.Transparent
        Me.chxUMedida.Location = New System.Drawing.Point(192, 138)
        Me.chxUMedida.Name = "chxUMedida"
        Me.chxUMedida.Size = New System.Drawing.Size(86, 17)
        Me.chxUMedida.TabIndex = 145
        Me.chxUMedida.Text = "chxUMedida"
        Me.chxUMedida.UseVisualStyleBackColor = False
        '
        'chxZona
        '
        Me.chxZona.AutoSize = True
        Me.chxZona.BackColor = System.Drawing.Color.Transparent
        Me.chxZona.Location = New System.Drawing.Point(372, 108)
        Me.chxZona.Name = "chxZona"
        Me.chxZona.Size = New System.Drawing.Size(68, 17)
        Me.chxZona.TabIndex = 146
        Me.chxZona.Text = "chxZona"
        Me.chxZona.UseVisualStyleBackColor = False
        '
        'btnSalir
        '
        Me.btnSalir.BackColor = System.Drawing.Color.Transparent
        Me.btnSalir.Location = New System.Drawing.Point(525, 143)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(102, 23)
        Me.btnSalir.TabIndex = 147
        Me.btnSalir.Text = "Salir"
        Me.btnSalir.UseVisualStyleBackColor = False
        '
        'chxTipo
        '
        Me.chxTipo.AutoSize = True
        Me.chxTipo.BackColor = System.Drawing.Color.Transparent
        Me.chxTipo.Location = New System.Drawing.Point(372, 138)
        Me.chxTipo.Name = "chxTipo"
        Me.chxTipo.Size = New System.Drawing.Size(64, 17)
        Me.chxTipo.TabIndex = 150
        Me.chxTipo.Text = "chxTipo"
        Me.chxTipo.UseVisualStyleBackColor = False
        '
        'chxDivision
        '
        Me.chxDivision.AutoSize = True
        Me.chxDivision.BackColor = System.Drawing.Color.Transparent
        Me.chxDivision.Location = New System.Drawing.Point(192, 78)
        Me.chxDivision.Name = "chxDivision"
        Me.chxDivision.Size = New System.Drawing.Size(80, 17)
        Me.chxDivision.TabIndex = 149
        Me.chxDivision.Text = "chxDivision"
        Me.chxDivision.UseVisualStyleBackColor = False
        '
        'chxMoneda
        '
        Me.chxMoneda.AutoSize = True
        Me.chxMoneda.BackColor = System.Drawing.Color.Transparent
        Me.chxMoneda.Location = New System.Drawing.Point(12, 228)
        Me.chxMoneda.Name = "chxMoneda"
        Me.chxMoneda.Size = New System.Drawing.Size(82, 17)
        Me.chxMoneda.TabIndex = 148
        Me.chxMoneda.Text = "chxMoneda"
        Me.chxMoneda.UseVisualStyleBackColor = False
        '
        'chxListaPrecio
        '
        Me.chxListaPrecio.AutoSize = True
        Me.chxListaPrecio.BackColor = System.Drawing.Color.Transparent
        Me.chxListaPrecio.Location = New System.Drawing.Point(192, 198)
        Me.chxListaPrecio.Name = "chxListaPrecio"
        Me.chxListaPrecio.Size = New System.Drawing.Size(95, 17)
        Me.chxListaPrecio.TabIndex = 153
        Me.chxListaPrecio.Text = "chxListaPrecio"
        Me.chxListaPrecio.UseVisualStyleBackColor = False
        '
        'chxVendedor
        '
        Me.chxVendedor.AutoSize = True
        Me.chxVendedor.BackColor = System.Drawing.Color.Transparent
        Me.chxVendedor.Location = New System.Drawing.Point(12, 138)
        Me.chxVendedor.Name = "chxVendedor"
        Me.chxVendedor.Size = New System.Drawing.Size(89, 17)
        Me.chxVendedor.TabIndex = 152
        Me.chxVendedor.Text = "chxVendedor"
        Me.chxVendedor.UseVisualStyleBackColor = False
        '
        'chxRamo
        '
        Me.chxRamo.AutoSize = True
        Me.chxRamo.BackColor = System.Drawing.Color.Transparent
        Me.chxRamo.Location = New System.Drawing.Point(192, 228)
        Me.chxRamo.Name = "chxRamo"
        Me.chxRamo.Size = New System.Drawing.Size(71, 17)
        Me.chxRamo.TabIndex = 151
        Me.chxRamo.Text = "chxRamo"
        Me.chxRamo.UseVisualStyleBackColor = False
        '
        'chxCanal
        '
        Me.chxCanal.AutoSize = True
        Me.chxCanal.BackColor = System.Drawing.Color.Transparent
        Me.chxCanal.Location = New System.Drawing.Point(372, 78)
        Me.chxCanal.Name = "chxCanal"
        Me.chxCanal.Size = New System.Drawing.Size(70, 17)
        Me.chxCanal.TabIndex = 154
        Me.chxCanal.Text = "chxCanal"
        Me.chxCanal.UseVisualStyleBackColor = False
        '
        'chxProveedor
        '
        Me.chxProveedor.AutoSize = True
        Me.chxProveedor.BackColor = System.Drawing.Color.Transparent
        Me.chxProveedor.Location = New System.Drawing.Point(12, 108)
        Me.chxProveedor.Name = "chxProveedor"
        Me.chxProveedor.Size = New System.Drawing.Size(92, 17)
        Me.chxProveedor.TabIndex = 155
        Me.chxProveedor.Text = "chxProveedor"
        Me.chxProveedor.UseVisualStyleBackColor = False
        '
        'chxCuenta
        '
        Me.chxCuenta.AutoSize = True
        Me.chxCuenta.BackColor = System.Drawing.Color.Transparent
        Me.chxCuenta.Location = New System.Drawing.Point(12, 168)
        Me.chxCuenta.Name = "chxCuenta"
        Me.chxCuenta.Size = New System.Drawing.Size(77, 17)
        Me.chxCuenta.TabIndex = 156
        Me.chxCuenta.Text = "chxCuenta"
        Me.chxCuenta.UseVisualStyleBackColor = False
        '
        'chxArticulo
        '
        Me.chxArticulo.AutoSize = True
        Me.chxArticulo.BackColor = System.Drawing.Color.Transparent
        Me.chxArticulo.Location = New System.Drawing.Point(12, 198)
        Me.chxArticulo.Name = "chxArticulo"
        Me.chxArticulo.Size = New System.Drawing.Size(78, 17)
        Me.chxArticulo.TabIndex = 157
        Me.chxArticulo.Text = "chxArticulo"
        Me.chxArticulo.UseVisualStyleBackColor = False
        '
        'chxClasificacion
        '
        Me.chxClasificacion.AutoSize = True
        Me.chxClasificacion.BackColor = System.Drawing.Color.Transparent
        Me.chxClasificacion.Location = New System.Drawing.Point(192, 168)
        Me.chxClasificacion.Name = "chxClasificacion"
        Me.chxClasificacion.Size = New System.Drawing.Size(102, 17)
        Me.chxClasificacion.TabIndex = 159
        Me.chxClasificacion.Text = "chxClasificacion"
        Me.chxClasificacion.UseVisualStyleBackColor = False
        '
        'chxMotivo
        '
        Me.chxMotivo.AutoSize = True
        Me.chxMotivo.BackColor = System.Drawing.Color.Transparent
        Me.chxMotivo.Location = New System.Drawing.Point(372, 168)
        Me.chxMotivo.Name = "chxMotivo"
        Me.chxMotivo.Size = New System.Drawing.Size(75, 17)
        Me.chxMotivo.TabIndex = 161
        Me.chxMotivo.Text = "chxMotivo"
        Me.chxMotivo.UseVisualStyleBackColor = False
        '
        'btnCodigo
        '
        Me.btnCodigo.BackColor = System.Drawing.Color.Transparent
        Me.btnCodigo.Location = New System.Drawing.Point(525, 173)
        Me.btnCodigo.Name = "btnCodigo"
        Me.btnCodigo.Size = New System.Drawing.Size(102, 23)
        Me.btnCodigo.TabIndex = 162
        Me.btnCodigo.Text = "Código Empresa"
        Me.btnCodigo.UseVisualStyleBackColor = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(134, 322)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(364, 23)
        Me.ProgressBar1.TabIndex = 163
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.Font = New System.Drawing.Font("Courier New", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 322)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(116, 24)
        Me.Label3.TabIndex = 164
        Me.Label3.Text = "PROCESANDO..."
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Controls.Add(Me.CheckBox3)
        Me.Panel1.Controls.Add(Me.CheckBox2)
        Me.Panel1.Controls.Add(Me.CheckBox1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(640, 436)
        Me.Panel1.TabIndex = 165
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Checked = True
        Me.CheckBox3.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox3.Location = New System.Drawing.Point(220, 184)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(59, 17)
        Me.CheckBox3.TabIndex = 2
        Me.CheckBox3.Text = "Ventas"
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Checked = True
        Me.CheckBox2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox2.Location = New System.Drawing.Point(220, 143)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(63, 17)
        Me.CheckBox2.TabIndex = 1
        Me.CheckBox2.Text = "Clientes"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Checked = True
        Me.CheckBox1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox1.Location = New System.Drawing.Point(220, 102)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(74, 17)
        Me.CheckBox1.TabIndex = 0
        Me.CheckBox1.Text = "Productos"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'ExportarDatosBase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(640, 436)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TopLeftColor)
        Me.Controls.Add(Me.BottomRightColor)
        Me.Controls.Add(Me.btnCodigo)
        Me.Controls.Add(Me.btnSalir)
        Me.Controls.Add(Me.btnDesmarcar)
        Me.Controls.Add(Me.btnMarcar)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.btnExportar)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.chxMotivo)
        Me.Controls.Add(Me.chxClasificacion)
        Me.Controls.Add(Me.chxArticulo)
        Me.Controls.Add(Me.chxCuenta)
        Me.Controls.Add(Me.chxProveedor)
        Me.Controls.Add(Me.chxCanal)
        Me.Controls.Add(Me.chxListaPrecio)
        Me.Controls.Add(Me.chxVendedor)
        Me.Controls.Add(Me.chxRamo)
        Me.Controls.Add(Me.chxTipo)
        Me.Controls.Add(Me.chxDivision)
        Me.Controls.Add(Me.chxMoneda)
        Me.Controls.Add(Me.chxZona)
        Me.Controls.Add(Me.chxUMedida)
        Me.Controls.Add(Me.chxLinea)
        Me.Controls.Add(Me.chxMarca)
        Me.Controls.Add(Me.chxRegimen)
        Me.Controls.Add(Me.chxAgencia)
        Me.Controls.Add(Me.Label2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "ExportarDatosBase"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Exportar Datos Base"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents direccion As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnExportar As System.Windows.Forms.Button
    Friend WithEvents btnDesmarcar As System.Windows.Forms.Button
    Friend WithEvents btnMarcar As System.Windows.Forms.Button
    Friend WithEvents BottomRightColor As LaMarvin.Windows.Forms.ColorPicker
    Friend WithEvents TopLeftColor As LaMarvin.Windows.Forms.ColorPicker
    Friend WithEvents Tool1 As System.Windows.Forms.ToolTip
    Friend WithEvents chxAgencia As System.Windows.Forms.CheckBox
    Friend WithEvents chxRegimen As System.Windows.Forms.CheckBox
    Friend WithEvents chxMarca As System.Windows.Forms.CheckBox
    Friend WithEvents chxLinea As System.Windows.Forms.CheckBox
    Friend WithEvents chxUMedida As System.Windows.Forms.CheckBox
    Friend WithEvents chxZona As System.Windows.Forms.CheckBox
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents chxTipo As System.Windows.Forms.CheckBox
    Friend WithEvents chxDivision As System.Windows.Forms.CheckBox
    Friend WithEvents chxMoneda As System.Windows.Forms.CheckBox
    Friend WithEvents chxListaPrecio As System.Windows.Forms.CheckBox
    Friend WithEvents chxVendedor As System.Windows.Forms.CheckBox
    Friend WithEvents chxRamo As System.Windows.Forms.CheckBox
    Friend WithEvents chxCanal As System.Windows.Forms.CheckBox
    Friend WithEvents chxProveedor As System.Windows.Forms.CheckBox
    Friend WithEvents chxCuenta As System.Windows.Forms.CheckBox
    Friend WithEvents chxArticulo As System.Windows.Forms.CheckBox
    Friend WithEvents chxClasificacion As System.Windows.Forms.CheckBox
    Friend WithEvents chxMotivo As System.Windows.Forms.CheckBox
    Friend WithEvents btnCodigo As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
End Class
