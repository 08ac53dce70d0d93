''' <summary>
''' TalnoTec.Informes as a caller uses it: New, empCodigo/empDescripcion as Principal sets them, then
''' one report call; the INFORME DataSet (DsInforme.xsd) comes back with Cabecera and Detalle.
''' </summary>
Public Class InformesTests

    ''' <summary>
    ''' Runs the statement through Ejecutar with False as its first argument, the same flag the seed
    ''' and Vaciar calls below pass, so every insert in this class reaches one connection.
    ''' </summary>
    Private Shared Sub E(ByVal sql As String)
        Ejecutar(False, sql)
    End Sub

    ''' <summary>Company 1 and the catalog rows the reports join.</summary>
    Private Shared Sub Base()
        ' The table list puts each detail table ahead of its header (VENTASDETALLE before VENTAS,
        ' OTPROBLEMADETALLE before OTCABECERA, and so on) and the catalogs last; keep that
        ' relative order when adding a table.
        Empresa("AUDITORIATABLAS", "MODULOUSUARIO", "MODULOS", "SISTEMAS", "USUARIO", "INVENTARIODETALLE", "INVENTARIO", "VENTASDETALLE", "VENTAS", _
                "COMPRASDETALLE", "COMPRAS", "DEVOLUCIONDETALLE", "DEVOLUCION", "OTPROBLEMADETALLE", "OTCABECERA", "OTTECNICO", "OTPEDIDODETALLE", "OTPEDIDOCABECERA", "OTDEVOLUCIONDETALLE", _
                "OTDEVOLUCIONCABECERA", "TRANSFERENCIASDETALLE", "TRANFERENCIA", "ORDENCOMPRADETALLE", "ORDENCOMPRA", "PRODUCTOS", "COTIZACION", "MONEDA", "TIPOCOMPROBANTE", "SUCURSAL", _
                "CLIENTES", "VENDEDOR", "PROVEEDOR")
        ' NUMMONEDA is text ('1', '2', '10'), so sorting it as a number and sorting it as text
        ' give different orders, which the catalog test relies on.
        E("INSERT INTO MONEDA (CODMONEDA, CODEMPRESA, NUMMONEDA, DESMONEDA, SIMBOLO, DECIMALES, PRIORIDAD) VALUES (1, 1, '1', 'GUARANIES', 'Gs', 0, 1), (2, 1, '2', 'DOLARES', 'US$', 1, 0), (3, 1, '10', 'EUROS', 'E', 1, 0)")
        ' Currency 2 gets two rates, January (7000 sale) and March (7500 sale); reports that
        ' convert dollars use the March row, as the inventory test shows.
        E("INSERT INTO COTIZACION (CODEMPRESA, CODMONEDA, FACTORCOBRO, FACTORVENTA, FECHAMOVIMIENTO) VALUES (1, 2, 6900, 7000, '20240101'), (1, 2, 7400, 7500, '20240301')")
        E("INSERT INTO SUCURSAL (CODSUCURSAL, CODEMPRESA, NUMSUCURSAL, DESSUCURSAL) VALUES (1, 1, '1', 'CASA CENTRAL'), (2, 1, '2', 'DEPOSITO')")
        E("INSERT INTO TIPOCOMPROBANTE (CODCOMPROBANTE, CODEMPRESA, NUMTIPOCOMPRO, DESCOMPROBANTE) VALUES (1, 1, '1', 'FACTURA'), (2, 1, '2', 'TRANSFERENCIA'), " & _
          "(3, 1, '3', 'ORDEN DE TRABAJO'), (4, 1, '4', 'PEDIDO'), (5, 1, '5', 'DEVOLUCION'), (6, 1, '6', 'INVENTARIO')")
        ' TORNILLO costs 10 in currency 2 (dollars) and TUERCA 500 in currency 1, so converted and
        ' unconverted amounts can be told apart.
        E("INSERT INTO PRODUCTOS (CODPRODUCTO, CODEMPRESA, CODIGOBARRA, DESPRODUCTO, CODMONEDA, ULTIMOCOSTO) VALUES (1, 1, '111', 'TORNILLO', 2, 10), (2, 1, '222', 'TUERCA', 1, 500)")
        E("INSERT INTO CLIENTES (CODCLIENTE, CODEMPRESA, NUMCLIENTE, APELLIDO, NOMBRE, TELEFONO, ESTADO) VALUES (1, 1, 'C1', 'PEREZ', 'JUAN', '021 555', 0)")
        E("INSERT INTO VENDEDOR (CODVENDEDOR, CODEMPRESA, NUMVENDEDOR, DESVENDEDOR) VALUES (1, 1, 'V1', 'ANA')")
        E("INSERT INTO PROVEEDOR (CODPROVEEDOR, CODEMPRESA, NUMPROVEEDOR, APELLIDO, NOMBRE) VALUES (1, 1, 'P1', 'ACME', 'SA')")
        E("INSERT INTO OTTECNICO (CODTECNICO, CODEMPRESA, NUMTECNICO, DESTECNICO) VALUES (1, 1, 'T1', 'TECNICO UNO')")
    End Sub

    ''' <summary>A work order under warranty (its ESTADO 1; the client's ESTADO is 0), a material request and a return.</summary>
    Private Shared Sub OrdenTrabajo()
        ' FECHAMOVIMIENTO (01/02) and FECHAPROCESO (05/02) differ so the report's date-type
        ' argument can be checked; NUMOT 9 is what the printed order shows as Numero1.
        E("INSERT INTO OTCABECERA (CODOT, CODEMPRESA, CODCLIENTE, CODCOMPROBANTE, CODSUCURSAL, CODTECNICO, ESTADO, FECHAMOVIMIENTO, FECHAPROCESO, NUMOT, MARCA, MODELO, ESN, OBSERVACION) " & _
          "VALUES (1, 1, 1, 3, 1, 1, 1, '20240201', '20240205', 9, 'NOKIA', '1100', '123', 'URGENTE')")
        E("INSERT INTO OTPROBLEMADETALLE (CODDETALLE, CODOT, DESCRIPCION) VALUES (1, 1, 'NO ENCIENDE')")
        ' The material request carries CODCOMPROBANTE 4 and number 'P7', which the return report
        ' joins as "4 - P7".
        E("INSERT INTO OTPEDIDOCABECERA (CODOTPEDIDO, CODEMPRESA, CODCOMPROBANTE, CODMONEDA, CODOT, CODSUCURSAL, CODTECNICO, COTIZACION1, FECHAMOV, NUMOTPEDIDO) VALUES (1, 1, 4, 1, 1, 1, 1, 1, '20240202', 'P7')")
        E("INSERT INTO OTPEDIDODETALLE (CODOTPEDIDO, CODPRODUCTO, CANTIDAD, COSTOPP, COSTOULTIMO) VALUES (1, 2, 2, 500, 500)")
        E("INSERT INTO OTDEVOLUCIONCABECERA (CODOTDEVOLUCION, CODEMPRESA, CODCOMPROBANTE, CODMONEDA, CODOTPEDIDO, CODSUCURSAL, COTIZACION1, FECHAMOVIMIENTO, NUMOTDEVOLUCION) VALUES (1, 1, 5, 1, 1, 1, 1, '20240203', 'D3')")
        E("INSERT INTO OTDEVOLUCIONDETALLE (CODOTDEVOLUCION, CODPRODUCTO, CANTIDAD, COSTOPP, COSTOULTIMO) VALUES (1, 2, 1, 500, 500)")
    End Sub

    ''' <summary>
    ''' Builds a report object set to company 1, with "DISTRIBUIDORA" as the name the reports place
    ''' in Cabecera.
    ''' </summary>
    Private Shared Function Nuevo() As TalnoTec.Informes
        Dim inf As New TalnoTec.Informes
        inf.empCodigo = 1
        inf.empDescripcion = "DISTRIBUIDORA"
        Return inf
    End Function

    ''' <summary>
    ''' Projects one column of a result table into an array in row order, so an assertion against it
    ''' checks both the values and the sort the report applied; the table defaults to Detalle.
    ''' </summary>
    Private Shared Function Col(ByVal ds As DataSet, ByVal campo As String, Optional ByVal tabla As String = "Detalle") As Object()
        Return ds.Tables(tabla).Rows.Cast(Of DataRow).Select(Function(r) r(campo)).ToArray()
    End Function

    ''' <summary>
    ''' Reads one field of Detalle, from the first row unless a row index is given.
    ''' </summary>
    Private Shared Function Det(ByVal ds As DataSet, ByVal campo As String, Optional ByVal fila As Integer = 0) As Object
        Return ds.Tables("Detalle").Rows(fila)(campo)
    End Function

    Private Shared ReadOnly V As String() = Enumerable.Repeat("", 20).ToArray()

    <Fact>
    Public Sub Catalogo_ordena_por_numero_o_texto_segun_tipo_y_sin_filas_da_solo_la_cabecera()
        Base()
        Using m As New Mensajes
            Dim inf = Nuevo()
            ' Argument 1 sorts numerically by NUMMONEDA: 1, 2, 10.
            Dim ds = inf.infMoneda(1)
            Assert.Equal(New Object() {"1", "2", "10"}, Col(ds, "Campo1"))
            Assert.Equal(New Object() {"GUARANIES", "DOLARES", "EUROS"}, Col(ds, "Campo2"))
            ' Each currency gets a yes/no text; the three seeded rows differ only in DECIMALES (0,
            ' 1, 1) and PRIORIDAD (1, 0, 0).
            Assert.Equal(New Object() {"NO", "SI", "SI"}, Col(ds, "Campo4"))
            Assert.Equal("DISTRIBUIDORA", ds.Tables("Cabecera").Rows(0)("Campo1"))
            ' Argument 0 sorts the same codes as text, so '10' comes before '2'.
            Assert.Equal(New Object() {"1", "10", "2"}, Col(inf.infMoneda(0), "Campo1"))
            ' The listing's name heads the seller list.
            Assert.Equal("VENDEDORES", inf.infVendedor(1, "VENDEDORES").Tables("Cabecera").Rows(0)("Campo2"))
            ' With MONEDA emptied, Detalle must come back with no rows while Cabecera still
            ' carries one row with the company name.
            Vaciar(False, "MONEDA")
            ds = inf.infMoneda(1)
            Assert.Equal(0, ds.Tables("Detalle").Rows.Count)
            Assert.Equal(New Object() {"DISTRIBUIDORA"}, Col(ds, "Campo1", "Cabecera"))
            ' Every test requires m.Textos to stay empty across all its report calls.
            Assert.Empty(m.Textos)
        End Using
    End Sub

    <Fact>
    Public Sub Lista_por_rango_de_cotizaciones_filtra_con_la_condicion_del_llamador()
        Base()
        Using m As New Mensajes
            ' The two codes pick the range 2..2, the dates are passed as dd/mm/yyyy text, and the
            ' last argument is a SQL fragment appended as written, here restricting to currency 2.
            Dim ds = Nuevo().InfRangoMonedaCotizacion("2", "2", "01/01/2024", "31/12/2024", "AND M.CODMONEDA = 2 ")
            Assert.Equal(New Object() {"01/01/2024", "01/03/2024"}, Col(ds, "Campo3"))
            ' Numero1 and Numero2 carry FACTORCOBRO and FACTORVENTA of the two dated rows in date
            ' order.
            Assert.Equal(New Object() {6900D, 7400D}, Col(ds, "Numero1"))
            Assert.Equal(New Object() {7000D, 7500D}, Col(ds, "Numero2"))
            Assert.Empty(m.Textos)
        End Using
    End Sub

    <Fact>
    Public Sub Usuarios_y_permisos()
        Base()
        ' ADMIN has NIVELCUENTA 1 and no USUGRA; PEDRO has NIVELCUENTA 3 and was recorded by user
        ' 1, whom the report must resolve to ADMIN.
        E("INSERT INTO USUARIO (CODUSUARIO, CODEMPRESA, DESUSUARIO, PASSUSUARIO, NIVELCUENTA, USUGRA, FECGRA) VALUES (1, 1, 'ADMIN', 'x', 1, NULL, '20240105'), (2, 1, 'PEDRO', 'y', 3, 1, '20240106')")
        E("INSERT INTO SISTEMAS (CODSISTEMAS, CODEMPRESA, NUMSISTEMAS, DESSISTEMAS) VALUES (1, 1, '1', 'STOCK')")
        E("INSERT INTO MODULOS (CODMODULO, CODEMPRESA, CODSISTEMAS, DESMODULO) VALUES (1, 1, 1, 'PRODUCTOS')")
        E("INSERT INTO MODULOUSUARIO (CODMODULO, CODEMPRESA, CODUSUARIO, [SELECT], [INSERT], [UPDATE], [DELETE], [PRINT], LIMITECREDITO, [DESC], VENCIDAS, ANULAR) VALUES (1, 1, 2, 1, 0, 1, 0, 1, 0, 0, 0, 1)")
        Using m As New Mensajes
            Dim inf = Nuevo()
            Dim ds = inf.infUsuarios()
            Assert.Equal(New Object() {"ADMIN", "PEDRO"}, Col(ds, "Campo2"))
            ' Level 1 is rendered ADMINISTRADOR and level 3 OPERADOR.
            Assert.Equal(New Object() {"ADMINISTRADOR", "OPERADOR"}, Col(ds, "Campo3"))
            ' FECGRA '20240106' comes back formatted as 06/01/2024.
            Assert.Equal("06/01/2024", Det(ds, "Campo4", 1))
            Assert.Equal("ADMIN", Det(ds, "Campo5", 1))
            ' Filters system 1..1 and user PEDRO..PEDRO; only PEDRO has a MODULOUSUARIO row.
            ds = inf.infRangoPermisos("1", "1", "PEDRO", "PEDRO", "", 1)
            Assert.Equal(New Object() {"PEDRO"}, Col(ds, "Campo4"))
            ' The 1/0 right flags come back as "Si"/"No" texts, next to the system and module
            ' descriptions.
            Assert.Equal({"STOCK", "PRODUCTOS", "No", "Si", "Si", "Si"}, {Det(ds, "Campo2"), Det(ds, "Campo3"), Det(ds, "Campo5"), Det(ds, "Campo6"), Det(ds, "Campo8"), Det(ds, "Campo13")})
            Assert.Empty(m.Textos)
        End Using
    End Sub

    <Fact>
    Public Sub Auditoria_de_tablas()
        Base()
        ' MODIFICAR is the only action flag set, and FECHA carries a time of day.
        E("INSERT INTO AUDITORIATABLAS (CODIGO, EMPRESA, TABLA, NUMCODIGO, DESCRIPCION, USUARIO, NIVEL, INSERTAR, MODIFICAR, ELIMINAR, FECHA) " & _
          "VALUES (7, 1, 'CLIENTES', 'C1', 'PEREZ JUAN', 'ADMIN', 1, 0, 1, 0, '20240203 14:05:06')")
        Using m As New Mensajes
            Dim ds = Nuevo().infTablasActPorFecha("ADMIN", "ADMIN", "01/02/2024", "29/02/2024", "", 1)
            ' FECHA is split into a date (03/02/2024) and a time (14:05:06), and the set MODIFICAR
            ' flag becomes the text "Registro modificado".
            Assert.Equal({7D, "C1", "ADMIN", "03/02/2024", "14:05:06", "CLIENTES", "Registro modificado"}, _
                         {Det(ds, "Numero1"), Det(ds, "Campo1"), Det(ds, "Campo3"), Det(ds, "Campo5"), Det(ds, "Campo6"), Det(ds, "Campo7"), Det(ds, "Campo8")})
            Assert.Empty(m.Textos)
        End Using
    End Sub

    <Fact>
    Public Sub Stock_control_de_inventario_ordena_por_fecha_y_convierte_a_la_moneda_del_informe()
        Base()
        E("INSERT INTO INVENTARIO (CODINVENTARIO, CODEMPRESA, CODCOMPROBANTE, CODMONEDA, CODSUCURSAL, COTIZACION1, ESTADO, FECHAINVENTARIO, NUMINVENTARIO, TIPOINVENTARIO) " & _
          "VALUES (1, 1, 6, 1, 1, 1, 0, '20240215', '1', 0), (2, 1, 6, 1, 1, 1, 0, '20240310', '2', 0)")
        E("INSERT INTO INVENTARIODETALLE (CODINVENTARIO, CODPRODUCTO, CANTIDAD) VALUES (1, 1, 3), (2, 2, 4)")
        Using m As New Mensajes
            ' Reports in currency 1 (GUARANIES) with rate "1"; the blank texts and zeros leave
            ' every filter open.
            Dim ds = Nuevo().infControlCargaInventario(1, "GUARANIES", "1", 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 0, 0, 0, False, 1, 0)
            ' 15/02 before 10/03: by date, not by the 'dd/mm/yyyy' text
            Assert.Equal(New Object() {"15/02/2024", "10/03/2024"}, Col(ds, "Campo2"))
            Assert.Equal(New Object() {"111", "222"}, Col(ds, "Campo7"))
            ' product in dollars: 3 x 10 at the latest rate 7500; product in guaranies: 4 x 500
            Assert.Equal(New Object() {225000D, 2000D}, Col(ds, "Numero10"))
            ' Numero6 is the dollar product's unit cost converted: 10 x 7500 = 75000.
            Assert.Equal(75000D, Det(ds, "Numero6"))
            Assert.Empty(m.Textos)
        End Using
    End Sub

    <Fact>
    Public Sub Ventas_movimiento_en_moneda_propia_y_convertida()
        Base()
        E("INSERT INTO VENTAS (CODVENTA, CODEMPRESA, CODCLIENTE, CODCOMPROBANTE, CODMONEDA, CODSUCURSAL, CODVENDEDOR, COTIZACION1, ESTADO, FECHAVENTA, NUMVENTA) " & _
          "VALUES (1, 1, 1, 1, 2, 1, 1, 7200, 0, '20240320', '100'), (2, 1, 1, 1, 2, 1, 1, 7200, 1, '20240320', '101')")
        E("INSERT INTO VENTASDETALLE (CODVENTA, CODPRODUCTO, CANTIDADVENTA, PRECIOVENTABRUTO, PRECIOVENTANETO, [DESC]) VALUES (1, 1, 2, 50, 45, 10), (2, 1, 9, 50, 45, 10)")
        Using m As New Mensajes
            Dim inf = Nuevo()
            ' Sale 1 has ESTADO 0 and sale 2 ESTADO 1; only sale 1 may appear.
            Dim ds = inf.InfMovimientoVenta(1, "GUARANIES", "1", 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 1)
            Assert.Equal(1, ds.Tables("Detalle").Rows.Count)
            Assert.Equal({"100", "PEREZ JUAN", "ANA", "20/03/2024"}, {Det(ds, "Campo4"), Det(ds, "Campo5"), Det(ds, "Campo7"), Det(ds, "Campo2")})
            ' Sale 1 in dollars at rate 7200: net 2 x 45 = 90, discount 10; converted to guaranies
            ' 90 x 7200 = 648000 and 10 x 7200 = 72000.
            Assert.Equal({90D, 10D, 648000D, 72000D}, {Det(ds, "Numero4"), Det(ds, "Numero5"), Det(ds, "Numero6"), Det(ds, "Numero7")})
            ' Asking for currency 2 with the sale's own rate 7200 leaves the amounts in dollars,
            ' 90 and 10.
            ds = inf.InfMovimientoVenta(2, "DOLARES", "7200", 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 1)
            Assert.Equal({90D, 10D}, {Det(ds, "Numero6"), Det(ds, "Numero7")})
            Assert.Empty(m.Textos)
        End Using
    End Sub

    <Fact>
    Public Sub Estadistico_de_ventas_suma_en_la_cabecera_las_devoluciones_de_todos_los_productos()
        Base()
        ' The sale is in currency 1 at rate 1, so none of the statistics below involve conversion.
        E("INSERT INTO VENTAS (CODVENTA, CODEMPRESA, CODCLIENTE, CODCOMPROBANTE, CODMONEDA, CODSUCURSAL, CODVENDEDOR, COTIZACION1, COTIZACION2, ESTADO, FECHAVENTA, NUMVENTA) VALUES (1, 1, 1, 1, 1, 1, 1, 1, 1, 0, '20240320', '100')")
        E("INSERT INTO VENTASDETALLE (CODVENTA, CODPRODUCTO, CANTIDADVENTA, PRECIOVENTANETO, COSTOULTIMO) VALUES (1, 1, 5, 100, 60), (1, 2, 3, 200, 150)")
        E("INSERT INTO DEVOLUCION (CODDEVOLUCION, CODEMPRESA, CODCLIENTE, CODMONEDA, CODSUCURSAL, CODVENTA, COTIZACION1, FECHADEVOLUCION, NUMDEVOLUCION) VALUES (1, 1, 1, 1, 1, 1, 1, '20240321', '7')")
        E("INSERT INTO DEVOLUCIONDETALLE (CODDEVOLUCION, CODPRODUCTO, CANTIDADDEVUELTA, COSTOULTIMO, PRECIONETO) VALUES (1, 1, 1, 60, 100), (1, 2, 2, 150, 200)")
        Using m As New Mensajes
            Dim ds = Nuevo().InfEstadisticoVentas(1, "DISTRIBUIDORA", "01/03/2024", "31/03/2024", "", "", "", "", "", "", "", "", "", "", "GUARANIES", 1D, _
                                                  "", "", "", "", "", "", "", "", "", "", 0, 9, ", CODIGOBARRA", " ASC", "CODIGO", 0, "", "")
            Assert.Equal(New Object() {"111", "222"}, Col(ds, "Campo7"))
            ' Sales per product: 5 x 100 = 500 and 3 x 200 = 600.
            Assert.Equal(New Object() {500D, 600D}, Col(ds, "Numero2"))
            Assert.Equal(New Object() {1D, 2D}, Col(ds, "Numero5"))
            Dim c = ds.Tables("Cabecera").Rows(0)
            ' Header totals cover the returns of both products: units 1 + 2 = 3, value 1 x 100 + 2
            ' x 200 = 500, cost 1 x 60 + 2 x 150 = 360.
            Assert.Equal({3D, 500D, 360D}, {c("Numero1"), c("Numero2"), c("Numero3")})
            Assert.Empty(m.Textos)
        End Using
    End Sub

    <Fact>
    Public Sub Compras_resumen_general()
        Base()
        ' A dollar purchase at rate 7000, with TOTALCOMPRA 150.
        E("INSERT INTO COMPRAS (CODCOMPRA, CODCOMPROBANTE, CODEMPRESA, CODMONEDA, CODPROVEEDOR, CODSUCURSAL, COTIZACION1, COTIZACION2, FECHACOMPRA, NUMCOMPRA, TOTALCOMPRA, TOTALDESCUENTO, TOTALEXENTA, TOTALGRAVADA, TOTALIVA) " & _
          "VALUES (1, 1, 1, 2, 1, 1, 7000, 1, '20240105', '55', 150, 0, 0, 150, 15)")
        E("INSERT INTO COMPRASDETALLE (CODCOMPRA, CODPRODUCTO, CANTIDADCOMPRA, COSTOUNITARIO) VALUES (1, 1, 15, 10)")
        Using m As New Mensajes
            Dim ds = Nuevo().InfResumenGeneralCompras(1, "GUARANIES", 1D, 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 1)
            ' The supplier appears as "ACME, SA", with a comma, and Campo6 is the purchase's
            ' currency code 2.
            Assert.Equal({"05/01/2024", "55", "ACME, SA", "2", "111"}, {Det(ds, "Campo2"), Det(ds, "Campo4"), Det(ds, "Campo5"), Det(ds, "Campo6"), Det(ds, "Campo7")})
            ' 15 units at 10 give 150, and 150 x 7000 = 1050000 in guaranies.
            Assert.Equal({15D, 150D, 150D, 1050000D}, {Det(ds, "Numero5"), Det(ds, "Numero7"), Det(ds, "Numero9"), Det(ds, "Numero10")})
            ' A purchase order names its supplier by surname and first name.
            E("INSERT INTO ORDENCOMPRA (CODORDENCOMPRA, CODEMPRESA, CODCOMPROBANTE, CODMONEDA, CODPROVEEDOR, CODSUCURSAL, COTIZACION1, FECHAORDEN, NUMORDENCOMPRA) VALUES (1, 1, 4, 1, 1, 1, 1, '20240110', '12')")
            E("INSERT INTO ORDENCOMPRADETALLE (CODORDENCOMPRA, CODPRODUCTO, CANTIDAD, COSTO) VALUES (1, 2, 3, 500)")
            ds = Nuevo().InfMovimientoOrden(1, "GUARANIES", 1D, 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 1)
            ' The order's supplier has no comma, "ACME SA"; Numero8 is 3 x 500 = 1500.
            Assert.Equal({"12", "ACME SA", 1500D}, {Det(ds, "Campo4"), Det(ds, "Campo5"), Det(ds, "Numero8")})
            Assert.Empty(m.Textos)
        End Using
    End Sub

    <Fact>
    Public Sub Ordenes_de_trabajo_y_materiales()
        Base()
        OrdenTrabajo()
        Using m As New Mensajes
            Dim inf = Nuevo()
            Dim ds = inf.infOrdenTrabajoFecha("", "", "", "", "", "", "", "", "", "", "", "", 1, 1, "", 1)
            ' tipo 1: the process date; the warranty is the work order's own ESTADO
            Assert.Equal({"05/02/2024", "9", "PEREZ JUAN", "NO ENCIENDE", "Si"}, {Det(ds, "Campo3"), Det(ds, "Campo6"), Det(ds, "Campo8"), Det(ds, "Campo12"), Det(ds, "Campo16")})
            ' Date type 0 switches Campo3 to FECHAMOVIMIENTO, 01/02/2024.
            Assert.Equal("01/02/2024", Det(inf.infOrdenTrabajoFecha("", "", "", "", "", "", "", "", "", "", "", "", 0, 1, "", 1), "Campo3"))
            ds = inf.InfMovimientoPedidoMateriales(1, "GS", "1", 0, "", "", "", "", "", "", "", "", "", "", "", 1)
            ' The request line total is 2 x 500 = 1000.
            Assert.Equal({"222", "TUERCA", 1000D}, {Det(ds, "Campo7"), Det(ds, "Campo8"), Det(ds, "Numero7")})
            ds = inf.InfMovimientoDevolucionMateriales(1, "GS", "1", 0, "", "", "", "", "", "", "", "", "", "", "", 1)
            Assert.Equal({"222", "TUERCA", "D3"}, {Det(ds, "Campo7"), Det(ds, "Campo8"), Det(ds, "Campo4")})
            ' the return names the request it goes back to: the request's document type and number
            ds = inf.infControlCargaDevolucionMateriales(1, "GS", "1", 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 1)
            Assert.Equal("4 - P7", Det(ds, "Campo12"))
            Assert.Empty(m.Textos)
        End Using
    End Sub

    <Fact>
    Public Sub Documento_impreso_de_orden_de_trabajo()
        Base()
        OrdenTrabajo()
        Using m As New Mensajes
            ' Cabecera holds the single work order and Detalle its problem lines.
            Dim ds = Nuevo().ImpOrdenTrabajo(1)
            Dim c = ds.Tables("Cabecera").Rows(0)
            ' The phone comes from CLIENTES, the document name from TIPOCOMPROBANTE 3, the
            ' technician from OTTECNICO, and Numero1 is NUMOT 9.
            Assert.Equal({"01/02/2024", "PEREZ JUAN", "021 555", "Si", "ORDEN DE TRABAJO", "TECNICO UNO", 9D}, {c("Campo2"), c("Campo6"), c("Campo7"), c("Campo11"), c("Campo13"), c("Campo15"), c("Numero1")})
            Assert.Equal(New Object() {"NO ENCIENDE"}, Col(ds, "Campo1"))
            Assert.Empty(m.Textos)
        End Using
    End Sub

    <Fact>
    Public Sub Transferencias_en_moneda_propia_y_convertida()
        Base()
        ' A dollar transfer at rate 7100 from branch 1 to destination branch 2.
        E("INSERT INTO TRANFERENCIA (CODTRANSFERENCIA, CODEMPRESA, CODCOMPROBANTE, CODMONEDA, CODSUCURSAL, COTIZACION1, FECHATRANSFERENCIA, NUMTRANSFERENCIA, SUCURSALDESTINO) VALUES (1, 1, 2, 2, 1, 7100, '20240110', 'T1', 2)")
        E("INSERT INTO TRANSFERENCIASDETALLE (CODTRANSFERENCIA, CODPRODUCTO, CANTIDADTRANFERENCIA, COSTOPROMEDIO, COSTOULTIMO, LINEANUMERO) VALUES (1, 1, 4, 10, 10, 1)")
        Using m As New Mensajes
            Dim inf = Nuevo()
            Dim ds = inf.InfMovimientoTransferencias(1, "GUARANIES", "1", 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 1)
            ' The destination shows as its code "2" and its name DEPOSITO.
            Assert.Equal({"1", "2", "DEPOSITO", "10/01/2024", "111"}, {Det(ds, "Campo1"), Det(ds, "Campo14"), Det(ds, "Campo16"), Det(ds, "Campo2"), Det(ds, "Campo7")})
            ' 4 units at cost 10 give 40, and 40 x 7100 = 284000 in guaranies.
            Assert.Equal({40D, 284000D}, {Det(ds, "Numero7"), Det(ds, "Numero8")})
            ds = inf.InfMovimientoTransferencias(2, "DOLARES", "7100", 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 1)
            ' In currency 2 at the transfer's own rate 7100, the amount stays at 40.
            Assert.Equal(40D, Det(ds, "Numero8"))
            Assert.Empty(m.Textos)
        End Using
    End Sub

End Class
