''' <summary>
''' The ten interface-file screens (ImportStock ... Ventas), opened from the main window's menu and
''' driven as a user does: Destino (the folder dialog answered with a fresh folder), Cargar,
''' Exportar; then the file's lines. Also the code search (*) and code validation they share.
''' </summary>
Public Class ExportarArchivosTests

    Private carpeta As String
    Private ReadOnly T As String = vbTab

    ''' <summary>
    ''' Parses the fixture dates with a fixed pattern and the invariant culture, so the rows are the
    ''' same under any machine culture. The screens themselves get their dates as dd/MM/yyyy text.
    ''' </summary>
    Private Shared Function Dia(ByVal s As String) As Date
        Return Date.ParseExact(s, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Company 1 with products, branches, stock, purchases, sellers, routes, clients, sales and orders.</summary>
    Private Sub Datos()
        ' The table names are listed with each detail table before its header and the referenced
        ' tables (PRODUCTOS, SUCURSAL, CLIENTES, VENDEDOR, RUTAS) after the tables that point to
        ' them. Each test starts from this fixture, so every expected line below can be traced
        ' back to the inserts that follow.
        Ayuda.Empresa("PRESUPUESTOVENTASDETALLE", "PRESUPUESTOVENTAS", "VENTASDETALLE", "VENTAS", "COMPRASDETALLE", "COMPRAS", _
            "DEVOLUCIONDETALLE", "DEVOLUCION", "AJUSTEDETALLE", "AJUSTE", "PRODUCTOSUCURSAL", "PRODUCTOS", "SUCURSAL", _
            "CLIENTES", "TIPOCLIENTE", "ZONA", "CIUDAD", "VENDEDOR", "RUTAS")
        Ejecutar(False, "INSERT INTO SUCURSAL (CODSUCURSAL, CODEMPRESA, NUMSUCURSAL, DESSUCURSAL) VALUES (1, 1, 'S1', 'CENTRAL'), (2, 1, 'S2', 'NORTE')")
        Ejecutar(False, "INSERT INTO PRODUCTOS (CODPRODUCTO, CODEMPRESA, CODIGOORIGINAL, CODIGOBARRA, DESPRODUCTO, PRODUCTOACTIVO) VALUES " & _
            "(1, 1, '12345', '7840001', 'ARROZ', 1), (2, 1, '123456', '7840002', 'AZUCAR', 1), (3, 1, '23456', '7840003', 'CAFE', 1)")
        ' The trailing dates fill @p0, @p1, @p2 in order. Product 1 is stamped March 10 with a
        ' last inventory of March 1. Product 2 has no last inventory. Product 3, in branch S2, is
        ' stamped February 10 on both columns. These dates drive the ImportStock range and the
        ' Stock record dates.
        Ejecutar(False, "INSERT INTO PRODUCTOSUCURSAL (CODPRODUCTO, CODSUCURSAL, CANTIDAD, FECGRA, ULTIMOINVENTARIO) VALUES " & _
            "(1, 1, 10, @p0, @p2), (2, 1, 12.5, @p0, NULL), (3, 2, 0, @p1, @p1)", Dia("2026-03-10"), Dia("2026-02-10"), Dia("2026-03-01"))
        Ejecutar(False, "INSERT INTO COMPRAS (CODCOMPRA, CODEMPRESA, FECHACOMPRA) VALUES (1, 1, @p0)", Dia("2026-03-08"))
        Ejecutar(False, "INSERT INTO COMPRASDETALLE (CODCOMPRA, CODPRODUCTO, CANTIDADCOMPRA, COSTOUNITARIO) VALUES (1, 1, 4, 12)")
        ' The seller rows cover the edge cases. Seller 001 has empty strings, 005 is inactive
        ' (ESTADO 0), and 007 has NULL surname and contacts. The RegionUser expectations depend on
        ' each of these cases.
        Ejecutar(False, "INSERT INTO VENDEDOR (CODVENDEDOR, CODEMPRESA, NUMVENDEDOR, DESVENDEDOR, APELLIDO, ESTADO, TELEFONO, TELEFONO2, EMAIL) VALUES " & _
            "(1, 1, '001', 'CENTRAL', '', 1, '021', '', ''), (2, 1, '005', 'JUAN', 'PEREZ', 0, '0981', '0982', 'j@x.py'), (3, 1, '007', 'ANA', NULL, 1, NULL, NULL, NULL)")
        ' Route 03 has ESTADO 2, a value that is neither active nor inactive. Its exported status
        ' field comes out empty.
        Ejecutar(False, "INSERT INTO RUTAS (CODRUTA, CODEMPRESA, NUMRUTA, DESRUTA, ESTADO) VALUES (1, 1, '01', 'CENTRO', 1), (2, 1, '02', 'NORTE', 0), (3, 1, '03', 'SUR', 2), (4, 1, '04', 'ESTE', 1)")
        Ejecutar(False, "INSERT INTO CIUDAD (CODCIUDAD, NUMCIUDAD, DESCIUDAD) VALUES (1, 'ASU', 'ASUNCION')")
        Ejecutar(False, "INSERT INTO ZONA (CODZONA, CODEMPRESA, CODCIUDAD, NUMZONA) VALUES (1, 1, 1, 'Z1')")
        Ejecutar(False, "INSERT INTO TIPOCLIENTE (CODTIPOCLIENTE, CODEMPRESA, CODSUBCANAL, NUMTIPOCLIENTE) VALUES (1, 1, 'SUB1', 'T1')")
        ' Clients 7 and 23 belong to seller 2 (005), and client 30 to seller 3 (007). Client 23
        ' has ESTADO 0 and an empty address. Client 30 has CLIENTEACTIVO 0, so it is filtered one
        ' way by ESTADO and flagged another way by CLIENTEACTIVO.
        Ejecutar(False, "INSERT INTO CLIENTES (CODCLIENTE, CODEMPRESA, NUMCLIENTE, APELLIDO, CLIENTEACTIVO, ESTADO, DIRECCION, BARRIO, CODTIPOCLIENTE, CODZONA, CODVENDEDOR) VALUES " & _
            "(1, 1, '7', 'ALMACEN SOL', 1, 1, 'AV 1', 'CENTRO', 1, 1, 2), (2, 1, '23', 'KIOSCO LUNA', 1, 0, '', NULL, 1, 1, 2), (3, 1, '30', 'DESPENSA MAR', 0, 1, 'CALLE 3', NULL, 1, 1, 3)")
        ' NUMVENTA is written as 20 digits, which is why invoice numbers appear zero-padded in the
        ' expected lines. Sale 4 (April 2) falls outside every March range. Sale 3 carries a
        ' discount of 10.
        Ejecutar(False, "INSERT INTO VENTAS (CODVENTA, CODEMPRESA, CODCLIENTE, CODVENDEDOR, CODRUTA, FECHAVENTA, NUMVENTA, TOTALGRAVADA, TOTALEXENTA, TOTALDESCUENTO) VALUES " & _
            "(1, 1, 1, 2, 1, @p0, '00000000000000000001', 1000, 0, 0), (2, 1, 1, 2, 1, @p1, '00000000000000000002', 500, 0, 0), (3, 1, 2, 2, 1, @p2, '00000000000000000003', 300, 0, 10), (4, 1, 2, 3, 1, @p3, '00000000000000000004', 200, 0, 0)", _
            Dia("2026-03-05"), Dia("2026-03-12"), Dia("2026-03-20"), Dia("2026-04-02"))
        ' Sale 1's third line has [DESC] 100, so it is fully discounted. The Ventas test expects
        ' that line to be left out of the file.
        Ejecutar(False, "INSERT INTO VENTASDETALLE (CODVENTA, CODPRODUCTO, CANTIDADVENTA, PRECIOVENTANETO, PRECIOVENTABRUTO, [DESC]) VALUES " & _
            "(1, 1, 3, 1500, 1500, 0), (1, 2, 2.5, 100.1, 100.1, 0), (1, 3, 1, 10, 10, 100), (2, 1, 1, 500, 500, 0), (3, 2, 4, 75, 75, 0), (4, 1, 2, 100, 100, 0)")
        ' CODVENTAS links each order to its invoice: 101 to sale 1, 102 to sale 3, and 103 to sale
        ' 4. Order 102 has gross 310 and discount 10.
        Ejecutar(False, "INSERT INTO PRESUPUESTOVENTAS (CODPRESUPUESTO, CODEMPRESA, CODCLIENTE, CODVENDEDOR, CODVENTAS, FECHAPRESUPUESTO, NUMPRESUPUESTO, TOTALDESCUENTO, TOTALEXENTA, TOTALGRAVADA) VALUES " & _
            "(1, 1, 1, 2, 1, @p0, 101, 0, 0, 1200), (2, 1, 2, 2, 3, @p1, 102, 10, 0, 310), (3, 1, 2, 3, 4, @p2, 103, 0, 0, 200)", _
            Dia("2026-03-04"), Dia("2026-03-19"), Dia("2026-04-01"))
        Ejecutar(False, "INSERT INTO PRESUPUESTOVENTASDETALLE (CODPRESUPUESTO, CODPRODUCTO) VALUES (1, 1), (1, 2), (2, 2), (3, 1)")
    End Sub

    ''' <summary>A new main window, and the screen its menu item opens.</summary>
    Private Function Abrir(Of F As Form)(ByVal menu As Func(Of MDIStock, ToolStripMenuItem)) As F
        ' Principal.MDI is shared between tests. The previous window is disposed first so that
        ' MdiChildren only holds the screen this call opens.
        If Principal.MDI IsNot Nothing Then Principal.MDI.Dispose()
        Principal.MDI = New MDIStock
        Principal.MDI.Show()
        menu(Principal.MDI).PerformClick()
        ' Single fails the test if the menu item opened no screen of type F, or more than one.
        Return Principal.MDI.MdiChildren.OfType(Of F).Single
    End Function

    ''' <summary>Destino, with the folder dialog answered OK on a new empty folder.</summary>
    Private Sub Destino(ByVal dialogo As FolderBrowserDialog, ByVal boton As Button)
        ' Each call makes a fresh folder named from a 32-hex-digit GUID. Exportar can therefore
        ' assert that the folder holds exactly one file, the one just written.
        carpeta = IO.Path.Combine(IO.Path.GetTempPath, "exportar-" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(carpeta)
        ' SelectedPath is set before the click, so the dialog, once answered OK, hands the new
        ' folder to the screen.
        dialogo.SelectedPath = carpeta
        Using New Ventana("DialogForm", Sub(f) f.DialogResult = DialogResult.OK)
            boton.PerformClick()
        End Using
    End Sub

    ''' <summary>Cargar then Exportar; no error box; the lines of the one file written, whose name matches patron.</summary>
    Private Function Exportar(ByVal cargar As Button, ByVal boton As Button, ByVal patron As String) As String()
        ' Inside the Mensajes scope, any message box raised by Cargar or Exportar is recorded. The
        ' Assert.Empty below therefore checks that neither step showed an error box.
        Using m As New Mensajes
            cargar.PerformClick()
            ' The popup text is used as the failure message, so a disabled Exportar button reports
            ' whatever the screen said instead.
            Assert.True(boton.Enabled, Popup())
            Assert.Matches("^\d+ - Registros a Exportar$", Popup())
            boton.PerformClick()
            Assert.Empty(m.Textos)
        End Using
        Assert.Equal("Operación Finalizada Exitosamente....!!!", Popup())
        ' Only one file may be written. The folder is deleted after reading, so a second export on
        ' the same screen needs Destino to be called again first.
        Dim archivos() As String = IO.Directory.GetFiles(carpeta)
        Assert.Single(archivos)
        Assert.Matches(patron, IO.Path.GetFileName(archivos(0)))
        Dim lineas() As String = IO.File.ReadAllLines(archivos(0), Text.Encoding.Default)
        IO.Directory.Delete(carpeta, True)
        Return lineas
    End Function

    Private Shared Function Popup() As String
        Return Principal.MDI.WinPopup1.WinPopupMensaje
    End Function

    Private Sub Iguales(ByVal esperadas() As String, ByVal lineas() As String)
        ' Comparing the counts first, then line by line, makes a failure report the first
        ' differing index rather than the whole array.
        Assert.Equal(esperadas.Length, lineas.Length)
        For i As Integer = 0 To esperadas.Length - 1
            Assert.Equal(esperadas(i), lineas(i))
        Next
    End Sub

    <Fact>
    Public Sub ImportStock_escribe_existencia_del_rango_de_fechas()
        Datos()
        Dim f As ImportStock = Abrir(Of ImportStock)(Function(m) m.mnuImportStock)
        ' Destino is called before the dates are set and before Cargar. This order is kept in
        ' every test.
        Destino(f.direccion, f.cmddireccion)
        f.Fecha1.Text = "01/03/2026"
        f.Fecha2.Text = "31/03/2026"
        ' Today's date appears in every ImportStock line, so the expected lines are built from Now
        ' rather than from a fixed value.
        Dim hoy As String = Now.ToString("yyyy-MM-dd")
        ' Product 12345: stock 10, 4 bought in March at 12 -> opening 6, received 4, value 12 x 6.
        ' Product 23456 moved in February: left out by the dates.
        Iguales({"12345" & T & "S1" & T & "72" & T & "6" & T & "4" & T & "0" & T & hoy & T & "ACT", _
                 "123456" & T & "S1" & T & "0" & T & "13" & T & "0" & T & "0" & T & hoy & T & "ACT"}, _
                Exportar(f.cmdCargar, f.cmdExportar, "^ImportStock_\d{14}\.txt$"))
    End Sub

    <Fact>
    Public Sub ImportVisit_escribe_la_ultima_visita_de_cada_cliente_activo()
        Datos()
        ' Client 7 bought on March 5 and March 12, so its last visit is March 12. The visit key is
        ' seller 005 as 0005, client 7 as 0007, then 2026, 3 and 12 with no padding, giving
        ' 000500072026312.
        Dim f As ImportVisit = Abrir(Of ImportVisit)(Function(m) m.mnuImportVisit)
        Destino(f.direccion, f.cmddireccion)
        f.Fecha1.Text = "01/03/2026"
        f.Fecha2.Text = "31/03/2026"
        ' Client 23's sale of April 2 (seller 007) lies outside the dates; client 30 is inactive.
        Iguales({"000500232026320" & T & "005" & T & "23" & T & "005" & T & "2026-3-20" & T & "FINAL", _
                 "000500072026312" & T & "005" & T & "7" & T & "005" & T & "2026-3-12" & T & "FINAL"}, _
                Exportar(f.cmdCargar, f.cmdExportar, "^ImportVisit_\d{14}\.txt$"))
    End Sub

    <Fact>
    Public Sub ImportOrderInvoice_escribe_los_pedidos_facturados()
        Datos()
        ' Order 102 expects 300 (310 minus discount 10) and its invoice 290 (300 minus 10). Order
        ' 101's invoice quantity 7 comes from sale 1's lines: 3 + 2.5 + 1 = 6.5, which appears as
        ' 7.
        Dim f As ImportOrderInvoice = Abrir(Of ImportOrderInvoice)(Function(m) m.mnuImportOrderInvoice)
        Destino(f.direccion, f.cmddireccion)
        f.Fecha1.Text = "01/03/2026"
        f.Fecha2.Text = "31/03/2026"
        ' Order 103 (April 1) lies outside the dates. Invoice numbers fill their char(20) column.
        Iguales({String.Join(T, "101", "005", "7", "005", "2026-3-4", "0", "1200", "2", "01", "APPRO", "00000000000000000001", "AZUCAR", "2026-3-5", "1000", "7", "LIBER"), _
                 String.Join(T, "102", "005", "23", "005", "2026-3-19", "10", "300", "1", "01", "APPRO", "00000000000000000003", "AZUCAR", "2026-3-20", "290", "4", "LIBER")}, _
                Exportar(f.cmdCargar, f.cmdExportar, "^ImportOrderInvoice_\d{14}\.txt$"))
    End Sub

    <Fact>
    Public Sub ImportOrderItemInvoice_numera_las_lineas_por_pedido_y_factura()
        Datos()
        Dim f As ImportOrderItemInvoice = Abrir(Of ImportOrderItemInvoice)(Function(m) m.mnuImportOrderItemInvoice)
        Destino(f.direccion, f.cmddireccion)
        f.Fecha1.Text = "01/03/2026"
        f.Fecha2.Text = "31/03/2026"
        ' Order 101 has detail rows for products 1 and 2, numbered 1 and 2. Order 102 has only
        ' product 2, numbered 1 again, so numbering restarts for each order.
        Iguales({String.Join(T, "101", "12345", "1", "3", "10", "1500", "00000000000000000001", "1", "7", "4500"), _
                 String.Join(T, "101", "123456", "2", "3", "10", "1500", "00000000000000000001", "2", "7", "4500"), _
                 String.Join(T, "102", "123456", "1", "4", "0", "75", "00000000000000000003", "1", "4", "300")}, _
                Exportar(f.cmdCargar, f.cmdExportar, "^ImportOrderItemInvoiceItem_\d{14}\.txt$"))
        ' An eight-digit product code is within the bound that orders and stock use too.
        Ejecutar(False, "UPDATE PRODUCTOS SET CODIGOORIGINAL = '12345678' WHERE CODPRODUCTO = 2")
        ' The previous Exportar deleted its folder, so a new destination is needed before the
        ' second export on the same screen.
        Destino(f.direccion, f.cmddireccion)
        f.Fecha1.Text = "01/03/2026"
        f.Fecha2.Text = "31/03/2026"
        ' Only the count is checked. All three lines are still written after product 2's code
        ' grows to eight digits.
        Assert.Equal(3, Exportar(f.cmdCargar, f.cmdExportar, "^ImportOrderItemInvoiceItem_").Length)
    End Sub

    <Fact>
    Public Sub ImportRegion_escribe_tiendas_con_estado_de_cinco_caracteres()
        Datos()
        ' The expected order 30, then 7, follows text order of the client numbers: "3" sorts
        ' before "7". ACT is padded to five characters here.
        Dim f As ImportRegion = Abrir(Of ImportRegion)(Function(m) m.mnuImportRegion)
        Destino(f.direccion, f.cmddireccion)
        ' Activas filters on ESTADO; the status written is CLIENTEACTIVO, so client 30 (first row,
        ' inactive) gets five spaces. Client 23 (ESTADO 0) is left out.
        f.RadioButton1.Checked = True
        Iguales({String.Join(T, "30", "     ", "LATAM", "DESPENSA MAR", "DESPENSA MAR", "SUB1", "T1", "ASU", "007", "CALLE 3", "0", "", "", ""), _
                 String.Join(T, "7", "ACT  ", "LATAM", "ALMACEN SOL", "ALMACEN SOL", "SUB1", "T1", "ASU", "005", "AV 1", "0", "", "", "CENTRO")}, _
                Exportar(f.cmdCargar, f.cmdExportar, "^ImportRegionUser_\d{14}\.txt$"))
    End Sub

    <Fact>
    Public Sub ClienteImportStore_escribe_tiendas()
        Datos()
        ' Client 30 is written as DEACT from its CLIENTEACTIVO of 0. Unlike ImportRegion, ACT is
        ' written unpadded.
        Dim f As ClienteImportStore = Abrir(Of ClienteImportStore)(Function(m) m.mnuClienteImportStore)
        Destino(f.direccion, f.cmddireccion)
        ' Todas; client 23 has no address, so its seller code takes its place.
        Iguales({String.Join(T, "23", "ACT", "LATAM", "KIOSCO LUNA", "KIOSCO LUNA", "SUB1", "T1", "ASU", "005", "005", "0", "", "", ""), _
                 String.Join(T, "30", "DEACT", "LATAM", "DESPENSA MAR", "DESPENSA MAR", "SUB1", "T1", "ASU", "007", "CALLE 3", "0", "", "", ""), _
                 String.Join(T, "7", "ACT", "LATAM", "ALMACEN SOL", "ALMACEN SOL", "SUB1", "T1", "ASU", "005", "AV 1", "0", "", "", "")}, _
                Exportar(f.cmdCargar, f.cmdExportar, "^ImportStore_\d{14}\.txt$"))
    End Sub

    <Fact>
    Public Sub RegionUser_escribe_vendedores_con_el_estado_que_pide_la_opcion()
        Datos()
        ' With APELLIDO NULL, seller 007's line repeats ANA where seller 005's line has PEREZ. Its
        ' NULL contacts come out as empty fields.
        Dim f As RegionUser = Abrir(Of RegionUser)(Function(m) m.mnuRegionUser)
        Destino(f.direccion, f.cmddireccion)
        ' Desactiva: only status 0 is written as DEACT; seller 001 (first row) and 007 are active.
        f.RadioButton2.Checked = True
        Iguales({String.Join(T, "NORTE", "TERRI", "EMPRESA EJEMPLO", "", "", "", "CENTRAL", "CENTRAL", "021", "", "", ""), _
                 String.Join(T, "005", "ZONE", "JUAN", "DEACT", "NORTE", "005", "JUAN", "PEREZ", "0981", "0982", "j@x.py", "DEACT"), _
                 String.Join(T, "007", "ZONE", "ANA", "", "NORTE", "007", "ANA", "ANA", "", "", "", "ACT")}, _
                Exportar(f.cmdCargar, f.cmdExportar, "^ImportRegionUser_\d{14}\.txt$"))
    End Sub

    <Fact>
    Public Sub Rutas_escribe_rutas_y_su_estado()
        Datos()
        Dim f As Rutas = Abrir(Of Rutas)(Function(m) m.mnuRutas)
        ' A status that is neither 1 nor 0 leaves the third field empty. The line for route 03
        ' therefore ends in a tab.
        Destino(f.direccion, f.cmddireccion)
        ' Todas: route 03 has status 2, neither ACT nor DEACT.
        Iguales({"01" & T & "CENTRO" & T & "ACT", "02" & T & "NORTE" & T & "DEACT", "03" & T & "SUR" & T, "04" & T & "ESTE" & T & "ACT"}, _
                Exportar(f.cmdCargar, f.cmdExportar, "^ImportRoute_\d{14}\.txt$"))
    End Sub

    <Fact>
    Public Sub Stock_escribe_registros_de_ancho_fijo()
        Datos()
        ' Stock for 12.5 becomes 00000000000000001250: the value times 100 in 20 digits. Product 2
        ' has no last inventory and gets 20070101. Product 1 gets its March 1 last inventory.
        Dim f As Stock = Abrir(Of Stock)(Function(m) m.mnuStock)
        Destino(f.direccion, f.cmddireccion)
        ' Mayor a Cero leaves out 7840003 (stock 0).
        f.RadioButton1.Checked = True
        Iguales({Existencia("7840001", "00000000000000001000", "20260301"), _
                 Existencia("7840002", "00000000000000001250", "20070101")}, _
                Exportar(f.cmdCargar, f.cmdExportar, "^10005057sto\d{12}\.txt$"))
    End Sub

    <Fact>
    Public Sub Ventas_escribe_lineas_de_venta_de_ancho_fijo()
        Datos()
        Dim f As Ventas = Abrir(Of Ventas)(Function(m) m.mnuVentas)
        Destino(f.direccion, f.cmddireccion)
        f.Fecha1.Text = "01/03/2026"
        f.Fecha2.Text = "31/03/2026"
        ' Sale 4 (April) lies outside the dates; the line with 100% discount is never written.
        Dim lineas() As String = Exportar(f.cmdCargar, f.cmdExportar, "^10005057sal\d{12}\.txt$")
        ' The lines are sorted ordinally, so the file's own order is not part of the check. Client
        ' "23" sorts before "7", and within client 7 the quantity field orders the two 7840001
        ' lines (0100 before 0300).
        Array.Sort(lineas, StringComparer.Ordinal)
        Iguales({Venta("23", "7840002", "00000000000000000400", "000000000000000300000000", "20260320"), _
                 Venta("7", "7840001", "00000000000000000100", "000000000000000500000000", "20260312"), _
                 Venta("7", "7840001", "00000000000000000300", "000000000000004500000000", "20260305"), _
                 Venta("7", "7840002", "00000000000000000250", "000000000000000250250000", "20260305")}, _
                lineas)
    End Sub

    ''' <summary>A Stock record: barcode twice, quantity 18+2 digits, 73 characters.</summary>
    Private Shared Function Existencia(ByVal barra As String, ByVal cantidad As String, ByVal fecha As String) As String
        ' The record is 15 + 15 + 15 + 20 + 8 = 73 characters. The quantity and date are passed
        ' already formatted, so only the padding of the codes is built here.
        Return "10005057".PadRight(15) & barra.PadRight(15) & barra.PadRight(15) & cantidad & fecha
    End Function

    ''' <summary>A Ventas record: seller 005, quantity 18+2 digits, amount 18+6 digits, 136 characters.</summary>
    Private Shared Function Venta(ByVal cliente As String, ByVal barra As String, ByVal cantidad As String, ByVal monto As String, ByVal fecha As String) As String
        ' The record is 15 + 15 + 1 + 15 + 15 + 15 + 20 + 24 + 8 + 8 = 136 characters. The date is
        ' written twice at the end.
        Return "10005057".PadRight(15) & cliente.PadRight(15) & "N" & "005".PadRight(15) & barra.PadRight(15) & barra.PadRight(15) & cantidad & monto & fecha & fecha
    End Function

    <Fact>
    Public Sub Filtros_de_codigo_estado_y_fecha()
        Datos()
        ' Rutas: range 02-03 with Activas keeps only 03, whose status 2 the option does not name.
        Dim r As Rutas = Abrir(Of Rutas)(Function(m) m.mnuRutas)
        Destino(r.direccion, r.cmddireccion)
        r.TextBox1.Text = "02"
        r.TextBox2.Text = "03"
        r.RadioButton1.Checked = True
        Iguales({"03" & T & "SUR" & T}, Exportar(r.cmdCargar, r.cmdExportar, "^ImportRoute_"))

        ' ClienteImportStore: clients 23 to 7 (as text), Desactiva -> only 30.
        Dim c As ClienteImportStore = Abrir(Of ClienteImportStore)(Function(m) m.mnuClienteImportStore)
        Destino(c.direccion, c.cmddireccion)
        c.TextBox1.Text = "23"
        c.TextBox2.Text = "7"
        c.RadioButton2.Checked = True
        ' The text range "23" to "7" takes in 23, 30 and 7. Desactiva then keeps only client 30,
        ' whose CLIENTEACTIVO is 0.
        Assert.StartsWith("30" & T & "DEACT" & T, Exportar(c.cmdCargar, c.cmdExportar, "^ImportStore_").Single)

        ' Stock: Igual a Cero with branches S2 to S2.
        Dim s As Stock = Abrir(Of Stock)(Function(m) m.mnuStock)
        Destino(s.direccion, s.cmddireccion)
        s.TextBox5.Text = "S2"
        s.TextBox4.Text = "S2"
        s.RadioButton2.Checked = True
        ' Branch S2 holds only product 3, with stock 0. Its February 10 last inventory becomes
        ' 20260210.
        Assert.Equal(Existencia("7840003", "00000000000000000000", "20260210"), Exportar(s.cmdCargar, s.cmdExportar, "^10005057sto").Single)

        ' Ventas: seller 005, client 23, no dates.
        Dim v As Ventas = Abrir(Of Ventas)(Function(m) m.mnuVentas)
        Destino(v.direccion, v.cmddireccion)
        v.TextBox1.Text = "005"
        v.TextBox2.Text = "005"
        v.TextBox4.Text = "23"
        v.TextBox5.Text = "23"
        ' Of client 23's two sales, only sale 3 belongs to seller 005. Its March 20 date closes
        ' the record twice.
        Assert.EndsWith("2026032020260320", Exportar(v.cmdCargar, v.cmdExportar, "^10005057sal").Single)
        ' The library's own date: lines of sales from March 12 on.
        Assert.Equal(3, New SentVentas.Ventas().CARGAR_DATOS(1, "12/03/2026").Rows.Count)

        ' ImportStock: Desactiva keeps the product without stock (23456, branch S2).
        Dim i As ImportStock = Abrir(Of ImportStock)(Function(m) m.mnuImportStock)
        Destino(i.direccion, i.cmddireccion)
        i.Fecha1.Text = "01/02/2026"
        i.Fecha2.Text = "31/03/2026"
        i.RadioButton2.Checked = True
        ' The range is widened to February so that product 3's February 10 stamp falls inside it.
        Assert.StartsWith("23456" & T & "S2" & T, Exportar(i.cmdCargar, i.cmdExportar, "^ImportStock_").Single)

        ' ImportOrderInvoice: a single day, April 1 -> order 103 only.
        Dim o As ImportOrderInvoice = Abrir(Of ImportOrderInvoice)(Function(m) m.mnuImportOrderInvoice)
        Destino(o.direccion, o.cmddireccion)
        o.Fecha1.Text = "01/04/2026"
        o.Fecha2.Text = "01/04/2026"
        ' Sale 4 and order 103 belong to seller 007 and client 23, which leads the expected line.
        Assert.StartsWith("103" & T & "007" & T & "23" & T, Exportar(o.cmdCargar, o.cmdExportar, "^ImportOrderInvoice_").Single)
    End Sub

    <Fact>
    Public Sub Sin_registros_avisa_y_no_habilita_Exportar()
        Datos()
        ' Only the routes are removed, so the Rutas screen has nothing to load while the other
        ' fixture tables stay filled.
        Vaciar(False, "RUTAS")
        Dim f As Rutas = Abrir(Of Rutas)(Function(m) m.mnuRutas)
        Destino(f.direccion, f.cmddireccion)
        Using m As New Mensajes
            f.cmdCargar.PerformClick()
            ' The no-records notice goes to the popup, not a message box. The Mensajes scope
            ' therefore records nothing.
            Assert.Empty(m.Textos)
        End Using
        Assert.Equal("No existe registros a exportar..Favor Verifique", Popup())
        Assert.False(f.cmdExportar.Enabled)
        Assert.Equal("", f.TextBox3.Text)
    End Sub

    <Fact>
    Public Sub Asterisco_busca_y_devuelve_la_ruta_elegida()
        Datos()
        Dim f As Rutas = Abrir(Of Rutas)(Function(m) m.mnuRutas)
        ' While this scope is open, the search grid that * opens gets "su" typed and is accepted.
        ' The choice is expected to be route 03 SUR, with its CODRUTA 3 kept in the box's Tag.
        Using New Ventana("BuscadoresGrilla", Sub(b)
                                                   Dim g As BuscadoresGrilla = DirectCast(b, BuscadoresGrilla)
                                                   g.txtBuscar.Text = "su"
                                                   g.cmdAceptar.PerformClick()
                                               End Sub)
            Tecla(f.TextBox1, "*"c)
        End Using
        Assert.Equal("03", f.TextBox1.Text)
        Assert.Equal("3", CStr(f.TextBox1.Tag))
        Assert.Equal("SUR", f.Label2.Text)
    End Sub

    <Fact>
    Public Sub Codigo_inexistente_se_rechaza_al_salir_de_la_caja()
        Datos()
        Dim f As Rutas = Abrir(Of Rutas)(Function(m) m.mnuRutas)
        f.TextBox2.Text = "02"
        Salir(f.TextBox2)
        Assert.Equal("NORTE", f.Label4.Text)
        ' The popup text is cleared so that the assert at the end sees only the message raised for
        ' code 99.
        Principal.MDI.WinPopup1.WinPopupMensaje = ""
        f.TextBox2.Text = "99"
        Salir(f.TextBox2)
        Assert.Equal("", f.Label4.Text)
        Assert.Equal("No existe el código ingresado.", Popup())
    End Sub

    ''' <summary>A key typed into a box, as the box raises it.</summary>
    Private Shared Sub Tecla(ByVal caja As Control, ByVal c As Char)
        ' OnKeyPress is protected, so it is reached by reflection. Invoking it raises KeyPress on
        ' the box for the screen's handlers, just as a typed key would.
        GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(caja, {New KeyPressEventArgs(c)})
    End Sub

    ''' <summary>Leaving a box: the Validated event it raises.</summary>
    Private Shared Sub Salir(ByVal caja As Control)
        ' OnValidated is protected and is invoked by reflection. It raises Validated, the event
        ' the screen checks codes on, without moving focus.
        GetType(Control).GetMethod("OnValidated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(caja, {EventArgs.Empty})
    End Sub

End Class
