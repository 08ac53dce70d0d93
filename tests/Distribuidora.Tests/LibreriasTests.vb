''' <summary>
''' Library calls with no caller in the program, run as a caller would: 005 Configuracion, 009
''' Usuario (user list and module rights), 007 Exportar (catalogue exports into IXSATOR_INTERCAMBIO).
''' </summary>
Public Class LibreriasTests

    ''' <summary>The 48 arguments of Configuracion.Insertar/Modificar, with the given key and first size.</summary>
    Private Shared Function Ajustes(ByVal cod As Long, ByVal tamano1 As String) As Object()
        ' Positions follow the read-back in the test: key at 0, then decimal places for amounts
        ' and quantities at 3–4, currencies 1 and 2 at 5–6, product captions at 7–9, and the
        ' discount at 12.
        Dim a As New List(Of Object) From {cod, 1, 1L, "2", "3", "1", "2", "COLOR", "TALLE", "MARCA", "1", "1", "5", "1", "0"}
        ' Ten colour settings in the text form a Color value gives, followed by the first size at
        ' position 25.
        a.AddRange(Enumerable.Repeat(Of Object)("Color [A=255, R=0, G=0, B=0]", 10))
        a.Add(tamano1)
        a.AddRange(Enumerable.Repeat(Of Object)("8", 5))
        a.Add("dd/MM/yyyy")
        a.AddRange(Enumerable.Repeat(Of Object)("0", 14))
        ' The last two pick PLANCUENTAS codes 3 and 4, read back as 4.1.01 and DIF. CAMBIO COBROS.
        a.Add("3") : a.Add("4")
        Return a.ToArray()
    End Function

    <Fact>
    Public Sub Configuracion_alta_lectura_modificacion_y_baja()
        Vaciar(False, "CONFIGURACION", "MONEDA", "PLANCUENTAS")
        Ejecutar(False, "INSERT INTO MONEDA (CODMONEDA, CODEMPRESA, NUMMONEDA, DESMONEDA) VALUES (1, 1, 'GS', 'GUARANIES'), (2, 1, 'US', 'DOLARES')")
        Ejecutar(False, "INSERT INTO PLANCUENTAS (CODPLANCUENTA, NUMPLANCUENTA, DESPLANCUENTA) VALUES (3, '4.1.01', 'DIF. CAMBIO PAGOS'), (4, '4.1.02', 'DIF. CAMBIO COBROS')")
        Dim cfg As New SentConfiguracion.Configuracion
        ' The discount percentage is typed with the culture's decimal comma.
        Dim alta() As Object = Ajustes(0, "9")
        alta(12) = "2,5"
        ' CallByName passes the 48 positional arguments as one array; with CONFIGURACION emptied,
        ' the first key returned is 1.
        Dim cod As Long = CallByName(cfg, "Insertar", CallType.Method, alta)
        Assert.Equal(1L, cod)
        ' "2,5" typed with a decimal comma is stored and returned as 2.50000.
        Assert.Equal("2.50000", cfg.DsRecorrerDescripcion(cod, 1).Tables(0).Rows(0)("PORCENDESC"))
        Assert.Equal(New Object() {1}, cfg.DsRecorrerCodigo(1).Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r(0)).ToArray())
        Dim rd = cfg.BuscarConfiguracion(1)
        Assert.True(rd.Read())
        Assert.Equal({"2", "GS", "US", "COLOR", "9", "dd/MM/yyyy", "4.1.01", "DIF. CAMBIO COBROS"}, _
                     {rd("CANDECIMALESIMPORTE"), rd("MONEDA1"), rd("MONEDA2"), rd("PRODUCTO1"), rd("TAMANO1"), rd("FORMATOFECHA"), rd("NUMDIFCAMPAGO"), rd("DesDIFCAMCOBRO")})
        rd.Close()
        ' The same key with size "12" and the default discount "5" must update the row, read back
        ' as 12 and 5.00000.
        Assert.True(CBool(CallByName(cfg, "Modificar", CallType.Method, Ajustes(cod, "12"))))
        Dim fila = cfg.DsRecorrerDescripcion(cod, 1).Tables(0).Rows.Cast(Of DataRow).Single()
        Assert.Equal({"12", "3", "5.00000"}, {fila("TAMANO1"), fila("CANDECIMALESCANTIDAD").ToString, fila("PORCENDESC")})
        ' A blank size is stored as NULL, as Insertar does, and reads back as 8.
        Assert.True(CBool(CallByName(cfg, "Modificar", CallType.Method, Ajustes(cod, ""))))
        Assert.Equal("8", cfg.DsRecorrerDescripcion(cod, 1).Tables(0).Rows(0)("TAMANO1"))
        ' The key is passed as text; afterwards company 1 has no configuration rows.
        Assert.True(cfg.Eliminar(cod.ToString))
        Assert.Equal(0, cfg.DsRecorrerCodigo(1).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub Usuarios_de_la_empresa_y_derechos_por_modulo()
        Vaciar(False, "USUARIO", "MODULOUSUARIO", "MODULOS")
        ' PEDRO's password has a trailing space, and OTRA belongs to company 2.
        Ejecutar(False, "INSERT INTO USUARIO (CODUSUARIO, CODEMPRESA, DESUSUARIO, PASSUSUARIO, NIVELCUENTA) VALUES (1, 1, 'PEDRO', 'p1 ', 3), (2, 1, 'ANA', 'a2', 1), (3, 2, 'OTRA', 'o3', 1)")
        Ejecutar(False, "INSERT INTO MODULOS (CODMODULO, CODEMPRESA, CODSISTEMAS, DESMODULO) VALUES (1, 1, 1, 'CLIENTES'), (2, 1, 2, 'VENTAS')")
        Ejecutar(False, "INSERT INTO MODULOUSUARIO (CODMODULO, CODEMPRESA, CODUSUARIO, [SELECT], [INSERT], [UPDATE], [DELETE], [PRINT], LIMITECREDITO, [DESC], VENCIDAS, ANULAR) " & _
                 "VALUES (1, 1, 1, 1, 0, 1, 0, 1, 0, 1, 0, 1), (2, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)")
        Dim u As New sentUsuario.Usuario
        Dim rd = u.TodosLosUsuarios(1)
        Dim filas As New List(Of String)
        While rd.Read
            filas.Add(rd("Descripcion") & "|" & rd("PASSWORD") & "|" & rd("NIVEL"))
        End While
        rd.Close()
        ' Only company 1 users, ordered by name, with the password's trailing space gone.
        Assert.Equal({"ANA|a2|1", "PEDRO|p1|3"}, filas.ToArray())
        ' Exactly one module row is expected even though user 1 has rights on modules 1 and 2.
        Dim m = u.DsRecorrerModulos1(1, 1).Tables(0).Rows.Cast(Of DataRow).Single()
        ' Each right flag comes back as the text "1" or "0".
        Assert.Equal({"1", "CLIENTES", "1", "0", "1", "0", "1", "0", "1", "0", "1"}, _
                     {m("CODMODULO"), m("DESMODULO"), m("SELECTS"), m("INSERTS"), m("UPDATES"), m("DELETES"), m("PRINTS"), m("LIMITECREDITO"), m("DESCS"), m("VENCIDAS"), m("ANULAR")})
    End Sub

    <Fact>
    Public Sub Exportacion_de_catalogos_inserta_lo_que_falta_y_una_segunda_vez_no_agrega_nada()
        ' Creates the Reg_Error folder beside the assembly holding Exportar, so it exists before
        ' any export runs.
        IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(SentExportar.Exportar).Assembly.Location), "Reg_Error"))
        Dim destino() As String = {"AGENCIA", "AGENCIADEPOSITO", "AGENCIADEPOSITOARTICULO", "ARTICULO", "CANAL", "CLASIFICACIONARTICULO", "COTIZACION", "CUENTA", "CUENTARUTA", _
                                   "DETALLELISTAPRECIO", "DIVISION", "LINEA", "LISTAPRECIO", "MARCA", "MONEDA", "PROVEEDOR", "RAMO", "REGIMEN", "TIPO", "UNIDADMEDIDA", "VENDEDOR", "ZONA"}
        ' True selects the same connection that Tabla(True, ...) reads below for the exported
        ' rows.
        Vaciar(True, destino)
        Vaciar(False, "SUCURSAL", "PROVEEDOR", "IVA", "FAMILIA", "LINEA", "RUBRO", "MARCA", "UNIDADMEDIDA", "CATEGORIAPRODUCTO", "MONEDA", "COTIZACION", "TIPOLISTA", _
               "ZONA", "CANALVENTA", "PRODUCTOS", "PRECIO", "PRODUCTOSUCURSAL", "VENDEDOR", "CLIENTES", "CLIENTEVENDEDOR", "PEDIDO", "RAMO", "SEGMENTO")
        For Each s In {"SUCURSAL (CODSUCURSAL, CODSUCURSALPERTENECE, CODEMPRESA, NUMSUCURSAL, DESSUCURSAL) VALUES (1, NULL, 1, '1', 'CENTRAL'), (2, 1, 1, '5', 'DEPOSITO AJ')", _
                       "PROVEEDOR (CODPROVEEDOR, CODEMPRESA, NUMPROVEEDOR, APELLIDO, NOMBRE, RUC) VALUES (1, 1, '80009641-0', 'BEBIDAS S.A.', 'PROV', '80009641-0')", _
                       "IVA (CODIVA, CODEMPRESA, NUMIVA, DESIVA, PORCENTAJEIVA) VALUES (1, 1, '10', 'IVA 10%', 10)", _
                       "FAMILIA (CODFAMILIA, CODEMPRESA, NUMFAMILIA, DESFAMILIA) VALUES (1, 1, '3', 'BEBIDAS')", _
                       "LINEA (CODLINEA, CODEMPRESA, NUMLINEA, DESLINEA) VALUES (1, 1, '4', 'GASEOSAS')", _
                       "RUBRO (CODRUBRO, CODEMPRESA, NUMRUBRO, DESRUBRO) VALUES (1, 1, '6', 'ALMACEN')", _
                       "MARCA (CODMARCA, CODEMPRESA, NUMMARCA, DESMARCA) VALUES (1, 1, '7', 'MARCA X')", _
                       "UNIDADMEDIDA (CODMEDIDA, CODEMPRESA, NUMMEDIDA, DESMEDIDA) VALUES (1, 1, '8', 'UNIDAD')", _
                       "CATEGORIAPRODUCTO (CODCATEGORIA, NUMCATEGORIA, DESCATEGORIA) VALUES (1, '2', 'GENERAL')", _
                       "MONEDA (CODMONEDA, CODEMPRESA, NUMMONEDA, DESMONEDA, DECIMALES) VALUES (1, 1, '1', 'GUARANIES', 0)", _
                       "COTIZACION (CODEMPRESA, CODMONEDA, FACTORCOBRO, FACTORVENTA, FECHAMOVIMIENTO) VALUES (1, 1, 1, 1.5, '20240101')", _
                       "TIPOLISTA (CODLISTA, CODEMPRESA, CODMONEDA, NUMLISTA, DESLISTA) VALUES (1, 1, 1, '1', 'MINORISTA')", _
                       "ZONA (CODZONA, CODEMPRESA, NUMZONA, DESZONA) VALUES (1, 1, '9', 'CENTRO')", _
                       "CANALVENTA (CODCANALVENTA, CODEMPRESA, NUMCANALVENTA, DESCANALVENTA) VALUES (1, 1, '2', 'TRADICIONAL')", _
                       "PRODUCTOS (CODPRODUCTO, CODEMPRESA, CODCATEGORIA, CODEMBALAJE, CODFAMILIA, CODLINEA, CODRUBRO, CODMARCA, CODIVA, CODPROVEEDOR, CODMONEDA, CODIGOBARRA, CODIGOORIGINAL, DESPRODUCTO, PRODUCTOACTIVO, ULTIMOCOSTO) " & _
                       "VALUES (1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, '784', '10001', 'COLA', 1, 5000)", _
                       "PRECIO (CODEMPRESA, CODLISTA, CODMONEDA, CODPRIORIDAD, CODPRODUCTO, CODSUCURSAL, CODTIPOCLIENTE, PRECIOVENTA) VALUES (1, 1, 1, 1, 1, 1, 1, 11000)", _
                       "PRODUCTOSUCURSAL (CODPRODUCTO, CODSUCURSAL, CANTIDAD) VALUES (1, 2, 40)"}
            Ejecutar(False, "INSERT INTO " & s)
        Next
        Dim codigos As New DataTable
        codigos.Columns.Add("LIN", GetType(Long)) : codigos.Columns.Add("CODSUCURSAL", GetType(String)) : codigos.Columns.Add("CODEMPRESA", GetType(String))
        ' One row of codes: LIN 1, branch "1", company "6"; the exported MARCA row carries
        ' CODEMPRESA 6.
        codigos.Rows.Add(1L, "1", "6")
        Dim cuenta = Function() destino.Select(Function(t) t & "=" & Tabla(True, "SELECT COUNT(*) FROM " & t).Rows(0)(0).ToString).ToArray()
        Dim primera As String() = Nothing
        ' The second pass must leave every destination count equal to the first, so an export adds
        ' only rows that are missing.
        For vuelta As Integer = 1 To 2
            Using m As New Mensajes
                For Each n In {"Agencia", "Regimen", "Marca", "Linea", "UnidadMedida", "Zona", "Moneda", "Division", "Tipo", "Ramo", "Canal", "Clasificacion", "Proveedor", "Vendedor", "ListaPrecio", "Cuenta", "CuentaRuta", "Articulo"}
                    ' Each export is called by name with company 1 and the codes table, must
                    ' return True, and is labelled by its name if it fails.
                    Assert.True(CBool(CallByName(New SentExportar.Exportar, "Exportar_" & n, CallType.Method, 1L, codigos)), n)
                Next
                Assert.Empty(m.Textos)
            End Using
            If vuelta = 1 Then primera = cuenta() Else Assert.Equal(primera, cuenta())
        Next
        ' Reads the first row of a query against the exchange connection, with each value trimmed.
        Dim fila = Function(sql As String) Tabla(True, sql).Rows(0).ItemArray.Select(Function(x) x.ToString().Trim).ToArray()
        Assert.Equal({"6", "7", "MARCA X"}, fila("SELECT CODEMPRESA, CODMARCA, DESCRIPCIONMARCA FROM MARCA"))
        Assert.Equal({"4", "GASEOSAS"}, fila("SELECT CODLINEA, DESCRIPCIONLINEA FROM LINEA"))
        Assert.Equal({"3", "BEBIDAS"}, fila("SELECT CODDIVISION, DESCRIPCIONDIVISION FROM DIVISION"))
        Assert.Equal({"6", "ALMACEN"}, fila("SELECT CODTIPO, DESCRIPCIONTIPO FROM TIPO"))
        Assert.Equal({"8", "UNIDAD"}, fila("SELECT CODUNIDADMEDIDA, DESCRIPCIONUNIDADMEDIDA FROM UNIDADMEDIDA"))
        ' The REGIMEN code and percentage both come from IVA: NUMIVA '10' and 10%.
        Assert.Equal({"10", "10"}, fila("SELECT CODREGIMEN, CAST(PORCENTAJEIVA AS INT) FROM REGIMEN"))
        Assert.Equal({"9", "CENTRO"}, fila("SELECT CODZONA, DESCRIPCIONZONA FROM ZONA"))
        Assert.Equal({"2", "TRADICIONAL"}, fila("SELECT CODCANAL, DESCRIPCIONCANAL FROM CANAL"))
        Assert.Equal({"1", "80009641-0"}, fila("SELECT CODPROVEEDOR, RUC FROM PROVEEDOR"))
        Assert.Equal({"1", "1", "A"}, fila("SELECT NROLISTAPRECIO, CODMONEDA, ESTADO FROM LISTAPRECIO"))
        ' The deposit code 5 matches the NUMSUCURSAL of DEPOSITO AJ.
        Assert.Equal({"10", "5"}, fila("SELECT CODAGENCIA, CODDEPOSITO FROM AGENCIADEPOSITO"))
        ' TOTALEXISTENCIA 40 is the PRODUCTOSUCURSAL quantity.
        Assert.Equal({"COLA", "3", "7", "40"}, fila("SELECT DESCRIPCIONARTICULO, CODDIVISION, CODMARCA, CAST(TOTALEXISTENCIA AS INT) FROM ARTICULO"))
        Assert.Equal({"10", "5", "40"}, fila("SELECT CODAGENCIA, CODDEPOSITO, CAST(EXISTENCIA AS INT) FROM AGENCIADEPOSITOARTICULO"))
        Assert.Equal({"1", "11000"}, fila("SELECT NROLISTAPRECIO, CAST(PRECIO AS INT) FROM DETALLELISTAPRECIO"))
        ' The exchange amount is multiplied by 10 before the cast so the 1.5 FACTORVENTA compares
        ' as 15.
        Assert.Equal({"15"}, fila("SELECT CAST(MONTOCAMBIO * 10 AS INT) FROM COTIZACION"))
    End Sub

End Class
