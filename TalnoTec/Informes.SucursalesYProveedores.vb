Imports BD
Imports Funcion.Funcion
Imports System.Data.SqlClient


Partial Public Class Informes

    ''' <summary>
    ''' Builds the branch listing for company empCodigo. It loads the report schema, adds one
    ''' Detalle row per branch and one Cabecera row with the company name, and returns the
    ''' class-wide ds. Every report method clears and refills that same DataSet, so a caller that
    ''' keeps an earlier result sees it emptied by the next report call.
    ''' </summary>
    Public Function infSucursal(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' NUMERO left-pads the code with zeros to five characters, e.g. '12' becomes
        ' REPLICATE('0',3)+'12' = '00012', so numeric codes sort by value as text. A code longer
        ' than five characters gives a negative count, for which REPLICATE returns NULL. DESZONA
        ' joins zone, country, department and city; if any part is missing the whole concatenation
        ' is NULL and ISNULL turns it into a single space.
        sql = "SELECT REPLICATE('0',5-LEN(S.NUMSUCURSAL))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS NUMERO," & _
        "RTRIM(S.NUMSUCURSAL) AS CODIGO, RTRIM(S.DESSUCURSAL) AS DESCRIPCION, RTRIM(S.TELEFONO) AS TELEFONO, " & _
        "RTRIM(S.DIRECCION) AS DIRECCION, ISNULL(S.CODZONA,0) AS CODZONA, ISNULL((RTRIM(Z.DESZONA)+' / '+RTRIM(P.DESPAIS)+' / '+RTRIM(D.DESDEPARTAMENTO)+' / '+RTRIM(C.DESCIUDAD)),' ') AS DESZONA " & _
        "FROM SUCURSAL S LEFT OUTER JOIN ZONA Z ON S.CODZONA = Z.CODZONA " & _
        "LEFT OUTER JOIN CIUDAD C ON Z.CODCIUDAD = C.CODCIUDAD " & _
        "LEFT OUTER JOIN DEPARTAMENTO D ON C.CODDEPARTAMENTO = D.CODDEPARTAMENTO " & _
        "LEFT OUTER JOIN PAIS P ON D.CODPAIS = P.CODPAIS " & _
        "WHERE S.CODEMPRESA = " & empCodigo & " ORDER BY "

        ' tipo = 1 sorts by the padded number ('00009' before '00010'), and any other value sorts
        ' by the raw code text, where '10' comes before '9'. sql already ends in ORDER BY, so
        ' exactly one column name must be appended here.
        If tipo = 1 Then
            sql = sql & " NUMERO"
        Else
            sql = sql & " CODIGO"
        End If

        Try
            ' The schema at direccion must define the Detalle and Cabecera tables with the CampoN
            ' columns used below. Without them ds.Tables returns Nothing, NewRow throws, and the
            ' Catch shows the error.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            ' Each branch becomes one Detalle row. Campo1 gets the unpadded code, while the padded
            ' NUMERO only drives the sort.
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr("CODIGO")
                row.Item("Campo2") = dr("DESCRIPCION")
                row.Item("Campo3") = dr("DIRECCION")
                row.Item("Campo4") = dr("TELEFONO")
                row.Item("Campo5") = dr("DESZONA")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' The header row is added even when the query returned no branches, so the report
            ' still carries the company name.
            row = ds.Tables("Cabecera").NewRow
            row.Item("Campo1") = empDescripcion
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' Errors are shown to the user instead of being raised, so the caller gets back
            ' whatever ds held at the point of failure.
            MsgBox(ex.ToString)
        Finally
            ' Runs on success and on failure, so the connection opened through Abrir is always
            ' passed to Cerrar.
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Lists the company's voucher types, with an X in each area where a type is used, plus the
    ''' linked ledger account. It follows the same clear, load schema, fill Detalle, add one
    ''' Cabecera row sequence as infSucursal.
    ''' </summary>
    Public Function infTipoComprobante(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' Each flag column maps 1 to 'X' and 0 to a space. Any other value, including NULL,
        ' matches no WHEN and yields NULL. The LEFT OUTER JOIN keeps types without an account,
        ' whose CUENTA and DESCUENTA become a single space.
        sql = " SELECT REPLICATE('0',5-LEN(RTRIM(NUMTIPOCOMPRO)))+LTRIM(RTRIM(NUMTIPOCOMPRO)) AS NUMERO," & _
        " RTRIM(TC.NUMTIPOCOMPRO) AS CODIGO, RTRIM(TC.DESCOMPROBANTE) AS DESCRIPCION, " & _
        " 'COMPRAS' = " & _
        " CASE " & _
        " WHEN TC.COMPRAS = 1 THEN 'X' " & _
        " WHEN TC.COMPRAS = 0 THEN ' ' " & _
        " END, " & _
        " 'VENTAS' = " & _
        " CASE " & _
        " WHEN TC.VENTAS = 1 THEN 'X' " & _
        " WHEN TC.VENTAS = 0 THEN ' ' " & _
        " END, " & _
        " 'COBROS' = " & _
        " CASE " & _
        " WHEN TC.COBROS = 1 THEN 'X' " & _
        " WHEN TC.COBROS = 0 THEN ' ' " & _
        " END, " & _
        " 'PAGOS' = " & _
        " CASE " & _
        " WHEN TC.PAGOS = 1 THEN 'X' " & _
        " WHEN TC.PAGOS = 0 THEN ' ' " & _
        " END, " & _
        " 'INVENTARIO' = " & _
        " CASE " & _
        " WHEN TC.INVENTARIO = 1 THEN 'X' " & _
        " WHEN TC.INVENTARIO = 0 THEN ' ' " & _
        " END, " & _
        " 'NCREDITO' = " & _
        " CASE " & _
        " WHEN TC.NCREDITO = 1 THEN 'X' " & _
        " WHEN TC.NCREDITO = 0 THEN ' ' " & _
        " END, " & _
        " 'NDEBITO' = " & _
        " CASE " & _
        " WHEN TC.NDEBITO = 1 THEN 'X' " & _
        " WHEN TC.NDEBITO = 0 THEN ' ' " & _
        " END, " & _
        " 'OTROS' = " & _
        " CASE " & _
        " WHEN TC.OTROS = 1 THEN 'X' " & _
        " WHEN TC.OTROS = 0 THEN ' ' " & _
        " END, " & _
        " ISNULL(RTRIM(PC.NUMPLANCUENTA),' ') AS CUENTA, " & _
        " ISNULL(RTRIM(PC.DESPLANCUENTA), ' ') AS DESCUENTA " & _
        " FROM TIPOCOMPROBANTE TC " & _
        " LEFT OUTER JOIN PLANCUENTAS PC ON PC.CODPLANCUENTA = TC.CODPLANCUENTA " & _
        " WHERE TC.CODEMPRESA = " & empCodigo & _
        "  ORDER BY "

        If tipo = 1 Then
            sql = sql & " NUMERO"
        Else
            sql = sql & " CODIGO"
        End If

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            ' The flags go to Campo3 and Campo6 through Campo12. Campo4 and Campo5 are not
            ' assigned in this report, so they stay null.
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr("CODIGO")
                row.Item("Campo2") = dr("DESCRIPCION")
                row.Item("Campo3") = dr("COMPRAS")
                row.Item("Campo6") = dr("VENTAS")
                row.Item("Campo7") = dr("COBROS")
                row.Item("Campo8") = dr("PAGOS")
                row.Item("Campo9") = dr("INVENTARIO")
                row.Item("Campo10") = dr("NCREDITO")
                row.Item("Campo11") = dr("NDEBITO")
                row.Item("Campo12") = dr("OTROS")
                row.Item("Campo13") = dr("CUENTA")
                row.Item("Campo14") = dr("DESCUENTA")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            row = ds.Tables("Cabecera").NewRow
            row.Item("Campo1") = empDescripcion
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Lists the company's technicians and whether each takes receptions, using the same clear,
    ''' load, fill and header sequence as the other listings.
    ''' </summary>
    Public Function infTecnico(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' CASE RECEPCION WHEN 0 gives 'No'. Every other value, including NULL (which matches no
        ' WHEN), falls to ELSE and gives 'Si'.
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMTECNICO)))+LTRIM(RTRIM(NUMTECNICO)) AS NUMERO," & _
        " RTRIM(NUMTECNICO) AS CODIGO, RTRIM(DESTECNICO) AS DESCRIPCION, CASE RECEPCION WHEN 0 THEN 'No' ELSE 'Si' END AS RECEPCION" & _
        " FROM OTTECNICO" & _
        " WHERE CODEMPRESA = " & empCodigo & _
        " ORDER BY "

        If tipo = 1 Then
            sql = sql & " NUMERO"
        Else
            sql = sql & " CODIGO"
        End If

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr("CODIGO")
                row.Item("Campo2") = dr("DESCRIPCION")
                row.Item("Campo3") = dr("RECEPCION")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            row = ds.Tables("Cabecera").NewRow
            row.Item("Campo1") = empDescripcion
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Loads one purchase order for printing: a single Cabecera row with order-level data and one
    ''' Detalle row per order line. Unlike the listings, the query is keyed by codOrden rather than
    ''' by empCodigo.
    ''' </summary>
    Public Function ImpOrdenCompra(ByVal codOrden As Long) As DataSet
        ds.Clear()
        sql = ""
        ' All tables are inner-joined through the WHERE clause. An order whose voucher type,
        ' branch, currency, transport, supplier, product or unit is missing, or that has no lines,
        ' returns no rows and so gets no Cabecera row either. TOTAL is computed per line, e.g.
        ' CANTIDAD 3 × COSTO 12.50 = 37.50. Date style 103 gives dd/mm/yyyy text.
        sql = "SELECT RTRIM(O.NUMORDENCOMPRA) AS NUMORDENCOMPRA," & _
        " RTRIM(O.PLAZOENTREGA) AS PLAZO," & _
        " O.COTIZACION1 AS COTIZACION," & _
        " RTRIM(TC.NUMTIPOCOMPRO) AS TIPOCOMPROBANTE, RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE," & _
        " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL," & _
        " RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA," & _
        " RTRIM(T.NUMTRANSPORTE) AS NUMTRANSPORTE, RTRIM(T.DESTRANSPORTE) AS DESTRANSPORTE," & _
        " RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, (RTRIM(P.APELLIDO) + ', ' + RTRIM(P.NOMBRE)) AS PROVEEDOR," & _
        " CONVERT(VARCHAR(10), O.FECHAORDEN, 103) AS FECHAORDEN, RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA," & _
        " RTRIM(PR.DESPRODUCTO) AS PRODUCTO, OD.CANTIDAD AS CANTIDAD," & _
        " RTRIM(U.NUMMEDIDA) AS NUMMEDIDA, RTRIM(U.DESMEDIDA) AS DESMEDIDA," & _
        " OD.COSTO AS COSTO, (OD.CANTIDAD * OD.COSTO) AS TOTAL" & _
        " FROM ORDENCOMPRA O, TIPOCOMPROBANTE TC, SUCURSAL S, MONEDA M, TIPOTRANSPORTE T," & _
        " PROVEEDOR P, ORDENCOMPRADETALLE OD, PRODUCTOS PR, UNIDADMEDIDA U" & _
        " WHERE O.CODCOMPROBANTE = TC.CODCOMPROBANTE" & _
        " AND O.CODSUCURSAL = S.CODSUCURSAL" & _
        " AND O.CODMONEDA = M.CODMONEDA" & _
        " AND O.CODTRANSPORTE = T.CODTRANSPORTE" & _
        " AND O.CODPROVEEDOR = P.CODPROVEEDOR" & _
        " AND O.CODORDENCOMPRA = OD.CODORDENCOMPRA" & _
        " AND OD.CODPRODUCTO = PR.CODPRODUCTO" & _
        " AND PR.CODMEDIDA = U.CODMEDIDA" & _
        " AND O.CODORDENCOMPRA = " & codOrden & " order by OD.LINEANUMERO "

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            ' The inner Try makes sure dr is closed even if reading or filling a row fails, before
            ' the outer Finally hands the connection to Cerrar.
            Try
                Dim i As Integer = 0
                While dr.Read()
                    ' Every joined row repeats the order-level columns, so i works as a first-row
                    ' flag. The header is written once from the first row and skipped for every
                    ' later line.
                    If i = 0 Then
                        row = ds.Tables("Cabecera").NewRow()
                        row.Item("Campo1") = empDescripcion
                        row.Item("Campo2") = dr("FECHAORDEN")
                        row.Item("Campo3") = dr("NUMSUCURSAL")
                        row.Item("Campo4") = dr("DESSUCURSAL")
                        row.Item("Campo5") = dr("NUMPROVEEDOR")
                        row.Item("Campo6") = dr("PROVEEDOR")
                        row.Item("Campo7") = dr("PLAZO")
                        row.Item("Campo8") = dr("NUMTRANSPORTE")
                        row.Item("Campo9") = dr("DESTRANSPORTE")
                        row.Item("Campo10") = dr("NUMMONEDA")
                        row.Item("Campo11") = dr("DESMONEDA")
                        row.Item("Campo12") = dr("TIPOCOMPROBANTE")
                        row.Item("Campo13") = dr("DESCOMPROBANTE")
                        row.Item("Numero1") = dr("NUMORDENCOMPRA")
                        row.Item("Numero2") = dr("COTIZACION")
                        ds.Tables("Cabecera").Rows.Add(row)
                        i = 1
                    End If

                    ' One Detalle row is added per order line, in LINEANUMERO order. Numero3 takes
                    ' the line total already computed by the query.
                    row = ds.Tables("Detalle").NewRow()
                    row.Item("Campo1") = dr("CODIGOBARRA")
                    row.Item("Campo2") = dr("NUMMEDIDA")
                    row.Item("Campo3") = dr("DESMEDIDA")
                    row.Item("Campo4") = dr("PRODUCTO")
                    row.Item("Numero1") = dr("CANTIDAD")
                    row.Item("Numero2") = dr("COSTO")
                    row.Item("Numero3") = dr("TOTAL")
                    ds.Tables("Detalle").Rows.Add(row)
                End While
            Catch ex As Exception
                MsgBox(ex.ToString)
            Finally
                dr.Close()
            End Try
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Lists all of the company's suppliers. There is no tipo parameter, so the order is always the
    ''' zero-padded supplier number.
    ''' </summary>
    Public Function infProveedor() As DataSet
        ds.Clear()
        sql = ""
        ' The outer RTRIM around APELLIDO + ' ' + NOMBRE removes the trailing space left when
        ' NOMBRE is empty. Zone and account come from LEFT OUTER JOINs, so suppliers without them
        ' are still listed with blank values. Columns without ISNULL, such as TELEFONO or FAX,
        ' reach the row as DBNull when NULL.
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(P.NUMPROVEEDOR)))+LTRIM(RTRIM(P.NUMPROVEEDOR)) AS NUMERO, " & _
        "P.CODPROVEEDOR AS CODPROVEEDOR, " & _
        "RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, RTRIM(RTRIM(P.APELLIDO)+ ' '+RTRIM(P.NOMBRE)) AS DESPROVEEDOR, " & _
        "RTRIM(P.NUMCEDULA) AS NUMCEDULA, RTRIM(P.RUC) AS RUC, ISNULL(RTRIM(P.DIRECCION), ' ') AS DIRECCION, " & _
        "RTRIM(P.TELEFONO) AS TELEFONO, RTRIM(P.CELULAR) AS CELULAR, RTRIM(P.FAX) AS FAX, " & _
        "ISNULL(RTRIM(P.EMAIL), ' ') AS EMAIL, ISNULL(RTRIM(P.WEB), ' ') AS WEB, " & _
        "ISNULL(Z.CODZONA, 0) AS CODZONA, ISNULL(RTRIM(Z.NUMZONA), '') AS NUMZONA, " & _
        "ISNULL(RTRIM(Z.DESZONA), '') AS DESZONA, ISNULL(PC.CODPLANCUENTA, 0) AS CODPLANCUENTA, " & _
        "ISNULL(RTRIM(PC.NUMPLANCUENTA), ' ') AS NUMPLANCUENTA, " & _
        "ISNULL(RTRIM(PC.DESPLANCUENTA), ' ') AS DESPLANCUENTA, " & _
        "RTRIM(P.OBSERVACION) AS OBSERVACION " & _
        "FROM PROVEEDOR P LEFT OUTER JOIN ZONA Z ON P.CODZONA = Z.CODZONA " & _
        "LEFT OUTER JOIN PLANCUENTAS PC ON P.CODPLANCUENTA = PC.CODPLANCUENTA " & _
        "WHERE P.CODEMPRESA = " & empCodigo & " ORDER BY NUMERO "

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            While dr.Read()
                row = ds.Tables("Detalle").NewRow()
                row.Item("Campo1") = dr("NUMPROVEEDOR")
                row.Item("Campo2") = dr("DESPROVEEDOR")
                row.Item("Campo3") = dr("NUMCEDULA")
                row.Item("Campo4") = dr("RUC")
                row.Item("Campo5") = dr("DIRECCION")
                row.Item("Campo6") = dr("DESZONA")
                row.Item("Campo7") = dr("TELEFONO")
                row.Item("Campo8") = dr("CELULAR")
                row.Item("Campo9") = dr("FAX")
                row.Item("Campo10") = dr("EMAIL")
                row.Item("Campo11") = dr("WEB")
                row.Item("Campo12") = dr("NUMPLANCUENTA")
                row.Item("Campo13") = dr("DESPLANCUENTA")
                row.Item("Campo14") = dr("OBSERVACION")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            row = ds.Tables("Cabecera").NewRow()
            row.Item("Campo1") = empDescripcion
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Lists work orders, one Detalle row per problem-detail line. The desde/hasta arguments are
    ''' only copied into the header for display; the filtering itself comes entirely from condicion.
    ''' </summary>
    Public Function infOrdenTrabajoFecha(ByVal desdeSucursal As String, _
    ByVal hastaSucursal As String, _
    ByVal desdeComprobante As String, _
    ByVal hastaComprobante As String, _
    ByVal desdeNumero As String, _
    ByVal hastaNumero As String, _
    ByVal desdeCliente As String, _
    ByVal hastaCliente As String, _
    ByVal desdeTecnico As String, _
    ByVal hastaTecnico As String, _
    ByVal desdeFecha As String, _
    ByVal hastaFecha As String, _
    ByVal tipo As Byte, _
    ByVal detalle As Byte, _
    ByVal condicion As String, _
    ByVal titulo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' condicion is appended right after the company filter, so it must be empty or a fragment
        ' that starts with a connective such as AND. The INNER JOIN with OTPROBLEMADETALLE leaves
        ' out orders without detail lines, and an order with three lines yields three rows.
        ' GARANTIA maps a NULL or 0 ESTADO to 'No' and anything else to 'Si'.
        sql = " SELECT S.CODSUCURSAL, " & _
        " REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSALORDEN, " & _
        " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
        " TC.CODCOMPROBANTE, " & _
        " REPLICATE('0',5-LEN(RTRIM(TC.NUMTIPOCOMPRO)))+LTRIM(RTRIM(TC.NUMTIPOCOMPRO)) AS NUMCOMPROBANTEORDEN, " & _
        " RTRIM(TC.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
        " OT.NUMOT, " & _
        " CONVERT(VARCHAR(10), OT.FECHAMOVIMIENTO, 103) AS FECMOVIMIENTO, " & _
        " CONVERT(VARCHAR(10), OT.FECHAPROCESO, 103) AS FECPROCESO, " & _
        " CL.CODCLIENTE, RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, LTRIM(RTRIM(CL.APELLIDO)+' '+RTRIM(CL.NOMBRE)) AS DESCLIENTE, " & _
        " T.CODTECNICO, RTRIM(T.NUMTECNICO) AS NUMTECNICO, RTRIM(T.DESTECNICO) AS DESTECNICO, " & _
        " OT.MARCA, OT.MODELO, OT.ESN, " & _
        " CASE ISNULL(OT.ESTADO, 0) WHEN 0 THEN 'No' ELSE 'Si' END AS GARANTIA, " & _
        " RTRIM(OT.OBSERVACION) AS OBSERVACION, RTRIM(OTD.DESCRIPCION) AS DESCRIPCION, OTD.CODDETALLE AS LINEA " & _
        " FROM OTCABECERA OT INNER JOIN SUCURSAL S ON OT.CODSUCURSAL = S.CODSUCURSAL " & _
        " INNER JOIN TIPOCOMPROBANTE TC ON OT.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
        " INNER JOIN CLIENTES CL ON OT.CODCLIENTE = CL.CODCLIENTE " & _
        " INNER JOIN OTTECNICO T ON OT.CODTECNICO = T.CODTECNICO " & _
        " INNER JOIN OTPROBLEMADETALLE OTD ON OT.CODOT = OTD.CODOT " & _
        " WHERE OT.CODEMPRESA = " & empCodigo & " " & condicion & _
        " ORDER BY NUMSUCURSALORDEN, "

        ' tipo 0 sorts by movement date and any other value by process date. The raw datetime
        ' column is used instead of the dd/mm/yyyy text so that order is chronological; as text,
        ' 02/01 of a new year would sort before 31/12 of the previous one.
        If tipo = 0 Then
            sql = sql & "OT.FECHAMOVIMIENTO, NUMCOMPROBANTEORDEN, NUMOT, LINEA "
        Else
            sql = sql & "OT.FECHAPROCESO, NUMCOMPROBANTEORDEN, NUMOT, LINEA "
        End If

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            While dr.Read()
                row = ds.Tables("Detalle").NewRow()
                row.Item("Campo1") = dr("NUMSUCURSAL")
                row.Item("Campo2") = dr("DESSUCURSAL")
                ' The printed date follows the same tipo choice as the sort, so the date shown
                ' matches the ordering.
                If tipo = 0 Then
                    row.Item("Campo3") = dr("FECMOVIMIENTO")
                Else
                    row.Item("Campo3") = dr("FECPROCESO")
                End If
                row.Item("Campo4") = dr("NUMCOMPROBANTE")
                row.Item("Campo5") = dr("DESCOMPROBANTE")
                row.Item("Campo6") = dr("NUMOT")
                row.Item("Campo7") = dr("NUMCLIENTE")
                row.Item("Campo8") = dr("DESCLIENTE")
                row.Item("Campo9") = dr("NUMTECNICO")
                row.Item("Campo10") = dr("DESTECNICO")
                row.Item("Campo11") = dr("OBSERVACION")
                row.Item("Campo12") = dr("DESCRIPCION")
                row.Item("Campo13") = dr("MARCA")
                row.Item("Campo14") = dr("MODELO")
                row.Item("Campo15") = dr("ESN")
                row.Item("Campo16") = dr("GARANTIA")
                row.Item("Numero1") = dr("LINEA")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' titulo and detalle are stored as header numbers for the report layout to read.
            ' Campo14 names the date the report is based on, following the same tipo test as the
            ' sort.
            row = ds.Tables("Cabecera").NewRow()
            row.Item("Numero2") = titulo
            row.Item("Campo1") = empDescripcion
            row.Item("Campo2") = desdeSucursal
            row.Item("Campo3") = hastaSucursal
            row.Item("Campo4") = desdeComprobante
            row.Item("Campo5") = hastaComprobante
            row.Item("Campo6") = desdeNumero
            row.Item("Campo7") = hastaNumero
            row.Item("Campo8") = desdeCliente
            row.Item("Campo9") = hastaCliente
            row.Item("Campo10") = desdeTecnico
            row.Item("Campo11") = hastaTecnico
            row.Item("Campo12") = desdeFecha
            row.Item("Campo13") = hastaFecha
            If tipo = 0 Then
                row.Item("Campo14") = "Movimiento"
            Else
                row.Item("Campo14") = "Proceso"
            End If
            row.Item("Numero1") = detalle
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

End Class
