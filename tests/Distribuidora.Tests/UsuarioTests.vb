''' <summary>
''' The Usuario screen, opened from the main window's menu and driven as a user does: new user,
''' Modificar with the current-password check, Eliminar after frmMensaje's Yes, navigation,
''' Buscar (BuscarCodigo), the rights per module and per system, and the show-password button.
''' </summary>
Public Class UsuarioTests

    ''' <summary>Company 1, no users but ADMIN (1234, level 1) and PEDRO (ABC, level 2); the login's globals.</summary>
    Private Sub Datos(Optional ByVal nivel As Integer = 1)
        Ayuda.Empresa("MODULOUSUARIO", "MODULOS", "SISTEMAS", "USUARIO")
        Principal.NumSistemas = 10
        Principal.UsuCodigo = 1
        Principal.UsuNivel = nivel
        ' PEDRO has code 2, so the user created in the first test gets code 3, and ADMIN, as code
        ' 1, is the record shown first when the screen opens.
        Ejecutar(False, "INSERT INTO USUARIO (CODUSUARIO, CODEMPRESA, DESUSUARIO, PASSUSUARIO, NIVELCUENTA) VALUES " & _
            "(1, 1, 'ADMIN', '1234', 1), (2, 1, 'PEDRO', 'ABC', 2)")
    End Sub

    Private Function Abrir() As Usuario
        ' Disposing the previous main window keeps one MDI per test. Otherwise Usuario children
        ' from an earlier test could remain, and Single below would fail.
        If Principal.MDI IsNot Nothing Then Principal.MDI.Dispose()
        Principal.MDI = New MDIStock
        Principal.MDI.Show()
        ' The screen is opened through the menu, as a user does, rather than constructed directly.
        ' Single throws if the click opened no Usuario child or more than one.
        Principal.MDI.mnuUsuario.PerformClick()
        Return Principal.MDI.MdiChildren.OfType(Of Usuario).Single
    End Function

    Private Shared Function Popup() As String
        ' Each test reads this right after an action, so the value compared is the message that
        ' action raised.
        Return Principal.MDI.WinPopup1.WinPopupMensaje
    End Function

    ''' <summary>DESUSUARIO, PASSUSUARIO, NIVELCUENTA of a user, or Nothing.</summary>
    Private Shared Function Fila(ByVal codigo As Integer) As String
        ' RTRIM drops trailing spaces, so the joined text compares exactly, for example
        ' "MARIA|CLAVE|3".
        Dim dt As DataTable = Tabla(False, "SELECT RTRIM(DESUSUARIO) AS D, RTRIM(PASSUSUARIO) AS P, NIVELCUENTA FROM USUARIO WHERE CODUSUARIO = @p0 AND CODEMPRESA = 1", codigo)
        If dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)(0) & "|" & dt.Rows(0)(1) & "|" & dt.Rows(0)(2)
    End Function

    ''' <summary>Types a password into a box and leaves it, as Tab does (its Validated runs).</summary>
    Private Shared Sub Escribir(ByVal caja As TextBox, ByVal texto As String, ByVal siguiente As Control)
        caja.Focus()
        caja.Text = texto
        ' The order matters. The text is set while the box has focus, and moving focus away is
        ' what makes its validation run.
        siguiente.Focus()
    End Sub

    <Fact>
    Public Sub Nuevo_Grabar_InsertaElUsuario_YRechazaContrasenasDistintas()
        Datos()
        Dim f As Usuario = Abrir()
        f.cmdNuevo.PerformClick()
        f.TextBox2.Text = "MARIA"
        Escribir(f.TextBox3, "CLAVE", f.TextBox4)
        ' The confirmation differs from the first entry, so the form warns and empties TextBox3,
        ' forcing both passwords to be typed again.
        Escribir(f.TextBox4, "CLAVO", f.comboNivel)
        Assert.Equal("La contraseña ingresada no es igual, vuelva a introducirla", Popup())
        Assert.Equal("", f.TextBox3.Text)
        Escribir(f.TextBox3, "CLAVE", f.TextBox4)
        Escribir(f.TextBox4, "CLAVE", f.comboNivel)
        ' The stored level is the index plus one: index 2 is saved as NIVELCUENTA 3.
        f.comboNivel.SelectedIndex = 2
        f.cmdGrabar.PerformClick()
        Assert.Equal("Registro guardado correctamente", Popup())
        Assert.Equal("MARIA|CLAVE|3", Fila(3))
        ' USUGRA takes the logged-in user's code, which Datos sets through Principal.UsuCodigo =
        ' 1.
        Assert.Equal("1", CStr(Tabla(False, "SELECT USUGRA FROM USUARIO WHERE CODUSUARIO = 3").Rows(0)(0)))
        Assert.Equal("3", f.TextBox1.Text)
        Assert.Equal("MARIA", f.TextBox2.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub Modificar_PideLaContrasenaActual_YGuardaLaClaveSoloCuandoSeCambia()
        Datos()
        Dim f As Usuario = Abrir()
        f.cmdUltimo.PerformClick()
        Assert.Equal("PEDRO", f.TextBox2.Text)
        ' Description and level only: the password stays.
        f.cmdModificar.PerformClick()
        ' Neither password box is touched, so PASSUSUARIO keeps ABC after the save.
        f.TextBox2.Text = "PEDRO P"
        f.comboNivel.SelectedIndex = 2
        f.cmdGrabar.PerformClick()
        Assert.Equal("Registro Modificado", Popup())
        Assert.Equal("PEDRO P|ABC|3", Fila(2))
        ' A wrong current password is refused; the right one lets the new one in.
        f.cmdModificar.PerformClick()
        ' Entering the first password box in Modificar mode prompts for the record's current
        ' password before a new one is accepted.
        f.TextBox3.Focus()
        Assert.Equal("Ingrese su contraseña actual, para luego poder modificarla", Popup())
        Escribir(f.TextBox3, "XYZ", f.TextBox4)
        Assert.Equal("La contraseña ingresada no es correcta", Popup())
        Escribir(f.TextBox3, "ABC", f.TextBox4)
        Assert.Equal("Ingrese ahora su nueva contraseña", Popup())
        ' After the correct current password, the same box takes the new password, which TextBox4
        ' must then match.
        Escribir(f.TextBox3, "NUEVA", f.TextBox4)
        Escribir(f.TextBox4, "NUEVA", f.comboNivel)
        f.cmdGrabar.PerformClick()
        Assert.Equal("Registro Modificado", Popup())
        Assert.Equal("PEDRO P|NUEVA|3", Fila(2))
        ' The next user's change asks for that user's current password again.
        f.cmdPrimero.PerformClick()
        Assert.Equal("ADMIN", f.TextBox2.Text)
        f.cmdModificar.PerformClick()
        f.TextBox3.Focus()
        ' NUEVA is PEDRO's password, not ADMIN's. The check uses the record on screen, not the one
        ' changed before.
        Escribir(f.TextBox3, "NUEVA", f.TextBox4)
        Assert.Equal("La contraseña ingresada no es correcta", Popup())
        ' Cancelling leaves ADMIN's row as it was, which Fila(1) confirms.
        f.cmdCancelar.PerformClick()
        Assert.Equal("ADMIN|1234|1", Fila(1))
        f.Close()
    End Sub

    <Fact>
    Public Sub Eliminar_ConElSiDeFrmMensaje_BorraElUsuario()
        Datos()
        Dim f As Usuario = Abrir()
        f.cmdUltimo.PerformClick()
        Dim textos As New List(Of String)
        ' The handler records the confirmation text and answers No, so the first Eliminar must
        ' leave PEDRO in place.
        Using New Ventana("frmMensaje", Sub(v)
                                             textos.Add(CType(v, frmMensaje).lblMensaje.Text)
                                             CType(v, frmMensaje).cmdNo.PerformClick()
                                         End Sub)
            f.cmdEliminar.PerformClick()
        End Using
        Assert.Equal("PEDRO|ABC|2", Fila(2))
        ' This handler answers Yes without recording anything, so textos ends with the single
        ' message from the No round.
        Using New Ventana("frmMensaje", Sub(v) CType(v, frmMensaje).cmdSi.PerformClick())
            f.cmdEliminar.PerformClick()
        End Using
        Assert.Equal({"Esta seguro de eliminar al Usuario PEDRO?"}, textos)
        Assert.Equal("Registro Eliminado", Popup())
        Assert.Null(Fila(2))
        Assert.Equal("ADMIN|1234|1", Fila(1))
        f.Close()
    End Sub

    <Fact>
    Public Sub Navegacion_YBuscar_MuestranElUsuario()
        Datos()
        ' A third user gives navigation three records, so Ultimo and Anterior land on different
        ' users.
        Ejecutar(False, "INSERT INTO USUARIO (CODUSUARIO, CODEMPRESA, DESUSUARIO, PASSUSUARIO, NIVELCUENTA) VALUES (3, 1, 'LUIS', 'xy', 3)")
        Dim f As Usuario = Abrir()
        Assert.Equal("ADMIN", f.TextBox2.Text)
        f.cmdSiguiente.PerformClick()
        Assert.Equal("PEDRO", f.TextBox2.Text)
        ' PEDRO's level 2 shows as index 1, consistent with index = level - 1.
        Assert.Equal(1, f.comboNivel.SelectedIndex)
        f.cmdUltimo.PerformClick()
        Assert.Equal("LUIS", f.TextBox2.Text)
        f.cmdAnterior.PerformClick()
        Assert.Equal("PEDRO", f.TextBox2.Text)
        f.cmdPrimero.PerformClick()
        Assert.Equal("ADMIN", f.TextBox2.Text)
        Using New Ventana("BuscarCodigo", Sub(v)
                                               Dim b As BuscarCodigo = CType(v, BuscarCodigo)
                                               ' The filter "LU" leaves LUIS as the first grid row,
                                               ' and accepting it loads code 3 into the screen.
                                               b.txtBuscar.Text = "LU"
                                               b.grilla.CurrentCell = b.grilla.Rows(0).Cells("DESCRIPCION")
                                               b.cmdAceptar.PerformClick()
                                           End Sub)
            f.cmdBuscarCodigo.PerformClick()
        End Using
        Assert.Equal("3", f.TextBox1.Text)
        Assert.Equal("LUIS", f.TextBox2.Text)
        Assert.Equal(2, f.comboNivel.SelectedIndex)
        f.Close()
    End Sub

    <Fact>
    Public Sub Derechos_PorModulo_YPorSistema()
        Datos()
        Dim f As Usuario = Abrir()
        ' The systems and modules of ElriVo.xml are registered on the first open.
        Assert.Equal("10|DISTRIBUIDORA", CStr(Tabla(False, "SELECT RTRIM(NUMSISTEMAS) + '|' + DESSISTEMAS FROM SISTEMAS").Rows(0)(0)))
        ' System 10 matches Principal.NumSistemas and has 16 modules, the count the Habilitar and
        ' Deshabilitar checks rely on.
        Assert.Equal(16, CInt(Tabla(False, "SELECT count(*) FROM MODULOS M INNER JOIN SISTEMAS S ON M.CODSISTEMAS = S.CODSISTEMAS WHERE S.NUMSISTEMAS = '10'").Rows(0)(0)))
        f.cmdUltimo.PerformClick()
        ' Label7.Tag holds the CODMODULO of the module on screen, which is the first value of the
        ' saved row.
        Dim modulo As Integer = f.Label7.Tag
        Assert.StartsWith("ExportarDatosBase", f.Label7.Text)
        ' As the asserted row shows, CheckBox1, CheckBox5 and CheckBox9 set SELECT, PRINT and
        ' ANULAR.
        f.CheckBox1.Checked = True
        f.CheckBox5.Checked = True
        f.CheckBox9.Checked = True
        f.cmdGrabar1.PerformClick()
        Assert.Equal("Regristro grabado con éxito", Popup())
        Dim sql As String = "SELECT CODMODULO, [SELECT], [INSERT], [UPDATE], [DELETE], [PRINT], VENCIDAS, LIMITECREDITO, [DESC], ANULAR FROM MODULOUSUARIO WHERE CODUSUARIO = 2 AND CODEMPRESA = 1 ORDER BY 1"
        ' The lambda queries again on each call, so later assertions see the table as it is then.
        ' ORDER BY 1 keeps the order by module.
        Dim filas = Function() Tabla(False, sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join(",", r.ItemArray)).ToArray()
        Assert.Equal({modulo & ",1,0,0,0,1,0,0,0,1"}, filas())
        ' A second save of the module changes its row.
        f.CheckBox9.Checked = False
        ' CheckBox2 is the INSERT flag. Saving the same module again updates its single row
        ' instead of adding one.
        f.CheckBox2.Checked = True
        f.cmdGrabar1.PerformClick()
        Assert.Equal("Modificaciones Establecidas con éxito", Popup())
        Assert.Equal({modulo & ",1,1,0,0,1,0,0,0,0"}, filas())
        ' Habilitar / Deshabilitar: every module of the system.
        f.cmdHabilitar.PerformClick()
        Assert.Equal(16, filas().Length)
        Assert.All(filas(), Sub(l) Assert.EndsWith(",1,1,1,1,1,1,1,1,1", l))
        f.cmdDeshabilitar.PerformClick()
        Assert.Equal(16, filas().Length)
        Assert.All(filas(), Sub(l) Assert.EndsWith(",0,0,0,0,0,0,0,0,0", l))
        ' Only PEDRO's rights were written, so no other user has rows.
        Assert.Equal(0, CInt(Tabla(False, "SELECT count(*) FROM MODULOUSUARIO WHERE CODUSUARIO <> 2").Rows(0)(0)))
        f.Close()
    End Sub

    <Theory>
    <InlineData(1, "ABC")>
    <InlineData(3, "")>
    Public Sub Contrasena_SeMuestraSoloAlNivel1(ByVal nivel As Integer, ByVal esperado As String)
        ' The level decides the show-password button: at level 1 PEDRO's ABC appears, while at
        ' level 3 the box stays empty.
        Datos(nivel)
        Dim f As Usuario = Abrir()
        f.cmdUltimo.PerformClick()
        f.cmdContrasena.PerformClick()
        Assert.Equal(esperado, f.TextBox3.Text)
        f.Close()
    End Sub

End Class
