''' <summary>The program's start: Main's unattended export, the login and the MDI main window.</summary>
Public Class ArranqueTests

    Private Sub Datos()
        Ayuda.Empresa("USUARIO", "PARAMETROS", "MODULOS", "SISTEMAS", "SUCURSAL")
        Ejecutar(False, "INSERT INTO SUCURSAL (CODSUCURSAL, CODEMPRESA, DESSUCURSAL, NUMSUCURSAL) VALUES (1, 1, 'CENTRAL', '1')")
        Ejecutar(False, "INSERT INTO USUARIO (CODUSUARIO, CODEMPRESA, DESUSUARIO, PASSUSUARIO, NIVELCUENTA) VALUES (7, 1, 'ANA', 'CLAVE', 2)")
        Ejecutar(False, "INSERT INTO PARAMETROS (CODEMPRESA, CUENTACOMPRA, CUENTATEMPORAL1, CUENTATEMPORAL2, CUENTATEMPORAL3, CUENTATEMPORAL4) VALUES (1, 11, 12, 13, 14, 15)")
        Ejecutar(False, "INSERT INTO SISTEMAS (CODSISTEMAS, CODEMPRESA, DESSISTEMAS, NUMSISTEMAS) VALUES (1, 1, 'DISTRIBUIDORA', '10')")
        Principal.Entrar = 0
    End Sub

    ''' <summary>Main exports, shows the login (a wrong password is refused) and opens the main window.</summary>
    <Fact> Public Sub Main_EntraConUsuarioYClave()
        Datos()
        Dim vistas As New List(Of String)
        Dim mensajesAcceso As New List(Of String)
        Dim reloj As New Timer With {.Interval = 100}
        AddHandler reloj.Tick, Sub()
                                   reloj.Stop()
                                   Try
                                       Dim acceso As Acceso = Application.OpenForms.OfType(Of Acceso)().FirstOrDefault(Function(f) f.Visible)
                                       If acceso IsNot Nothing AndAlso Not vistas.Contains("Acceso") Then
                                           vistas.Add("Acceso")
                                           acceso.cboUsuario.Text = "ANA"
                                           acceso.txtPassword.Text = "otra"
                                           acceso.cmdAceptar.PerformClick()
                                           mensajesAcceso.Add(Principal.Entrar & ":" & acceso.txtPassword.Text)
                                           acceso.txtPassword.Text = "CLAVE"
                                           acceso.cmdAceptar.PerformClick()
                                       ElseIf Principal.Entrar = 1 AndAlso Principal.MDI.Visible AndAlso Not vistas.Contains("MDIStock") Then
                                           vistas.Add("MDIStock")
                                           Principal.MDI.DialogResult = DialogResult.Cancel
                                       End If
                                   Finally
                                       reloj.Start()
                                   End Try
                               End Sub
        reloj.Start()
        Using m As New Mensajes
            Principal.Main()
            Assert.Contains("Usuario o contraseña incorrectos.", m.Textos)
        End Using
        reloj.Dispose()

        Assert.Equal({"Acceso", "MDIStock"}, vistas.ToArray)
        Assert.Equal({"0:"}, mensajesAcceso.ToArray)
        Assert.Equal(1L, Principal.Entrar)
        Assert.Equal(7L, Principal.UsuCodigo)
        Assert.Equal(2, Principal.UsuNivel)
        Assert.Equal("ANA", Principal.UsuDescripcion)
    End Sub

    ''' <summary>
    ''' The main window loads the company's accounts, opens every screen of its menu as an MDI
    ''' child without an error, and registers the modules of ElriVo.xml.
    ''' </summary>
    <Fact> Public Sub VentanaPrincipal_AbreCadaPantallaYVerificaModulos()
        Datos()
        Principal.UsuCodigo = 7
        Dim mdi As New MDIStock
        Principal.MDI = mdi
        Using m As New Mensajes
            mdi.Show()
            Assert.Equal("11", Principal.CUENTAMERCADERIA)
            Assert.Equal("15", Principal.CUENTAVENTA)
            Dim items = mdi.MenuStrip1.Items.Cast(Of ToolStripMenuItem).SelectMany(Function(x) x.DropDownItems.OfType(Of ToolStripMenuItem)).
                Where(Function(x) x IsNot mdi.mnuSalir AndAlso x IsNot mdi.mnuVerificarModulos).ToList()
            For Each item In items
                item.PerformClick()
                Application.DoEvents()
            Next
            Assert.Equal(16, items.Count)
            Assert.Equal(items.Count, mdi.MdiChildren.Length)
            Assert.Equal(1, mdi.MdiChildren.OfType(Of ExportarDatosBase).Single().Tag)
            Assert.Equal(1, mdi.MdiChildren.OfType(Of ExportarTransaccionesGestion).Single().Tag)
            For Each pantalla As Form In mdi.MdiChildren
                pantalla.Close()
            Next
            Ejecutar(False, "DELETE FROM MODULOS")
            mdi.mnuVerificarModulos.PerformClick()
        End Using
        Assert.Equal("Módulos verificados correctamente", mdi.WinPopup1.WinPopupMensaje)
        Assert.Equal(16, Tabla(False, "SELECT * FROM MODULOS WHERE CODEMPRESA = 1").Rows.Count)
        mdi.Close()
    End Sub

End Class
