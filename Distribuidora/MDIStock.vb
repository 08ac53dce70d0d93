''' <summary>
''' The main window: an MDI container whose menu opens each screen as a child (ExportarDatosBase
''' and ExportarTransaccionesGestion with Tag = 1, their interactive mode) and runs
''' Principal.VerificarModulos. WinPopup1 shows Principal.Mensaje's messages.
''' </summary>
Public Class MDIStock

    ''' <summary>
    ''' InitializeComponent must run first, because it creates the menu items whose Click events the
    ''' Handles clauses below are bound to.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub MDIStock_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs once as the main window loads, before the menu can open any child screen.
        CargarParametrosContables()
    End Sub

    ''' <summary>
    ''' Every menu entry that opens a screen goes through here with a new instance, so clicking the
    ''' same entry twice gives two separate copies. MdiParent is set before Show so the child
    ''' appears inside this window, not as its own top-level form.
    ''' </summary>
    Private Sub Abrir(ByVal pantalla As Form)
        pantalla.MdiParent = Me
        pantalla.Show()
    End Sub

    Private Sub mnuExportarDatosBase_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuExportarDatosBase.Click
        Dim pantalla As New ExportarDatosBase
        ' Tag is set before Abrir, so it is already in place when the child's Load handler runs on
        ' its first Show.
        pantalla.Tag = 1
        Abrir(pantalla)
    End Sub

    Private Sub mnuExportarTransaccionesGestion_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuExportarTransaccionesGestion.Click
        Dim pantalla As New ExportarTransaccionesGestion
        pantalla.Tag = 1
        Abrir(pantalla)
    End Sub

    Private Sub mnuEmpresaSucursal_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuEmpresaSucursal.Click
        Abrir(New EmpresaSucursal)
    End Sub

    Private Sub mnuExportarTransaccionesMovil_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuExportarTransaccionesMovil.Click
        Abrir(New ExportarTransaccionesMovil)
    End Sub

    Private Sub mnuActualizarSistemas_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuActualizarSistemas.Click
        Abrir(New ActualizarSistemas)
    End Sub

    Private Sub mnuImportStock_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuImportStock.Click
        Abrir(New ImportStock)
    End Sub

    Private Sub mnuImportVisit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuImportVisit.Click
        Abrir(New ImportVisit)
    End Sub

    Private Sub mnuImportOrderInvoice_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuImportOrderInvoice.Click
        Abrir(New ImportOrderInvoice)
    End Sub

    Private Sub mnuImportOrderItemInvoice_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuImportOrderItemInvoice.Click
        Abrir(New ImportOrderItemInvoice)
    End Sub

    Private Sub mnuImportRegion_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuImportRegion.Click
        ' ImportRegion reads its window state and colours from ElriVo.xml beside the executable on
        ' Load, so that file must exist for the screen to open.
        Abrir(New ImportRegion)
    End Sub

    Private Sub mnuClienteImportStore_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuClienteImportStore.Click
        Abrir(New ClienteImportStore)
    End Sub

    Private Sub mnuRegionUser_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRegionUser.Click
        Abrir(New RegionUser)
    End Sub

    Private Sub mnuRutas_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRutas.Click
        Abrir(New Rutas)
    End Sub

    Private Sub mnuStock_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuStock.Click
        Abrir(New Stock)
    End Sub

    Private Sub mnuVentas_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuVentas.Click
        Abrir(New Ventas)
    End Sub

    Private Sub mnuUsuario_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuUsuario.Click
        Abrir(New Usuario)
    End Sub

    Private Sub mnuVerificarModulos_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuVerificarModulos.Click
        ' Runs in place and opens no child window.
        VerificarModulos()
    End Sub

    Private Sub mnuSalir_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSalir.Click
        ' Closing the MDI parent also closes every open child, so each child's closing handler
        ' runs first; ImportRegion saves its settings there.
        Me.Close()
    End Sub

End Class
