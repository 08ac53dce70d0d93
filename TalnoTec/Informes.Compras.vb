Imports System.Data.SqlClient
Imports BD
Imports System.Math
Partial Public Class Informes


#Region "Informe Compras"

    ''' <summary>
    ''' Builds one Detalle row per purchased product line and one Cabecera row for the heading. Each
    ''' product line joins the purchase header, its detail lines, currency, branch, voucher type,
    ''' supplier and product. The WHERE clause holds only the company filter followed by
    ''' condiciones, which is pasted in as raw SQL text. Any non-empty condiciones must therefore
    ''' start with a connector such as AND and use the aliases C, CD, M, S, T, PRO or P.
    ''' </summary>
    Public Function InfResumenGeneralCompras(ByVal moneda_informe As Long, ByVal moneda_descripcion As String, ByVal cotizacion As Decimal, ByVal candecimales As Integer, ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, ByVal codigo_desde As String, ByVal cod_descripcion_desde As String, ByVal codigo_hasta As String, ByVal cod_descripcion_hasta As String, ByVal comprobante_desde As String, ByVal comprobante_descripcion_desde As String, ByVal comprobante_hasta As String, ByVal comprobante_descripcion_hasta As String, ByVal moneda_desde As String, ByVal moneda_descripcion_desde As String, ByVal moneda_hasta As String, ByVal moneda_descripcion_hasta As String, ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet
        ' ds is shared by the report methods of this class, so it is emptied first; without this,
        ' rows left by the previous report would be printed again.
        ds.Clear()
        sql = ""
        ' The ORDEN columns left-fill codes with zeros so that text order matches numeric order:
        ' branch '7' becomes '00007' and sorts before '00012'. A value longer than the pad width
        ' gives REPLICATE a negative count, which yields NULL. ULTIMACOTIZACION is the FACTORVENTA
        ' of the product's currency on the latest date not after the purchase date, or 0 when
        ' there is none. Two rates on that same date would make the subquery return several rows
        ' and the query fail. The ORDER BY casts FECHACOMPRA so rows sort by real date rather than
        ' by the dd/mm/yyyy text of style 103.
        sql = " SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL,  CONVERT(VARCHAR(10),C.FECHACOMPRA,103) AS FECHACOMPRA,  RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE,  RTRIM (C.NUMCOMPRA) AS NROCOMPROBANTE,  RTRIM(RTRIM(PRO.APELLIDO)+', '+RTRIM(PRO.NOMBRE)) AS PROVEEDOR,  C.TOTALEXENTA, C.TOTALGRAVADA, C.TOTALIVA,  RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA,  C.CODCOMPRA AS CODCOMPRA,  C.COTIZACION1 AS COTIZACION,  C.COTIZACION2 AS COTIZACION2,  REPLICATE('0',5-LEN(S.NUMSUCURSAL))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSALORDEN,  REPLICATE('0',5-LEN(T.NUMTIPOCOMPRO))+LTRIM(RTRIM(T.NUMTIPOCOMPRO)) AS NUMTIPOCOMPROORDEN,  REPLICATE('0',20-LEN(C.NUMCOMPRA))+LTRIM(RTRIM(C.NUMCOMPRA)) AS NROCOMPROBANTEORDEN,  RTRIM(P.CODIGOBARRA) AS CODIGO,  RTRIM(P.DESPRODUCTO) AS DESCRIPCION,  CD.CANTIDADCOMPRA AS CANTIDAD,  CD.COSTOUNITARIO AS COSTOUNITARIO,  CD.CANTIDADCOMPRA*CD.COSTOUNITARIO AS TOTAL,  C.TOTALDESCUENTO AS TOTALDESCUENTO,  P.CODMONEDA AS CODMONEDAPRODUCTO,  P.CODPRODUCTO AS CODPRODUCTO,  P.CODLINEA AS CODLINEA,  ISNULL(CD.COSTOPROMEDIO,0) AS COSTOPPRECALCULADO,  P.ULTIMOCOSTO AS COSTO,  ISNULL((SELECT FACTORVENTA FROM COTIZACION WHERE FECHAMOVIMIENTO =  (SELECT  MAX(FECHAMOVIMIENTO) AS MAXIMO FROM COTIZACION WHERE CODEMPRESA = " + empCodigo.ToString + "  AND CODMONEDA = P.CODMONEDA  AND FECHAMOVIMIENTO <= C.FECHACOMPRA)" + _
           "AND CODEMPRESA = " + empCodigo.ToString + "  AND CODMONEDA = P.CODMONEDA), 0) AS ULTIMACOTIZACION,  C.TOTALCOMPRA AS TOTALCOMPRA,  CONVERT(VARCHAR(10),C.FECGRA,103) AS FECHAINGRESO, M.CODMONEDA AS CODMONEDA  FROM COMPRAS C INNER JOIN COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA  INNER JOIN MONEDA M ON C.CODMONEDA = M.CODMONEDA  INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL  INNER JOIN TIPOCOMPROBANTE T ON C.CODCOMPROBANTE = T.CODCOMPROBANTE  INNER JOIN PROVEEDOR PRO ON C.CODPROVEEDOR = PRO.CODPROVEEDOR  INNE" + _
           "R JOIN PRODUCTOS P ON CD.CODPRODUCTO = P.CODPRODUCTO  WHERE P.CODEMPRESA = " + empCodigo.ToString + " " + condiciones + " ORDER BY CAST(C.FECHACOMPRA AS DATETIME), NUMTIPOCOMPROORDEN, NROCOMPROBANTE, P.CODIGOBARRA "
        ' There is no Catch here, so a failure reading the XML, opening the connection or running
        ' the query reaches the caller after Finally has closed the connection.
        Try
            ' ReadXml loads the table layout from the file at direccion. That file must define
            ' Detalle and Cabecera with the Campo and Numero columns written below, or the row
            ' assignments fail.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader()
            ' Purchase-level values such as TOTALEXENTA, TOTALIVA, TOTALDESCUENTO and TOTALCOMPRA
            ' repeat on every product line of the same purchase.
            Do While dr.Read() = True
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr.Item("NUMSUCURSAL")
                row.Item("Campo3") = dr.Item("NUMCOMPROBANTE")
                row.Item("Campo4") = dr.Item("NROCOMPROBANTE")
                row.Item("Campo2") = dr.Item("FECHACOMPRA")
                row.Item("Campo5") = dr.Item("PROVEEDOR")
                row.Item("Campo6") = dr.Item("NUMMONEDA")
                row.Item("Campo7") = dr.Item("CODIGO")
                row.Item("Campo8") = dr.Item("DESCRIPCION")
                row.Item("Numero1") = dr.Item("TOTALEXENTA")
                row.Item("Numero2") = dr.Item("TOTALGRAVADA")
                row.Item("Numero3") = dr.Item("TOTALIVA")
                row.Item("Numero4") = dr.Item("COTIZACION")
                row.Item("Numero5") = dr.Item("CANTIDAD")
                ' COSTO is the product's ULTIMOCOSTO as stored now, not the unit cost recorded on
                ' this purchase line, so the same purchase can print a different cost after later
                ' purchases change it.
                row.Item("Numero6") = dr.Item("COSTO")
                'Multiplica costo con cantidad y redondeo
                row.Item("Numero7") = Math.Round((dr.Item("COSTO") * dr.Item("CANTIDAD")), candecimales)
                row.Item("Numero8") = dr.Item("TOTALDESCUENTO")
                row.Item("Numero9") = dr.Item("TOTALCOMPRA")
                ' When the purchase is already in the report currency, the total is copied
                ' unchanged. Otherwise it is multiplied by the purchase's own COTIZACION1, divided
                ' by the report rate and rounded. Example: TOTALCOMPRA 250, COTIZACION 7000,
                ' cotizacion 1 and candecimales 0 give 1750000. cotizacion must be non-zero
                ' whenever a purchase is in another currency.
                If dr.Item("CODMONEDA") = moneda_informe Then
                    row.Item("Numero10") = dr.Item("TOTALCOMPRA")
                Else
                    row.Item("Numero10") = Math.Round(((dr.Item("TOTALCOMPRA") * dr.Item("COTIZACION")) / cotizacion), candecimales)
                End If
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            ' The single heading row carries the title code, company name and the from/to
            ' descriptions chosen by the user. Campo29 keeps the report rate used in the
            ' conversions above.
            row = ds.Tables("Cabecera").NewRow
            row.Item("Numero1") = titulo
            row.Item("Campo1") = empDescripcion
            row.Item("Campo16") = suc_descripcion_desde
            row.Item("Campo17") = suc_descripcion_hasta
            row.Item("Campo18") = cod_descripcion_desde
            row.Item("Campo19") = cod_descripcion_hasta
            row.Item("Campo24") = comprobante_descripcion_desde
            row.Item("Campo25") = comprobante_descripcion_hasta
            row.Item("Campo26") = moneda_descripcion_desde
            row.Item("Campo27") = moneda_descripcion_hasta
            row.Item("Campo14") = fecha_desde
            row.Item("Campo15") = fecha_hasta
            row.Item("Campo28") = moneda_descripcion
            row.Item("Campo29") = cotizacion
            ds.Tables("Cabecera").Rows.Add(row)
        Finally
            ser.Cerrar(sqlc)
        End Try
        ' The shared ds is returned, so the next call to any report method of this class clears
        ' what the caller received.
        Return ds
    End Function
    ''' <summary>
    ''' Uses the same joins as the summary report, but line totals come from the line's own costs.
    ''' tipoTotal 0 uses the net COSTOUNITARIO, and any other value uses the gross COSTOBRUTO. The
    ''' query rounds the same-currency totals to candecimales. The cross-currency totals arrive
    ''' unrounded and are divided and rounded in the loop. condiciones is appended raw after the
    ''' company filter.
    ''' </summary>
    Public Function InfMovimientoCompras(ByVal moneda_informe As Long, ByVal moneda_descripcion As String, ByVal cotizacion As Decimal, ByVal candecimales As Integer, ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, ByVal codigo_desde As String, ByVal cod_descripcion_desde As String, ByVal codigo_hasta As String, ByVal cod_descripcion_hasta As String, ByVal comprobante_desde As String, ByVal comprobante_descripcion_desde As String, ByVal comprobante_hasta As String, ByVal comprobante_descripcion_hasta As String, ByVal producto_desde As String, ByVal producto_descripcion_desde As String, ByVal producto_hasta As String, ByVal producto_descripcion_hasta As String, ByVal moneda_desde As String, ByVal moneda_descripcion_desde As String, ByVal moneda_hasta As String, ByVal moneda_descripcion_hasta As String, ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal condiciones As String, ByVal TARJETA As Long, ByVal ESN As Long, ByVal SIMCARD As Long, ByVal titulo As Byte, ByVal tipoTotal As Byte) As DataSet
        ds.Clear()
        Dim campoNeto As String = ""
        Dim campoBruto As String = ""
        Dim conexion_detalle As New SqlConnection
        Dim cmd_detalle As New SqlCommand
        Dim consulta As String = ""
        sql = ""
        ' NROCOMPROBANTEORDEN is padded to 10 characters here, against 20 in the summary report.
        ' Rows are ordered by branch, voucher type, voucher number and barcode, not by date.
        sql = " SELECT RTRIM(S.DESSUCURSAL) AS SUCURSAL,  REPLICATE('0',5-LEN(S.NUMSUCURSAL))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSALORDEN,  REPLICATE('0',5-LEN(T.NUMTIPOCOMPRO))+LTRIM(RTRIM(T.NUMTIPOCOMPRO)) AS NUMTIPOCOMPROORDEN,  REPLICATE('0',10-LEN(C.NUMCOMPRA))+LTRIM(RTRIM(C.NUMCOMPRA)) AS NROCOMPROBANTEORDEN,  CONVERT(VARCHAR(10),C.FECHACOMPRA,103) AS FECHACOMPRA, " & _
        " RTRIM(T.NUMTIPOCOMPRO) AS TIPOCOMPROBANTE, RTRIM (C.NUMCOMPRA) AS NROCOMPROBANTE, " & _
        " RTRIM(PRO.APELLIDO)+' '+RTRIM(PRO.NOMBRE) AS PROVEEDOR, " & _
        " C.TOTALEXENTA, C.TOTALGRAVADA, C.TOTALIVA, " & _
        " M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, " & _
        " C.COTIZACION1 AS COTIZACION, RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
        " CD.CANTIDADCOMPRA AS CANTIDAD, CD.COSTOUNITARIO AS COSTOUNITARIO, CD.COSTOBRUTO, " & _
        " ISNULL(CD.COSTOPROMEDIO,0) AS COSTOPPRECALCULADO, " & _
        " ISNULL((SELECT FACTORVENTA FROM COTIZACION WHERE FECHAMOVIMIENTO = " & _
        " (SELECT  MAX(FECHAMOVIMIENTO) AS MAXIMO FROM COTIZACION WHERE CODEMPRESA = " + empCodigo.ToString + " " & _
        " AND CODMONEDA = P.CODMONEDA  AND FECHAMOVIMIENTO <= C.FECHACOMPRA)" & _
        "AND CODEMPRESA = " + empCodigo.ToString + "  AND CODMONEDA = P.CODMONEDA), 0) AS ULTIMACOTIZACION, " & _
        " ROUND(CD.CANTIDADCOMPRA * CD.COSTOUNITARIO, " + candecimales.ToString + ") AS TOTALCOMPRANETO, " & _
        " ROUND(CD.CANTIDADCOMPRA * CD.COSTOBRUTO, " + candecimales.ToString + ") AS TOTALCOMPRABRUTO, " & _
        " CD.CANTIDADCOMPRA * CD.COSTOUNITARIO * C.COTIZACION1 AS TOTALCOMPRAINFORMENETO, " & _
        " CD.CANTIDADCOMPRA * CD.COSTOBRUTO * C.COTIZACION1 AS TOTALCOMPRAINFORMEBRUTO " & _
        " FROM COMPRAS C INNER JOIN COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " & _
        " INNER JOIN MONEDA M ON C.CODMONEDA = M.CODMONEDA " & _
        " INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL " & _
        " INNER JOIN TIPOCOMPROBANTE T ON C.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
        " INNER JOIN PROVEEDOR PRO ON C.CODPROVEEDOR = PRO.CODPROVEEDOR " & _
        " INNER JOIN PRODUCTOS P ON CD.CODPRODUCTO = P.CODPRODUCTO " & _
        " WHERE P.CODEMPRESA = " + empCodigo.ToString + " " + condiciones + " ORDER BY NUMSUCURSALORDEN, NUMTIPOCOMPROORDEN, NROCOMPROBANTEORDEN, P.CODIGOBARRA "
        ' Exceptions are shown in a message box instead of reaching the caller. The method still
        ' returns ds holding whatever rows were added before the failure.
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            ser.Abrir(conexion_detalle)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd_detalle.Connection = conexion_detalle
            dr = cmd.ExecuteReader()
            Do While dr.Read = True
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr.Item("SUCURSAL")
                row.Item("Campo2") = dr.Item("FECHACOMPRA")
                row.Item("Campo3") = dr.Item("TIPOCOMPROBANTE")
                row.Item("Campo4") = dr.Item("NROCOMPROBANTE")
                row.Item("Campo5") = dr.Item("PROVEEDOR")
                row.Item("Numero1") = dr.Item("TOTALEXENTA")
                row.Item("Numero2") = dr.Item("TOTALGRAVADA")
                row.Item("Numero3") = dr.Item("TOTALIVA")
                row.Item("Campo6") = dr.Item("MONEDA")
                row.Item("Campo9") = dr.Item("NUMMONEDA")
                row.Item("Numero4") = dr.Item("COTIZACION")
                row.Item("Campo7") = dr.Item("CODIGO")
                row.Item("Campo8") = dr.Item("DESCRIPCION")
                row.Item("Numero5") = dr.Item("CANTIDAD")
                row.Item("Numero6") = dr.Item("COSTOBRUTO")
                row.Item("Numero9") = dr.Item("COSTOUNITARIO")
                ' Numero7 is the line total in the purchase currency, already rounded by the
                ' query.
                If tipoTotal = 0 Then
                    row.Item("Numero7") = dr.Item("TOTALCOMPRANETO")
                Else
                    row.Item("Numero7") = dr.Item("TOTALCOMPRABRUTO")
                End If
                ' Example for another currency with tipoTotal 0: quantity 2, COSTOUNITARIO 50 and
                ' COTIZACION1 7000 give TOTALCOMPRAINFORMENETO 700000. With cotizacion 7000 and
                ' candecimales 2, Numero8 becomes 100.00. cotizacion must be non-zero for such
                ' lines.
                If moneda_informe = dr.Item("CODMONEDA") Then
                    If tipoTotal = 0 Then
                        row.Item("Numero8") = dr.Item("TOTALCOMPRANETO")
                    Else
                        row.Item("Numero8") = dr.Item("TOTALCOMPRABRUTO")
                    End If
                Else
                    If tipoTotal = 0 Then
                        row.Item("Numero8") = Math.Round(((dr.Item("TOTALCOMPRAINFORMENETO")) / cotizacion), candecimales)
                    Else
                        row.Item("Numero8") = Math.Round(((dr.Item("TOTALCOMPRAINFORMEBRUTO")) / cotizacion), candecimales)
                    End If
                End If
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            row = ds.Tables("Cabecera").NewRow
            row.Item("Numero1") = titulo
            row.Item("Campo1") = empDescripcion
            ' Campo2 names the cost basis in the heading and matches the tipoTotal choice applied
            ' to every detail row.
            If tipoTotal = 0 Then
                row.Item("Campo2") = "Unitario"
            Else
                row.Item("Campo2") = "Bruto"
            End If
            row.Item("Campo16") = suc_descripcion_desde
            row.Item("Campo17") = suc_descripcion_hasta
            row.Item("Campo18") = cod_descripcion_desde
            row.Item("Campo19") = cod_descripcion_hasta
            row.Item("Campo24") = comprobante_descripcion_desde
            row.Item("Campo25") = comprobante_descripcion_hasta
            row.Item("Campo20") = producto_descripcion_desde
            row.Item("Campo21") = producto_descripcion_hasta
            row.Item("Campo26") = moneda_descripcion_desde
            row.Item("Campo27") = moneda_descripcion_hasta
            row.Item("Campo14") = fecha_desde
            row.Item("Campo15") = fecha_hasta
            row.Item("Campo28") = moneda_descripcion
            row.Item("Campo29") = cotizacion
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
            ser.Cerrar(conexion_detalle)
        End Try
        Return ds
    End Function
