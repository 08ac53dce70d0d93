' Tests the export of sales data from the source database (the False side of the Ayuda calls) into
' the exchange database (the True side), driving the real screens. Exportacion.Fuente empties the
' exchange tables and loads one fixed company, so each test calls it first and may add rows
' afterwards. CodigoAJ swaps in a branch-to-company file for as long as its Using block lasts and
' writes the shipped file back on Dispose. Screens are reached either through Arranque, which runs
' the base-data screen as the program start does, or through Abrir, which rebuilds Principal.MDI
' and clicks a menu item. Principal.MDI is shared between tests, so each test class closes it
' again in Dispose, and results are read back with Fila and Cuenta.
Imports System.IO

''' <summary>
''' Source rows in MIVOLIX for the exports into IXSATOR_INTERCAMBIO, the branch mapping of
''' CodigoAJ.xml, and the main window the screens open from.
''' </summary>
Friend Module Exportacion

    ''' <summary>
    ''' Exchange tables that Fuente empties, so every test starts with none of them holding rows
    ''' from an earlier test.
    ''' </summary>
    Friend ReadOnly TablasDestino As String() = {"PRODUCTO", "CLIENTE", "FACTURA", "FACTURA_DETALLE", "TRANSACCIONVENTA", "DETALLETRANSACCIONVENTA",
        "ANULACION", "DETALLEANULACION", "DEVOLUCION", "DETALLEDEVOLUCION", "COTIZACION"}

    ''' <summary>
    ''' Company 1 with top-level branch 148 (agency 10, depot 5 in the target), its depot 149, and
    ''' branch 1. Sale 1001 (fecha, branch 148, order 9001): 10 x 11000 of product 1 and 5 x 8800 of
    ''' product 2 at 10% off; sale 1002 (fecha, annulled): 2 x 11000 of product 1; return 7001 of
    ''' 3 units of product 1 of sale 1001. Extra sales, orders and returns come from the callers.
    ''' </summary>
    Friend Sub Fuente(ByVal fecha As Date)
        Ayuda.Empresa("SUCURSAL", "PROVEEDOR", "IVA", "FAMILIA", "LINEA", "RUBRO", "CATEGORIAPRODUCTO", "PRODUCTOS", "PRODUCTOSUCURSAL",
                      "TIPOLISTA", "PRECIO", "DIVISION", "ESCALATARJETAS", "CONDICIONPAGO", "VENDEDOR", "CLIENTES", "PEDIDO", "PEDIDODETALLE",
                      "VENTAS", "VENTASDETALLE", "DEVOLUCION", "DEVOLUCIONDETALLE")
        ' The True flag aims at the exchange side; the source tables listed above are the ones the
        ' inserts below fill.
        Ayuda.Vaciar(True, TablasDestino)
        ' Catalogue rows every export needs. The price list NUMLISTA '3' comes out as
        ' NROLISTAPRECIO 3, and PRECIO 11000 for product 1 is what PRODUCTO.PRECIO_VENTA shows
        ' instead of the cost.
        For Each s As String In {
            "INSERT INTO SUCURSAL (CODSUCURSAL, CODSUCURSALPERTENECE, CODEMPRESA, DESSUCURSAL, NUMSUCURSAL) VALUES (148, NULL, 1, 'CASA 148', '148')",
            "INSERT INTO SUCURSAL (CODSUCURSAL, CODSUCURSALPERTENECE, CODEMPRESA, DESSUCURSAL, NUMSUCURSAL) VALUES (149, 148, 1, 'DEPOSITO 149', '149')",
            "INSERT INTO SUCURSAL (CODSUCURSAL, CODSUCURSALPERTENECE, CODEMPRESA, DESSUCURSAL, NUMSUCURSAL) VALUES (1, NULL, 1, 'CENTRAL', '1')",
            "INSERT INTO PROVEEDOR (CODPROVEEDOR, CODEMPRESA, NOMBRE, NUMPROVEEDOR, RUC) VALUES (1, 1, 'BEBIDAS', '80009641-0', '80009641-0')",
            "INSERT INTO IVA (CODIVA, CODEMPRESA, COHEFICIENTE, DESIVA, NUMIVA, PORCENTAJEIVA) VALUES (1, 1, 1.1, 'IVA 10%', '10', 10)",
            "INSERT INTO FAMILIA (CODFAMILIA, CODEMPRESA, DESFAMILIA, NUMFAMILIA) VALUES (2, 1, 'BEBIDAS', '2')",
            "INSERT INTO LINEA (CODLINEA, CODEMPRESA, DESLINEA, NUMLINEA) VALUES (1, 1, 'GASEOSAS', '1')",
            "INSERT INTO RUBRO (CODRUBRO, CODEMPRESA, DESRUBRO, NUMRUBRO) VALUES (1, 1, 'ALMACEN', '1')",
            "INSERT INTO CATEGORIAPRODUCTO (CODCATEGORIA, DESCATEGORIA, NUMCATEGORIA) VALUES (1, 'BEBIDAS', '1')",
            "INSERT INTO TIPOLISTA (CODEMPRESA, CODLISTA, CODMONEDA, DESLISTA, NUMLISTA) VALUES (1, 1, 1, 'MINORISTA', '3')",
            "INSERT INTO PRECIO (CODEMPRESA, CODLISTA, CODPRODUCTO, PRECIOVENTA) VALUES (1, 1, 1, 11000)",
            "INSERT INTO PRECIO (CODEMPRESA, CODLISTA, CODPRODUCTO, PRECIOVENTA) VALUES (1, 1, 2, 8800)",
            "INSERT INTO PRODUCTOSUCURSAL (CODPRODUCTO, CODSUCURSAL, CANTIDAD) VALUES (1, 148, 100)",
            "INSERT INTO DIVISION (CODDIVISION, NUMDIVISION) VALUES (1, '4')",
            "INSERT INTO ESCALATARJETAS (CODESCALA, NUMESCALA) VALUES (1, '1')",
            "INSERT INTO CONDICIONPAGO (CODCONDICION, PLAZO) VALUES (0, 0)",
            "INSERT INTO VENDEDOR (CODVENDEDOR, CODEMPRESA, CODESCALA, DESVENDEDOR, NUMVENDEDOR, PUNTOEXPEDISION) VALUES (1, 1, 1, 'JUAN PEREZ', '7', '021')",
            "INSERT INTO CLIENTES (CODCLIENTE, CODEMPRESA, CODDIVISION, CODLISTA, CODVENDEDOR, NOMBRE, APELLIDO, NUMCLIENTE, RUC, TELEFONO, OBSERVACION, ESTADOCLIENTE, DIRECCION, EMAIL, GPS_LATITUD, GPS_LONGITUD) " &
                "VALUES (1, 1, 1, 1, 1, 'DESPENSA SAN JOSE', 'BENITEZ', '500', '1234567-8', '021 111-111', 'BUEN CLIENTE', 0, 'MCAL. LOPEZ 123', 'd@example.com', '-25,2867', '-57,647')"}
            Ayuda.Ejecutar(False, s)
        Next
        ' Each array is {code, name, original code, last cost}, bound as @p0, @p1, @p2 and @p3.
        ' The original codes 10001 and 10002 are what the transaction tests read back as
        ' NROARTICULO, and 5000 is read back as PRECIO_COMPRA.
        For Each p As Object() In {New Object() {1, "GASEOSA COLA", "10001", 5000}, New Object() {2, "GASEOSA NARANJA", "10002", 4000}}
            Ayuda.Ejecutar(False, "INSERT INTO PRODUCTOS (CODPRODUCTO, CODEMPRESA, CODCATEGORIA, CODFAMILIA, CODIGOBARRA, CODIGOORIGINAL, CODIVA, CODLINEA, " &
                "CODMONEDA, CODPROVEEDOR, CODRUBRO, DESPRODUCTO, FECGRA, PORCENCOMI, PRODUCTOACTIVO, ULTIMOCOSTO) " &
                "VALUES (@p0, 1, 1, 2, '784', @p2, 1, 1, 1, 1, 1, @p1, '20240102', 5, 1, @p3)", p)
        Next
        ' The order quantities match the sale lines (10 and 5), so CANTIDADPEDIDA equals
        ' CANTIDADFACTURADA in the Gestion test.
        Pedido(1, 9001, 148, fecha, {1, 10}, {2, 5})
        ' Estado 0 is a live sale and is read back as FACTURA.ESTADO 1.
        Venta(1, 1001, 148, 0, fecha, 1)
        ' The lines sit on depot 149 while the header sits on branch 148, so the export has to
        ' join the depot to its branch. Line totals: 10 x 11000 = 110000 and 5 x 8800 = 44000,
        ' with 10% off 44000 giving 39600.
        Ejecutar(False, "INSERT INTO VENTASDETALLE (CODVENTA, CODPRODUCTO, CODSUCURSAL, CANTIDADVENTA, [DESC], IVA, PRECIOVENTABRUTO) VALUES (1, 1, 149, 10, 0, 10, 11000)")
        Ejecutar(False, "INSERT INTO VENTASDETALLE (CODVENTA, CODPRODUCTO, CODSUCURSAL, CANTIDADVENTA, [DESC], IVA, PRECIOVENTABRUTO) VALUES (1, 2, 149, 5, 10, 10, 8800)")
        ' Estado 1 marks the annulled sale: it becomes FACTURA.ESTADO 4 and the ANULACION row of 2
        ' x 11000 = 22000.
        Venta(2, 1002, 148, 1, fecha, 1)
        Ejecutar(False, "INSERT INTO VENTASDETALLE (CODVENTA, CODPRODUCTO, CODSUCURSAL, CANTIDADVENTA, [DESC], IVA, PRECIOVENTABRUTO) VALUES (2, 1, 149, 2, 0, 10, 11000)")
        ' Return 7001 points at CODVENTA 1, so it is tied to sale 1001. Its 30000 net plus 3000
        ' IVA gives the 33000 asserted in the DEVOLUCION test.
        Ejecutar(False, "INSERT INTO DEVOLUCION (CODDEVOLUCION, CODEMPRESA, CODCLIENTE, CODMONEDA, CODSUCURSAL, CODVENTA, FECHADEVOLUCION, NUMDEVOLUCION, " &
            "TOTALEXENTA, TOTALGRAVADA, TOTALIVA) VALUES (1, 1, 1, 1, 149, 1, @p0, '7001', 0, 30000, 3000)", fecha)
        Ejecutar(False, "INSERT INTO DEVOLUCIONDETALLE (CODDEVOLUCION, CODPRODUCTO, CANTIDADDEVUELTA, IVA, PRECIOBRUTO) VALUES (1, 1, 3, 10, 11000)")
    End Sub

    ''' <summary>Order codigo/numero of branch sucursal on fecha, lines {product, quantity}.</summary>
    Friend Sub Pedido(ByVal codigo As Integer, ByVal numero As Integer, ByVal sucursal As Integer, ByVal fecha As Date, ByVal ParamArray lineas()() As Integer)
        ' Client 1 and seller 1 are fixed, so every order belongs to the single fixture customer.
        Ejecutar(False, "INSERT INTO PEDIDO (CODPEDIDO, CODCLIENTE, CODSUCURSAL, CODVENDEDOR, NUMPEDIDO, FECHAPEDIDO) VALUES (@p0, 1, @p1, 1, @p2, @p3)", codigo, sucursal, numero, fecha)
        ' Each line is a two-element array {product, quantity}; a shorter array would fail on
        ' l(1).
        For Each l As Integer() In lineas
            Ejecutar(False, "INSERT INTO PEDIDODETALLE (CODPEDIDO, CODPRODUCTO, CANTIDADPEDIDO) VALUES (@p0, @p1, @p2)", codigo, l(0), l(1))
        Next
    End Sub

    ''' <summary>Sale header: gravada 136000, IVA 13600, discount 4400 (total 145200).</summary>
    Friend Sub Venta(ByVal codigo As Integer, ByVal numero As Integer, ByVal sucursal As Integer, ByVal estado As Integer, ByVal fecha As Date, ByVal pedido As Integer)
        ' The header totals are fixed and do not depend on the lines. FACTURA.TOTAL reads them as
        ' 136000 + 13600 - 4400 = 145200, while TRANSACCIONVENTA recomputes its totals from the
        ' lines (154000).
        Ejecutar(False, "INSERT INTO VENTAS (CODVENTA, CODEMPRESA, CODCLIENTE, CODMONEDA, CODPEDIDO, CODSUCURSAL, CODVENDEDOR, ESTADO, FECHAVENTA, MODALIDADPAGO, " &
            "NUMVENTA, PORCENTAJEDESCUENTO, TIPOPRECIO, TOTALDESCUENTO, TOTALEXENTA, TOTALGRAVADA, TOTALIVA) " &
            "VALUES (@p0, 1, 1, 1, @p4, @p2, 1, @p3, @p5, 0, @p1, 0, 1, 4400, 0, 136000, 13600)", codigo, numero.ToString, sucursal, estado, pedido, fecha)
    End Sub

    ''' <summary>The unattended base-data export, as Principal.Main runs it before the login.</summary>
    Friend Sub Arranque()
        Dim pantalla As New ExportarDatosBase
        ' Tag 0 is the value this helper sets to make the screen run its export without a click.
        ' ShowDialog blocks until the screen closes, so the tests depend on that run closing the
        ' screen itself.
        pantalla.Tag = 0
        pantalla.ShowDialog()
    End Sub

    ''' <summary>One row of IXSATOR_INTERCAMBIO, failing the test when there is not exactly one.</summary>
    Friend Function Fila(ByVal sql As String, ByVal ParamArray valores() As Object) As DataRow
        ' Queries the exchange side.
        Dim dt As DataTable = Ayuda.Tabla(True, sql, valores)
        ' Asserting the count first makes an empty result fail as an assertion instead of an index
        ' error on Rows(0).
        Assert.Equal(1, dt.Rows.Count)
        Return dt.Rows(0)
    End Function

    Friend Function Cuenta(ByVal tabla As String) As Integer
        ' The table name is concatenated into the SQL, so callers pass only fixed table names.
        Return CInt(Ayuda.Tabla(True, "SELECT count(*) FROM " & tabla).Rows(0)(0))
    End Function

    Friend Function Carpeta() As String
        ' CodigoAJ.xml is read from the folder of the assembly that holds MDIStock.
        Return Path.GetDirectoryName(GetType(MDIStock).Assembly.Location)
    End Function

    ''' <summary>Opens the main window as Main does after the login and clicks a menu item.</summary>
    Friend Function Abrir(Of T As Form)(ByVal menu As Func(Of MDIStock, ToolStripMenuItem)) As T
        ' Closing any earlier window first means MdiChildren below can only hold the child opened
        ' by this click.
        CerrarMDI()
        Principal.MDI = New MDIStock
        Principal.MDI.Show()
        menu(Principal.MDI).PerformClick()
        ' Lets the click's queued window messages run so the child form is present before it is
        ' looked up.
        Application.DoEvents()
        ' Single fails when the menu opened no form of type T or opened more than one.
        Return Principal.MDI.MdiChildren.OfType(Of T).Single()
    End Function

    Friend Sub CerrarMDI()
        ' A test may already have closed the window, so IsDisposed is checked to avoid closing it
        ' twice.
        If Principal.MDI IsNot Nothing AndAlso Not Principal.MDI.IsDisposed Then Principal.MDI.Close()
    End Sub

End Module

''' <summary>Writes CodigoAJ.xml next to the program and puts the shipped file back on Dispose.</summary>
Friend Class CodigoAJ
    Implements IDisposable

    Private ReadOnly ruta As String = Path.Combine(Exportacion.Carpeta(), "CodigoAJ.xml")
    Private ReadOnly original As String

    Public Sub New(ByVal ParamArray claves() As String)
        ' The shipped file is read before anything is written, so a missing file throws here and
        ' nothing is left changed.
        original = File.ReadAllText(ruta)
        ' Each "number=code" pair becomes an add element with key SUCURSAL-number. "148=6" gives
        ' key SUCURSAL-148 and value 6, the CODEMPRESA the transaction rows carry. A pair without
        ' "=" fails on Split(...)(1).
        File.WriteAllText(ruta, "<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf & "<codigos>" &
            String.Concat(claves.Select(Function(c) "<add key=""SUCURSAL-" & c.Split("="c)(0) & """ value=""" & c.Split("="c)(1) & """ />")) & "</codigos>")
    End Sub

    Public Function Texto() As String
        ' Reads the file as it stands now, after a screen may have rewritten it.
        Return File.ReadAllText(ruta)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Restores the text saved in the constructor, also after a failed assertion, because the
        ' tests dispose it through Using.
        File.WriteAllText(ruta, original)
    End Sub

End Class

Public Class ExportarDatosBaseTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Each test opens its own main window, so it is closed here and is not carried into the
        ' next test.
        Exportacion.CerrarMDI()
    End Sub

    <Fact>
    Public Sub ElInicioExportaProductosClientesFacturasYLineasSinDuplicar()
        ' The sales are dated yesterday, which is the day the unattended start exports.
        Exportacion.Fuente(Today.AddDays(-1))
        Using aj As New CodigoAJ("148=6"), m As New Mensajes
            ' Running the start twice checks that the second run updates rows and does not insert
            ' them again.
            Exportacion.Arranque()
            Exportacion.Arranque()
            ' No message at all is expected; Mensajes gathers whatever texts the screens would
            ' show.
            Assert.Empty(m.Textos)
        End Using
        Dim p As DataRow = Exportacion.Fila("SELECT * FROM PRODUCTO WHERE ID_PRODUCTO = 1")
        Assert.Equal("GASEOSA COLA", p("NOMBRE"))
        Assert.Equal(5000.0, CDbl(p("PRECIO_COMPRA")))
        Assert.Equal(100, CInt(p("CANTIDAD")))
        Assert.Equal("GASEOSAS", CStr(p("LINEA")).Trim)
        Dim c As DataRow = Exportacion.Fila("SELECT * FROM CLIENTE")
        Assert.Equal("DESPENSA SAN JOSE", c("NOMBRE"))
        Assert.Equal("1234567-8", c("RUC"))
        ' The source phone "021 111-111" arrives with the space and the hyphen stripped.
        Assert.Equal("021111111", c("TELEFONO"))
        Assert.Equal("BUEN CLIENTE", c("OBSERVACIONES"))
        Dim f As DataRow = Exportacion.Fila("SELECT * FROM FACTURA WHERE NRO_FACTURA = 1001")
        Assert.Equal(1, CInt(f("ID_FACTURA")))
        ' 145200 is taken from the sale header: 136000 gravada + 13600 IVA - 4400 discount.
        Assert.Equal(145200.0, CDbl(f("TOTAL")))
        Assert.Equal(13600.0, CDbl(f("IVA")))
        Assert.Equal(1, CInt(f("ESTADO")))
        ' Source estado 1 (annulled) arrives as 4.
        Assert.Equal(4, CInt(Exportacion.Fila("SELECT ESTADO FROM FACTURA WHERE NRO_FACTURA = 1002")(0)))
        Dim l As DataRow = Exportacion.Fila("SELECT * FROM FACTURA_DETALLE WHERE ID_FACTURA = 1 AND ID_PRODUCTO = 2")
        Assert.Equal(5D, CDec(l("CANTIDAD")))
        Assert.Equal(8800.0, CDbl(l("PRECIO")))
        Assert.Equal(10.0, CDbl(l("DESCUENTO")))
        ' 5 x 8800 = 44000 with the 10% discount off, giving 39600.
        Assert.Equal(39600.0, CDbl(l("TOTAL")))
        Assert.Equal(110000.0, CDbl(Exportacion.Fila("SELECT TOTAL FROM FACTURA_DETALLE WHERE ID_FACTURA = 1 AND ID_PRODUCTO = 1")(0)))
        ' Expected counts: 2 products, 1 customer, 2 invoices (1001 and 1002) and 3 lines (2 for
        ' 1001 and 1 for 1002), unchanged after the second run.
        Assert.Equal({2, 1, 2, 3}, {"PRODUCTO", "CLIENTE", "FACTURA", "FACTURA_DETALLE"}.Select(AddressOf Exportacion.Cuenta).ToArray())
    End Sub

    <Fact>
    Public Sub ElMenuExportaConLaBarraEnCuatroPasos()
        Exportacion.Fuente(Today.AddDays(-1))
        Using aj As New CodigoAJ("148=6"), m As New Mensajes
            Dim pantalla As ExportarDatosBase = Exportacion.Abrir(Of ExportarDatosBase)(Function(mdi) mdi.mnuExportarDatosBase)
            ' With no option ticked, the first click only warns and exports nothing.
            pantalla.btnExportar.PerformClick()
            Assert.Contains("No ha seleccionado ninguna opción", m.Textos.Last)
            Assert.Equal(0, Exportacion.Cuenta("PRODUCTO"))
            ' Ticks the options, so the second click runs the export.
            pantalla.btnMarcar.PerformClick()
            pantalla.btnExportar.PerformClick()
            Assert.Equal("Se han exportado los datos base con éxito.", m.Textos.Last)
            ' The progress bar stands at 4 once the run has finished.
            Assert.Equal(4, pantalla.ProgressBar1.Value)
        End Using
        Assert.Equal({2, 1, 2, 3}, {"PRODUCTO", "CLIENTE", "FACTURA", "FACTURA_DETALLE"}.Select(AddressOf Exportacion.Cuenta).ToArray())
    End Sub

    <Fact>
    Public Sub UnaSegundaExportacionActualizaCadaClienteConSuTrabajador()
        Exportacion.Fuente(Today.AddDays(-1))
        ' Seller 7 is the worker of that name. Customer 99 shares the RUC of customer 1.
        Ayuda.Ejecutar(False, "UPDATE VENDEDOR SET CODVENDEDOR = 7")
        Ayuda.Ejecutar(False, "UPDATE VENTAS SET CODVENDEDOR = 7")
        Ayuda.Ejecutar(False, "UPDATE CLIENTES SET DIRECCION = NULL, EMAIL = NULL")
        Ayuda.Vaciar(True, "TRABAJADOR")
        ' Worker 7 carries the seller's name, which is what the export links customers and
        ' invoices to.
        Ayuda.Ejecutar(True, "INSERT INTO TRABAJADOR (ID_TRABAJADOR, NOMBRE) VALUES (1, 'OFICINA'), (7, 'JUAN PEREZ')")
        ' Customer 99 already exists in the exchange database with customer 1's RUC and must stay
        ' untouched.
        Ayuda.Ejecutar(True, "INSERT INTO CLIENTE (ID_CLIENTE, NOMBRE, RUC, DIRECCION) VALUES (99, 'OTRO', '1234567-8', 'OTRA CALLE')")
        Using aj As New CodigoAJ("148=6"), m As New Mensajes
            Exportacion.Arranque()
            Exportacion.Arranque()
            Assert.Empty(m.Textos)
        End Using
        ' Rows come back ordered by ID_CLIENTE (1, then 99). Customer 1's NULL address arrives as
        ' an empty string, and customer 99 keeps its own address, so rows are matched by ID and
        ' not by RUC.
        Assert.Equal({"", "OTRA CALLE"}, Ayuda.Tabla(True, "SELECT DIRECCION FROM CLIENTE ORDER BY ID_CLIENTE").Rows.Cast(Of DataRow).Select(Function(r) r(0)).ToArray())
        Assert.Equal(7, CInt(Exportacion.Fila("SELECT FK_TRABAJADOR FROM CLIENTE WHERE ID_CLIENTE = 1")(0)))
        Assert.Equal(7, CInt(Exportacion.Fila("SELECT FK_TRABAJADOR FROM FACTURA WHERE NRO_FACTURA = 1001")(0)))
        ' The update keeps the empty image and the sale price is the price list's.
        Dim p As DataRow = Exportacion.Fila("SELECT URL_IMAGEN, PRECIO_VENTA FROM PRODUCTO WHERE ID_PRODUCTO = 1")
        Assert.Equal({"", "11000"}, {p(0).ToString, CDbl(p(1)).ToString})
    End Sub

    <Fact>
    Public Sub UnaFacturaQueNoSeGrabaSeAvisa()
        Exportacion.Fuente(Today.AddDays(-1))
        ' Occupies ID_FACTURA 1, which sale 1001 would take, so its insert cannot succeed.
        Ayuda.Ejecutar(True, "INSERT INTO FACTURA (ID_FACTURA, NRO_FACTURA) VALUES (1, 555)")
        Using aj As New CodigoAJ("148=6"), m As New Mensajes
            Exportacion.Arranque()
            ' The failure is reported in exactly one message.
            Assert.Single(m.Textos)
        End Using
        ' Sale 1001 is not written under another ID.
        Assert.Equal(0, Ayuda.Tabla(True, "SELECT * FROM FACTURA WHERE NRO_FACTURA = 1001").Rows.Count)
    End Sub

    <Fact>
    Public Sub LosProductosSonLosDeLaFamiliaDadaAunSinCodigoDeBarras()
        Exportacion.Fuente(Today.AddDays(-1))
        Ayuda.Ejecutar(False, "INSERT INTO FAMILIA (CODFAMILIA, CODEMPRESA, DESFAMILIA, NUMFAMILIA) VALUES (3, 1, 'LACTEOS', '3')")
        ' Product 2 moves to the new family and loses its barcode and commission, so the export
        ' must still take it.
        Ayuda.Ejecutar(False, "UPDATE PRODUCTOS SET CODFAMILIA = 3, CODIGOBARRA = NULL, PORCENCOMI = NULL WHERE CODPRODUCTO = 2")
        Dim codigos As New DataTable
        ' The branch-to-company map is passed in directly as a table, without the XML file or a
        ' screen.
        codigos.Columns.Add("CODSUCURSAL") : codigos.Columns.Add("CODEMPRESA")
        codigos.Rows.Add("148", "6")
        Using m As New Mensajes
            Assert.True(New SentExportar.Exportar().Exportar_PRODUCTOS(1, codigos, "3"))
            Assert.Empty(m.Textos)
        End Using
        ' Fila also asserts that product 2 is the only product written.
        Assert.Equal("GASEOSA NARANJA", Exportacion.Fila("SELECT NOMBRE FROM PRODUCTO")(0))
    End Sub

    <Fact>
    Public Sub UnaSucursalSinCodigoNoExportaNada()
        Exportacion.Fuente(Today.AddDays(-1))
        ' The file has a code only for branch 999, so branch 148 has none.
        Using aj As New CodigoAJ("999=6"), m As New Mensajes
            Dim pantalla As ExportarDatosBase = Exportacion.Abrir(Of ExportarDatosBase)(Function(mdi) mdi.mnuExportarDatosBase)
            pantalla.btnMarcar.PerformClick()
            pantalla.btnExportar.PerformClick()
            ' Both texts appear in this order: the missing-code notice and then the general error.
            Assert.Equal({"No existen códigos para las sucursales.", "Ha ocurrido un error. Intente de nuevo."}, m.Textos.ToArray())
            Assert.Equal(0, pantalla.ProgressBar1.Value)
        End Using
        ' Neither products nor invoices are written once the branch codes are missing.
        Assert.Equal(0, Exportacion.Cuenta("PRODUCTO") + Exportacion.Cuenta("FACTURA"))
    End Sub

    <Fact>
    Public Sub EmpresaSucursalAgregaEditaYGuardaCodigoAJAlCerrar()
        Exportacion.Fuente(Today.AddDays(-1))
        Using archivo As New CodigoAJ("1=6")
            Dim pantalla As EmpresaSucursal = Exportacion.Abrir(Of EmpresaSucursal)(Function(mdi) mdi.mnuEmpresaSucursal)
            For Each par As String() In {New String() {"148", "7"}, New String() {"148", "6"}, New String() {"999", "5"}}
                ' Each box gets the focus before its text is set, in the order a user would type.
                pantalla.TextBox1.Focus()
                pantalla.TextBox1.Text = par(0)
                pantalla.TextBox2.Focus()
                pantalla.TextBox2.Text = par(1)
                pantalla.Button1.PerformClick()
            Next
            ' The file is checked only after Close.
            pantalla.Close()
            Dim doc As New Xml.XmlDocument
            doc.LoadXml(archivo.Texto())
            Dim claves = doc("codigos").ChildNodes.Cast(Of Xml.XmlNode).Select(Function(n) n.Attributes("key").Value & "=" & n.Attributes("value").Value)
            ' 148 was added as 7 and then edited to 6; 999 is no branch and is refused.
            Assert.Equal({"SUCURSAL-1=6", "SUCURSAL-148=6"}, claves.ToArray())
        End Using
    End Sub

End Class

Public Class ExportarTransaccionesTests
    Implements IDisposable

    ''' <summary>
    ''' The fixed day matches the "15/01/2025" text typed into the date boxes.
    ''' </summary>
    Private Shared ReadOnly Dia As New Date(2025, 1, 15)

    Public Sub Dispose() Implements IDisposable.Dispose
        Exportacion.CerrarMDI()
    End Sub

    ''' <summary>Gestion from the menu on desde (and hasta with the range box); returns its messages.</summary>
    Private Function Gestion(ByVal desde As String, Optional ByVal hasta As String = Nothing) As List(Of String)
        Using m As New Mensajes
            Dim pantalla As ExportarTransaccionesGestion = Exportacion.Abrir(Of ExportarTransaccionesGestion)(Function(mdi) mdi.mnuExportarTransaccionesGestion)
            ' Dates are typed as day/month/year text.
            pantalla.Fecha1.Text = desde
            If hasta IsNot Nothing Then
                ' Ticking the box is what makes the screen use Fecha2 as the end of a range.
                pantalla.CheckBox1.Checked = True
                pantalla.Fecha2.Text = hasta
            End If
            pantalla.btnExportar.PerformClick()
            ' Mensajes collects the texts shown during the click, and they are returned for the
            ' caller to check.
            Return m.Textos
        End Using
    End Function

    <Fact>
    Public Sub GestionExportaLaVentaConSusLineasYTotales()
        Exportacion.Fuente(Dia)
        Using aj As New CodigoAJ("148=6")
            ' Exactly one message, the success text, is expected.
            Assert.Equal({"Se han exportado las transacciones con éxito."}, Gestion("15/01/2025").ToArray())
        End Using
        Dim v As DataRow = Exportacion.Fila("SELECT * FROM TRANSACCIONVENTA WHERE NROFACTURA = 1001")
        ' 6 comes from CodigoAJ, 500 from NUMCLIENTE, 4 from NUMDIVISION and 21 from the seller's
        ' PUNTOEXPEDISION '021' read as a number.
        Assert.Equal({6D, 500D, 21D, 4D, 10D, 5D}, {"CODEMPRESA", "NROCUENTA", "CODVENDEDOR", "CODDIVISION", "CODAGENCIA", "CODDEPOSITO"}.Select(Function(c) CDec(v(c))).ToArray())
        Assert.Equal(Dia, CDate(v("FECHAOPERACION")))
        ' The totals are taken from the lines: 110000 + 44000 = 154000 gross, IVA 154000 / 11 =
        ' 14000, net 140000, and discount 4400 (10% of 44000).
        Assert.Equal({154000D, 14000D, 140000D, 4400D}, {"MONTOTOTAL", "MONTOIVA", "MONTONETOIVA", "MONTODESCUENTO"}.Select(Function(c) CDec(v(c))).ToArray())
        Dim l As DataRow = Exportacion.Fila("SELECT * FROM DETALLETRANSACCIONVENTA WHERE NROFACTURA = 1001 AND NROARTICULO = 10002")
        ' For product 2: net price 8800 x 0.9 = 7920; total 5 x 8800 = 44000, of which 4000 is IVA
        ' (44000 / 11) and 40000 is net; the discount is 10% of 44000 = 4400; regimen 10 matches
        ' the 10% IVA; list 3 is NUMLISTA '3'.
        Assert.Equal({8800D, 10D, 5D, 5D, 7920D, 44000D, 4000D, 40000D, 10D, 4400D, 3D},
            {"PRECIO", "CODREGIMEN", "CANTIDADFACTURADA", "CANTIDADPEDIDA", "PRECIONETO", "MONTOTOTAL", "MONTOIVA", "MONTONETOIVA", "PORCDESCUENTODETALLE", "MONTODESCUENTO", "NROLISTAPRECIO"}.Select(Function(c) CDec(l(c))).ToArray())
        ' Two lines, one for each product of sale 1001.
        Assert.Equal(2, Ayuda.Tabla(True, "SELECT * FROM DETALLETRANSACCIONVENTA WHERE NROFACTURA = 1001").Rows.Count)
    End Sub

    <Fact>
    Public Sub GestionExportaLaAnulacion()
        Exportacion.Fuente(Dia)
        Using aj As New CodigoAJ("148=6")
            Gestion("15/01/2025")
        End Using
        Dim a As DataRow = Exportacion.Fila("SELECT * FROM ANULACION")
        ' Annulled sale 1002: 2 x 11000 = 22000, split into 2000 IVA and 20000 net.
        Assert.Equal({6D, 1002D, 500D, 10D, 5D, 22000D, 2000D, 20000D}, {"CODEMPRESA", "NROFACTURA", "NROCUENTA", "CODAGENCIA", "CODDEPOSITO", "MONTOTOTAL", "MONTOIVA", "MONTONETOIVA"}.Select(Function(c) CDec(a(c))).ToArray())
        Dim l As DataRow = Exportacion.Fila("SELECT * FROM DETALLEANULACION")
        Assert.Equal({1002D, 10001D, 11000D, 2D, 22000D}, {"NROFACTURA", "NROARTICULO", "PRECIO", "CANTIDAD", "MONTOTOTAL"}.Select(Function(c) CDec(l(c))).ToArray())
    End Sub

    <Fact>
    Public Sub GestionExportaLaDevolucionConSuCotizacion()
        Exportacion.Fuente(Dia)
        ' Product 1 stands on a second line of the sale: its 3 returned units still count once.
        Ayuda.Ejecutar(False, "INSERT INTO VENTASDETALLE (CODVENTA, CODPRODUCTO, CODSUCURSAL, CANTIDADVENTA, [DESC], IVA, PRECIOVENTABRUTO) VALUES (1, 1, 149, 1, 0, 10, 11000)")
        Using aj As New CodigoAJ("148=6")
            Gestion("15/01/2025")
        End Using
        Dim d As DataRow = Exportacion.Fila("SELECT * FROM DEVOLUCION")
        ' 3 x 11000 = 33000, split into 3000 IVA and 30000 net. The extra sale line must not
        ' double the returned amount.
        Assert.Equal({6D, 7001D, 500D, 10D, 5D, 33000D, 3000D, 30000D}, {"CODEMPRESA", "NROCOMPROBANTE", "NROCUENTA", "CODAGENCIA", "CODDEPOSITO", "MONTOTOTAL", "MONTOIVA", "MONTONETOIVA"}.Select(Function(c) CDec(d(c))).ToArray())
        Assert.Equal(Dia, CDate(d("FECHAOPERACION")))
        Dim l As DataRow = Exportacion.Fila("SELECT * FROM DETALLEDEVOLUCION")
        Assert.Equal({1001D, 10001D, 11000D, 3D}, {"NROFACTURA", "NROARTICULO", "PRECIO", "CANTIDADDEVUELTA"}.Select(Function(c) CDec(l(c))).ToArray())
        Dim cot As DataRow = Exportacion.Fila("SELECT * FROM COTIZACION")
        Assert.Equal(Dia, CDate(cot("FECHACAMBIO")))
        ' A single exchange rate of 1 is written for the day of the return.
        Assert.Equal(1D, CDec(cot("MONTOCAMBIO")))
    End Sub

    <Fact>
    Public Sub GestionDeOtraAgenciaUsaSuNumeroComoDeposito()
        Exportacion.Fuente(Dia)
        ' Branch 20 has depot 21 under it, like 148 and 149.
        Ayuda.Ejecutar(False, "INSERT INTO SUCURSAL (CODSUCURSAL, CODSUCURSALPERTENECE, CODEMPRESA, DESSUCURSAL, NUMSUCURSAL) VALUES (20, NULL, 1, 'CASA 20', '20'), (21, 20, 1, 'DEPOSITO 21', '21')")
        Exportacion.Pedido(2, 9002, 20, Dia, {1, 1})
        Exportacion.Venta(3, 1003, 20, 0, Dia, 2)
        Ayuda.Ejecutar(False, "INSERT INTO VENTASDETALLE (CODVENTA, CODPRODUCTO, CODSUCURSAL, CANTIDADVENTA, [DESC], IVA, PRECIOVENTABRUTO) VALUES (3, 1, 21, 1, 0, 10, 11000)")
        Ayuda.Ejecutar(False, "INSERT INTO DEVOLUCION (CODDEVOLUCION, CODEMPRESA, CODCLIENTE, CODMONEDA, CODSUCURSAL, CODVENTA, FECHADEVOLUCION, NUMDEVOLUCION, " &
            "TOTALEXENTA, TOTALGRAVADA, TOTALIVA) VALUES (2, 1, 1, 1, 21, 3, @p0, '7002', 0, 10000, 1000)", Dia)
        Ayuda.Ejecutar(False, "INSERT INTO DEVOLUCIONDETALLE (CODDEVOLUCION, CODPRODUCTO, CANTIDADDEVUELTA, IVA, PRECIOBRUTO) VALUES (2, 1, 1, 10, 11000)")
        Using aj As New CodigoAJ("20=6")
            Gestion("15/01/2025")
        End Using
        ' For agency 20 both fields hold the branch number 20, unlike the 10 and 5 that branch 148
        ' gets.
        Assert.Equal({20D, 20D}, {"CODAGENCIA", "CODDEPOSITO"}.Select(Function(c) CDec(Exportacion.Fila("SELECT * FROM TRANSACCIONVENTA WHERE NROFACTURA = 1003")(c))).ToArray())
        Assert.Equal({20D, 20D}, {"CODAGENCIA", "CODDEPOSITO"}.Select(Function(c) CDec(Exportacion.Fila("SELECT * FROM DEVOLUCION WHERE NROCOMPROBANTE = 7002")(c))).ToArray())
    End Sub

    <Fact>
    Public Sub GestionFiltraUnaFechaOUnRango()
        Exportacion.Fuente(Dia)
        ' Sales 1003 (1 February) and 1004 (20 February) lie outside the fixture's 15 January, so
        ' the date filter can be checked.
        Exportacion.Pedido(2, 9002, 148, New Date(2025, 2, 1), {1, 1})
        Exportacion.Venta(3, 1003, 148, 0, New Date(2025, 2, 1), 2)
        Exportacion.Venta(4, 1004, 148, 0, New Date(2025, 2, 20), 2)
        For Each v As Integer In {3, 4}
            Ayuda.Ejecutar(False, "INSERT INTO VENTASDETALLE (CODVENTA, CODPRODUCTO, CODSUCURSAL, CANTIDADVENTA, [DESC], IVA, PRECIOVENTABRUTO) VALUES (@p0, 1, 149, 1, 0, 10, 11000)", v)
        Next
        Dim facturas = Function() Ayuda.Tabla(True, "SELECT NROFACTURA FROM TRANSACCIONVENTA ORDER BY 1").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray()
        Using aj As New CodigoAJ("148=6")
            ' A single date exports only 1003. The return is dated 15 January, so it is not
            ' exported.
            Gestion("01/02/2025")
            Assert.Equal({1003}, facturas())
            Assert.Equal(0, Exportacion.Cuenta("DEVOLUCION"))
            ' 15/01 to 01/02 is a valid range although "15/01" sorts after "01/02" as text.
            Assert.Equal({"Se han exportado las transacciones con éxito."}, Gestion("15/01/2025", "01/02/2025").ToArray())
            Assert.Equal({1001, 1002, 1003}, facturas())
            Assert.Equal(1, Exportacion.Cuenta("DEVOLUCION"))
            ' A reversed range is refused with its own message and leaves the exported rows as
            ' they were.
            Assert.Equal({"La fecha Desde no puede ser mayor a la fecha Hasta."}, Gestion("20/02/2025", "01/02/2025").ToArray())
            Assert.Equal({1001, 1002, 1003}, facturas())
        End Using
    End Sub

    <Fact>
    Public Sub MovilExportaLosPedidosDelRango()
        Exportacion.Fuente(Dia)
        ' Order 9002 lies inside the range below, and order 9003 (20 February) lies past its end.
        Exportacion.Pedido(2, 9002, 148, New Date(2025, 2, 1), {2, 3})
        Exportacion.Pedido(3, 9003, 148, New Date(2025, 2, 20), {1, 1})
        Using aj As New CodigoAJ("148=6"), m As New Mensajes
            Dim pantalla As ExportarTransaccionesMovil = Exportacion.Abrir(Of ExportarTransaccionesMovil)(Function(mdi) mdi.mnuExportarTransaccionesMovil)
            pantalla.Fecha1.Text = "15/01/2025"
            pantalla.CheckBox1.Checked = True
            pantalla.Fecha2.Text = "01/02/2025"
            pantalla.btnExportar.PerformClick()
            Assert.Equal({"Se han exportado las transacciones con éxito."}, m.Textos.ToArray())
        End Using
        ' Orders are written with NROFACTURA NULL; 9003 is outside the range and is left out.
        Assert.Equal({9001, 9002}, Ayuda.Tabla(True, "SELECT NROPEDIDO FROM TRANSACCIONVENTA WHERE NROFACTURA IS NULL ORDER BY 1").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray())
        Dim p As DataRow = Exportacion.Fila("SELECT * FROM TRANSACCIONVENTA WHERE NROPEDIDO = 9001")
        ' Orders carry no discount, so the totals are simply 154000 gross, 14000 IVA and 140000
        ' net.
        Assert.Equal({6D, 500D, 21D, 10D, 5D, 154000D, 14000D, 140000D}, {"CODEMPRESA", "NROCUENTA", "CODVENDEDOR", "CODAGENCIA", "CODDEPOSITO", "MONTOTOTAL", "MONTOIVA", "MONTONETOIVA"}.Select(Function(c) CDec(p(c))).ToArray())
        Dim l As DataRow = Exportacion.Fila("SELECT * FROM DETALLETRANSACCIONVENTA WHERE NROPEDIDO = 9001 AND NROARTICULO = 10002")
        ' Taken from the order line {2, 5}: 5 x 8800 = 44000.
        Assert.Equal({8800D, 5D, 44000D, 4000D, 40000D, 3D}, {"PRECIO", "CANTIDADPEDIDA", "MONTOTOTAL", "MONTOIVA", "MONTONETOIVA", "NROLISTAPRECIO"}.Select(Function(c) CDec(l(c))).ToArray())
    End Sub

    <Fact>
    Public Sub UnaVentaQueFallaQuedaEnSuArchivoDeError()
        Exportacion.Fuente(Dia)
        ' Branch 1, numbered 40000, is past the target's agency codes, so its sale cannot be written.
        Ayuda.Ejecutar(False, "UPDATE SUCURSAL SET NUMSUCURSAL = '40000' WHERE CODSUCURSAL = 1")
        Exportacion.Pedido(2, 9002, 1, Dia, {1, 1})
        Exportacion.Venta(3, 1003, 1, 0, Dia, 2)
        Ayuda.Ejecutar(False, "INSERT INTO VENTASDETALLE (CODVENTA, CODPRODUCTO, CODSUCURSAL, CANTIDADVENTA, [DESC], IVA, PRECIOVENTABRUTO) VALUES (3, 1, 1, 1, 0, 10, 11000)")
        ' Error files are written to a Reg_Error folder beside the export assembly.
        Dim errores As String = Path.Combine(Path.GetDirectoryName(GetType(SentExportar.Exportar).Assembly.Location), "Reg_Error")
        ' Old error files are deleted, so that Single below finds only the file of this run.
        For Each f As String In Directory.GetFiles(errores, "ErrorInsercion*.txt")
            File.Delete(f)
        Next
        ' The key is the branch number 40000, not its CODSUCURSAL 1.
        Using aj As New CodigoAJ("40000=6")
            ' The screen still reports success; the failed row is only logged to a file.
            Assert.Equal({"Se han exportado las transacciones con éxito."}, Gestion("15/01/2025").ToArray())
        End Using
        Assert.Equal(0, Exportacion.Cuenta("TRANSACCIONVENTA"))
        Dim archivo As String = Directory.GetFiles(errores, "ErrorInsercionTransaccionVenta_*.txt").Single()
        Dim texto As String = File.ReadAllText(archivo)
        ' The file may start with a byte order mark, which is trimmed before the prefix is
        ' checked.
        Assert.StartsWith("TRANSACCIONVENTA;", texto.TrimStart(ChrW(&HFEFF)))
        Assert.Contains("Factura: 1003;", texto)
        Assert.Contains("Articulo: 10001;", texto)
    End Sub

End Class
