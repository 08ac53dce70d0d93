''' <summary>
''' ActualizarSistemas ("Proceso de Importación de Datos"), opened from the main window's menu: the
''' folder from the check boxes' context menu, reports ticked, Procesar; the files written and their
''' FTP upload (the local FTP server .ci/run and start.sh start for ftp.example).
''' </summary>
Public Class ActualizarSistemasTests

    Private Const Ftp As String = "/tmp/elrivo-ftp/web/archivos/EJEMPLO"
    Private ReadOnly T As String = vbTab

    ''' <summary>A new main window and the screen its menu opens (its Load asks for a report: closed).</summary>
    Private Function Abrir() As ActualizarSistemas
        If Principal.MDI IsNot Nothing Then Principal.MDI.Dispose()
        Principal.MDI = New MDIStock
        Principal.MDI.Show()
        Using m As New Mensajes
            Principal.MDI.mnuActualizarSistemas.PerformClick()
        End Using
        Return Principal.MDI.MdiChildren.OfType(Of ActualizarSistemas).Single
    End Function

    ''' <summary>"Establecer Ubicación" from the context menu, the folder dialog answered OK on carpeta.</summary>
    Private Sub Ubicacion(ByVal f As ActualizarSistemas, ByVal carpeta As String)
        f.FolderBrowser.SelectedPath = carpeta
        Using New Ventana("DialogForm", Sub(v) v.DialogResult = DialogResult.OK)
            f.MenuItem2.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub Procesar_RouteYVisit_EscribeLosArchivosYLosSube()
        Ayuda.Empresa("VENTAS", "CLIENTES", "VENDEDOR", "RUTAS")
        Dim ayer As Date = Today.AddDays(-1)
        Ejecutar(False, "INSERT INTO RUTAS (CODRUTA, CODEMPRESA, NUMRUTA, DESRUTA, ESTADO) VALUES (1, 1, '01', 'CENTRO', 1), (2, 1, '02', 'NORTE', 0)")
        Ejecutar(False, "INSERT INTO VENDEDOR (CODVENDEDOR, CODEMPRESA, NUMVENDEDOR, DESVENDEDOR, ESTADO) VALUES (1, 1, '005', 'JUAN', 1), (2, 1, '12', 'ANA', 1)")
        Ejecutar(False, "INSERT INTO CLIENTES (CODCLIENTE, CODEMPRESA, NUMCLIENTE, APELLIDO, CLIENTEACTIVO) VALUES " & _
            "(1, 1, '7', 'SOL', 1), (2, 1, '23', 'LUNA', 1), (3, 1, '31', 'MAR', 0)")
        ' Only yesterday's sales of active clients are visits (Fecha1 = Fecha2 = yesterday by default).
        Ejecutar(False, "INSERT INTO VENTAS (CODVENTA, CODEMPRESA, CODCLIENTE, CODVENDEDOR, FECHAVENTA) VALUES " & _
            "(1, 1, 1, 1, @p0), (2, 1, 2, 2, @p0), (3, 1, 2, 1, @p1), (4, 1, 3, 1, @p0)", ayer, ayer.AddDays(-3))
        Dim xml As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ActualizarSistemas).Assembly.Location), "ElriVo.xml")
        Dim config As String = IO.File.ReadAllText(xml)
        Dim carpeta As String = IO.Path.Combine(IO.Path.GetTempPath, "actualizar-" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(carpeta)
        Try
            Dim f As ActualizarSistemas = Abrir()
            Ubicacion(f, carpeta)
            Assert.Equal(carpeta, f.Label7.Text)
            Assert.Contains("value=""" & carpeta & """", IO.File.ReadAllText(xml))
            f.CheckBox7.Checked = True
            f.CheckBox6.Checked = True
            Using m As New Mensajes
                f.cmdProcesar.PerformClick()
                Assert.Empty(m.Textos)
            End Using
            Assert.Equal("Archivo enviado con éxito", Principal.MDI.WinPopup1.WinPopupMensaje)
            Dim d As String = ayer.Year & ayer.Month & ayer.Day
            Dim dia As String = ayer.Year & "-" & ayer.Month & "-" & ayer.Day
            Dim esperados As New Dictionary(Of String, String()) From {
                {"ImportRoute_", {"01" & T & "CENTRO" & T & "ACT", "02" & T & "NORTE" & T & "DEACT"}},
                {"ImportVisit_", {"00120023" & d & T & "12" & T & "23" & T & "12" & T & dia & T & "FINAL",
                                  "00050007" & d & T & "005" & T & "7" & T & "005" & T & dia & T & "FINAL"}}}
            Dim archivos() As String = IO.Directory.GetFiles(carpeta)
            Assert.Equal(2, archivos.Length)
            For Each archivo As String In archivos
                Dim nombre As String = IO.Path.GetFileName(archivo)
                Dim prefijo As String = esperados.Keys.Single(Function(k) nombre.StartsWith(k))
                Assert.Matches("^" & prefijo & "\d{14}\.txt$", nombre)
                Assert.Equal(esperados(prefijo), IO.File.ReadAllLines(archivo))
                Assert.Equal(IO.File.ReadAllBytes(archivo), IO.File.ReadAllBytes(IO.Path.Combine(Ftp, nombre)))
                IO.File.Delete(IO.Path.Combine(Ftp, nombre))
            Next
            f.Close()
            ' One SentImports serves every file: each load is a table of its own.
            Dim cargas As New SentImport.SentImports
            Dim rutas As DataTable = cargas.CARGAR_DATOS(1)
            Assert.Equal(2, cargas.CARGAR_ImportRegionUser(1).Rows.Count)
            Assert.Equal({2, 3}, {rutas.Rows.Count, rutas.Columns.Count})
        Finally
            IO.File.WriteAllText(xml, config)
            IO.Directory.Delete(carpeta, True)
        End Try
    End Sub

    <Fact>
    Public Sub SubirArchivo_SinServidor_MuestraElErrorYElArchivoQueda()
        Ayuda.Empresa()
        Dim archivo As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(archivo, "01" & T & "CENTRO" & T & "ACT")
        Dim f As ActualizarSistemas = Abrir()
        Dim titulos As New List(Of String)
        Using New Ventana("MessageBoxForm", Sub(v)
                                                titulos.Add(v.Text)
                                                v.DialogResult = DialogResult.OK
                                            End Sub)
            ' The code's own upload method, to an address where nothing listens.
            GetType(ActualizarSistemas).GetMethod("Subir_Archivo", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                Invoke(f, {archivo, "ftp://127.0.0.1:9/web/archivos/EJEMPLO/ImportRoute.txt", "<FTP_USER>", "<FTP_PASSWORD>"})
        End Using
        Assert.Equal({"Error de conexión"}, titulos)
        Assert.True(IO.File.Exists(archivo))
        IO.File.Delete(archivo)
        f.Close()
    End Sub

End Class
