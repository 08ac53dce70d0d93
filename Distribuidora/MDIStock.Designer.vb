<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MDIStock
    Inherits System.Windows.Forms.Form

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents WinPopup1 As WinPopup.WinPopup
    Friend WithEvents mnuExportar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuExportarDatosBase As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEmpresaSucursal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuExportarTransaccionesGestion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuExportarTransaccionesMovil As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuArchivos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuActualizarSistemas As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuImportStock As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuImportVisit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuImportOrderInvoice As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuImportOrderItemInvoice As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuImportRegion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuClienteImportStore As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRegionUser As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRutas As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuStock As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVentas As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSistema As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUsuario As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVerificarModulos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSalir As System.Windows.Forms.ToolStripMenuItem

    Private Sub InitializeComponent()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.WinPopup1 = New WinPopup.WinPopup
        Me.mnuExportar = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuExportarDatosBase = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEmpresaSucursal = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuExportarTransaccionesGestion = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuExportarTransaccionesMovil = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuArchivos = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuActualizarSistemas = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuImportStock = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuImportVisit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuImportOrderInvoice = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuImportOrderItemInvoice = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuImportRegion = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuClienteImportStore = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRegionUser = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRutas = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuStock = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuVentas = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSistema = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuUsuario = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuVerificarModulos = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSalir = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuExportar, Me.mnuArchivos, Me.mnuSistema})
        Me.MenuStrip1.Name = "MenuStrip1"
        '
        'mnuExportar
        '
        Me.mnuExportar.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuExportarDatosBase, Me.mnuEmpresaSucursal, Me.mnuExportarTransaccionesGestion, Me.mnuExportarTransaccionesMovil})
        Me.mnuExportar.Text = "&Exportar"
        Me.mnuExportarDatosBase.Text = "Exportar Datos Base"
        Me.mnuEmpresaSucursal.Text = "Empresas - Sucursales"
        Me.mnuExportarTransaccionesGestion.Text = "Exportar Transacciones del Sistema de Gestión"
        Me.mnuExportarTransaccionesMovil.Text = "Exportar Transacciones del Back Office Moviles"
        '
        'mnuArchivos
        '
        Me.mnuArchivos.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuActualizarSistemas, Me.mnuImportStock, Me.mnuImportVisit, Me.mnuImportOrderInvoice, Me.mnuImportOrderItemInvoice, Me.mnuImportRegion, Me.mnuClienteImportStore, Me.mnuRegionUser, Me.mnuRutas, Me.mnuStock, Me.mnuVentas})
        Me.mnuArchivos.Text = "&Archivos"
        Me.mnuActualizarSistemas.Text = "Proceso de Importación de Datos"
        Me.mnuImportStock.Text = "Import Stock"
        Me.mnuImportVisit.Text = "Import Visit"
        Me.mnuImportOrderInvoice.Text = "Import Order Invoice"
        Me.mnuImportOrderItemInvoice.Text = "Import Order Item Invoice"
        Me.mnuImportRegion.Text = "Import Region User"
        Me.mnuClienteImportStore.Text = "Import Store"
        Me.mnuRegionUser.Text = "Region User"
        Me.mnuRutas.Text = "Import Route"
        Me.mnuStock.Text = "Existencia de Productos"
        Me.mnuVentas.Text = "Ventas"
        '
        'mnuSistema
        '
        Me.mnuSistema.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuUsuario, Me.mnuVerificarModulos, Me.mnuSalir})
        Me.mnuSistema.Text = "&Sistema"
        Me.mnuUsuario.Text = "Usuarios"
        Me.mnuVerificarModulos.Text = "Verificar Módulos"
        Me.mnuSalir.Text = "Salir"
        '
        'WinPopup1
        '
        Me.WinPopup1.BackColor = System.Drawing.SystemColors.Info
        Me.WinPopup1.Name = "WinPopup1"
        '
        'MDIStock
        '
        Me.ClientSize = New System.Drawing.Size(1000, 700)
        Me.Controls.Add(Me.WinPopup1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "MDIStock"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ElriVo"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