#End Region
    ''' <summary>
    ''' Lists payment orders with their currency, supplier and branch. Through ORDENPAGOCHEQUE and
    ''' DEBITOS it adds the bank and account, cheque date and cheque number of the linked debits. It
    ''' also adds the number and voucher type of the purchase the order pays. Each linked value is a
    ''' separate MAX over the order's debits, so an order paid with several cheques shows the
    ''' highest of each column, and these need not come from the same cheque. Missing links give 0
    ''' or an empty string through ISNULL. The query has no ORDER BY, so row order is left to the
    ''' server.
    ''' </summary>
    Public Function InfOrdenPago(ByVal Condiciones As String) As DataSet
        ds.Clear()
        sql = ""
        sql = "SELECT O.NROORDEN, RTRIM(M.CODMONEDA) AS CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
        " RTRIM(P.CODPROVEEDOR) AS CODPROVEEDOR, RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, RTRIM(P.APELLIDO)+' '+RTRIM(P.NOMBRE) AS PROVEEDOR, RTRIM(RUC) AS RUC, " & _
        " RTRIM(S.CODSUCURSAL) AS CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
        " CONVERT(VARCHAR(10), O.FECORDEN, 103)AS FECORDEN, RTRIM(O.CONCEPTO) AS CONCEPTO, ISNULL(O.IMPORTE,0) AS IMPORTE, " & _
        " ((ISNULL((SELECT MAX(OPC.CODDEBITO) AS DEBITO FROM ORDENPAGOCHEQUE OPC, DEBITOS DC, CUENTABANCARIA CB, BANCO B WHERE " & _
        " OPC.CODEMPRESA = O.CODEMPRESA AND OPC.NROORDEN = O.NROORDEN" & _
        " GROUP BY OPC.NROORDEN,OPC.CODEMPRESA), 0))) AS CODDEBITO, " & _
        " ((ISNULL((SELECT RTRIM(MAX(B.DESBANCO))+'-' +RTRIM(MAX(DC.NUMCUENTA)) AS CTA" & _
        " FROM ORDENPAGOCHEQUE OPC, DEBITOS DC, CUENTABANCARIA CB, BANCO B" & _
        " WHERE " & _
        " OPC.CODEMPRESA = O.CODEMPRESA AND OPC.NROORDEN = O.NROORDEN" & _
        " AND DC.CODDEBITO = OPC.CODDEBITO" & _
        " AND B.CODBANCO = DC.CODBANCO" & _
        " GROUP BY OPC.NROORDEN,OPC.CODEMPRESA), ''))) AS BANCONUMCUENTA, " & _
        " ((ISNULL((SELECT CONVERT(VARCHAR(10),MAX(DC.FECHA),103) AS CTA" & _
        " FROM ORDENPAGOCHEQUE OPC, DEBITOS DC" & _
        " WHERE " & _
        " OPC.CODEMPRESA = O.CODEMPRESA AND OPC.NROORDEN = O.NROORDEN" & _
        " AND DC.CODDEBITO = OPC.CODDEBITO" & _
        " GROUP BY OPC.NROORDEN,OPC.CODEMPRESA), ''))) AS FECHACHEQUE, " & _
        " ((ISNULL((SELECT RTRIM(MAX(DC.NUMBOLETA)) AS CTA" & _
        " FROM ORDENPAGOCHEQUE OPC, DEBITOS DC" & _
        " WHERE" & _
        " OPC.CODEMPRESA = O.CODEMPRESA AND OPC.NROORDEN = O.NROORDEN" & _
        " AND DC.CODDEBITO = OPC.CODDEBITO" & _
        " GROUP BY OPC.NROORDEN,OPC.CODEMPRESA), ''))) AS NUMCHEQUE, " & _
        " ISNULL(O.CODCOMPRA,0)  AS CODCOMPRA, ISNULL(O.NUMEROCUOTA,0) AS NUMEROCUOTA, ISNULL(O.COTIZACION1,0) AS COTIZACION1, " & _
        " ISNULL(rtrim(cast((SELECT C.NUMCOMPRA  FROM COMPRAS C WHERE C.CODEMPRESA = " + empCodigo.ToString + " AND O.CODCOMPRA = C.CODCOMPRA) AS VARCHAR(40))),'') AS NUMCOMPRA, " & _
        " ISNULL(rtrim(cast((SELECT RTRIM(TC.DESCOMPROBANTE) FROM COMPRAS C, TIPOCOMPROBANTE TC WHERE C.CODEMPRESA = " + empCodigo.ToString + " AND O.CODCOMPRA = C.CODCOMPRA AND TC.CODCOMPROBANTE = C.CODCOMPROBANTE) AS VARCHAR(40))),'') AS DESCOMPROBANTE " & _
        " FROM ORDENPAGO O, MONEDA M, PROVEEDOR P, SUCURSAL S " & _
        " WHERE O.CODMONEDA = M.CODMONEDA AND O.CODPROVEEDOR = P.CODPROVEEDOR AND S.CODSUCURSAL = O.CODSUCURSAL " & _
        " AND O.CODEMPRESA = " + empCodigo.ToString + " " + Condiciones + " "
        ' There is no Catch at either level, so errors reach the caller after the Finally blocks
        ' have closed the connection.
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Try
                ' One Detalle row per payment order; the Cabecera row carries only the company
                ' name.
                Do While dr.Read
                    row = ds.Tables("Detalle").NewRow
                    row.Item("Campo1") = dr.Item("NROORDEN")
                    row.Item("Campo2") = dr.Item("DESSUCURSAL")
                    row.Item("Campo3") = dr.Item("PROVEEDOR")
                    row.Item("Campo4") = dr.Item("NUMMONEDA")
                    row.Item("Campo5") = dr.Item("FECORDEN")
                    row.Item("Campo6") = dr.Item("CONCEPTO")
                    row.Item("Numero1") = dr.Item("IMPORTE")
                    row.Item("Numero2") = dr.Item("COTIZACION1")
                    row.Item("Campo7") = dr.Item("NUMCOMPRA")
                    row.Item("Campo8") = dr.Item("DESCOMPROBANTE")
                    row.Item("Campo9") = dr.Item("RUC")
                    row.Item("Campo10") = dr.Item("BANCONUMCUENTA")
                    row.Item("Campo11") = dr.Item("NUMCHEQUE")
                    row.Item("Campo12") = dr.Item("FECHACHEQUE")
                    ds.Tables("Detalle").Rows.Add(row)
                Loop
                row = ds.Tables("Cabecera").NewRow
                row.Item("Campo1") = empDescripcion
                ds.Tables("Cabecera").Rows.Add(row)
            Finally
                ser.Cerrar(sqlc)
            End Try
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function
End Class
