Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO
Imports System.Globalization

Partial Public Class Exportar

#Region "Exportar Transacciones de tipo Venta"

    ''' <summary>
    ''' Exports sales to TRANSACCIONVENTA and DETALLETRANSACCIONVENTA on sqlc2. For each
    ''' company–branch pair in dtCodigos, it reads the matching sales and their lines from sqlc1,
    ''' one row per sale and product. It then inserts the header and detail rows that are not
    ''' already there. Finally it recomputes the header totals from the stored detail rows. A
    ''' failing line is logged to a file and the loop goes on. It returns False only for an empty
    ''' dtCodigos or an error outside the per-line handler; otherwise it returns True, even if some
    ''' lines were logged as errors.
    ''' </summary>
    Public Function Exportar_TransaccionVenta(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable, ByVal condicionFecha As String, ByVal condicionSucursal As String) As Boolean

        ' codEmpresaAJ is the company code read from dtCodigos and written to the target tables.
        ' It also decides whether anything is written. codSucursal narrows the source query to one
        ' branch and the branches under it.
        Dim codEmpresaAJ As Long, codSucursal As Long

        ' An empty code table ends the export before any connection work, so nothing needs
        ' closing.
        If dtCodigos.Rows.Count = 0 Then MsgBox("No existe código de Sucursal - Empresa") : Return False
        ' Opened outside the Try. The Finally below closes both connections whatever happens
        ' inside the loop.
        Me.AbrirConexiones()

        ' The caller passes only the comparison part, such as "between ... and ...", and it is
        ' prefixed with the sale date column. An empty or blank condition adds no date filter.
        ' condicionSucursal is appended unchanged, so it must be empty or start with its own
        ' "and".
        If condicionFecha.Trim.Length > 0 Then
            condicionFecha = " and V.FECHAVENTA " & condicionFecha
        End If
        Try
            Dim i As Integer

            ' Each row of dtCodigos runs the whole query-and-write cycle independently, and its
            ' index i becomes part of any error file name.
            For i = 0 To dtCodigos.Rows.Count - 1

                ' dtDetalle is shared across iterations and across both export functions. Clearing
                ' it keeps rows from the previous company–branch pair from being written again.
                dtDetalle.Rows.Clear()

                ' Both columns must be present and non-null in every dtCodigos row; the implicit
                ' conversion to Long fails otherwise, and the outer handler ends the export.
                codEmpresaAJ = dtCodigos.Rows(i).Item("CODEMPRESA")
                codSucursal = dtCodigos.Rows(i).Item("CODSUCURSAL")

                ' Two SELECTs joined by UNION ALL, each grouped by sale and product. The first
                ' takes paid lines (DESC <> 100); its CANTIDADBONIFICADA adds up the same
                ' product's 100%-discount lines in that sale. The second takes promotion lines
                ' (CODPRODUCTOPROMOCION set, DESC = 100) whose product has exactly one line in the
                ' sale, so it has no paid line; it reports CANTIDADVENTA 0 and the quantity as
                ' bonus. Column names come from the first SELECT. Both require a sale holding some
                ' line of provider '80009641-0', a product of that provider, and a seller with
                ' scale '1'.
                sql1 = " select V.CODVENTA, " & vbNewLine & _
                        " cast(max(V.NUMVENTA) as numeric(18,0)) as NUMVENTA, " & vbNewLine & _
                        " isnull(cast(max(PE.NUMPEDIDO) as varchar(18)), '') as NUMPEDIDO, " & vbNewLine & _
                        " max(V.CODCLIENTE) as CODCLIENTE, " & vbNewLine & _
                        " rtrim(max(CL.NUMCLIENTE)) as NUMCLIENTE, " & vbNewLine & _
                        " case when len(max(CL.CONDICIONVENTA)) > 0 then max(CL.CONDICIONVENTA) " & vbNewLine & _
                        " else max(CL.NUMCLIENTE) end as NUMCUENTA, " & vbNewLine & _
                        " cast(max(D.NUMDIVISION) as integer) as NUMDIVISION, " & vbNewLine & _
                        " isnull(max(V.CODVENDEDOR), 0) as CODVENDEDOR, " & vbNewLine & _
                        " cast(max(VE.NUMVENDEDOR) as integer) as NUMVENDEDOR, ISNULL(CAST(RTRIM(max(VE.PUNTOEXPEDISION)) AS INTEGER),0) AS CODIGOAJ, " & vbNewLine & _
                        " max(V.CODSUCURSAL) as CODAGENCIA, " & vbNewLine & _
                        " cast(max(S.NUMSUCURSAL) as integer) as NUMAGENCIA, " & vbNewLine & _
                        " isnull(max(VD.CODSUCURSAL), 0) as CODDEPOSITO, " & vbNewLine & _
                        " cast(max(SS.NUMSUCURSAL) as integer) as NUMDEPOSITO, " & vbNewLine & _
                        " max(V.CODMONEDA) as CODMONEDA, " & vbNewLine & _
                        " max(V.FECHAVENTA) as FECHAVENTA, " & vbNewLine & _
                        " isnull(cast(max(CP.PLAZO) as numeric(5,0)), 0) as PLAZO, " & vbNewLine & _
                        " isnull(cast(max(V.PORCENTAJEDESCUENTO) as numeric(18,5)), 0) as PORCENTAJEDESCUENTO, " & vbNewLine & _
                        " case isnull(max(V.TIPOPRECIO), 0) when 1 then 'E' else 'N' end as TIPOPRECIO, " & vbNewLine & _
                        " isnull(cast(max(V.TOTALEXENTA + V.TOTALGRAVADA + V.TOTALIVA) as numeric(18,5)), 0) as TOTALVENTA, " & vbNewLine & _
                        " isnull(cast(max(V.TOTALIVA) as numeric(18,5)), 0) as TOTALIVA, " & vbNewLine & _
                        " isnull(cast(max(V.TOTALEXENTA + V.TOTALGRAVADA) as numeric(18,5)), 0) as TOTALNETOVENTA, " & vbNewLine & _
                        " isnull(cast(max(V.TOTALDESCUENTO) as numeric(18,5)), 0) as TOTALDESCUENTO, " & vbNewLine & _
                        " VD.CODPRODUCTO, rtrim(max(P.CODIGOBARRA)) as CODIGOBARRA, " & vbNewLine & _
                        " rtrim(max(P.CODIGOORIGINAL)) as CODIGOORIGINAL, " & vbNewLine & _
                        " cast(max(VD.PRECIOVENTABRUTO) as numeric(18,5)) as PRECIOBRUTO, " & vbNewLine & _
                        " max(P.CODIVA) as CODIVA, " & vbNewLine & _
                        " cast(max(I.NUMIVA) as integer) as NUMIVA, " & vbNewLine & _
                        " cast(max(VD.IVA) as numeric(18,5)) as IVA, " & vbNewLine & _
                        " cast(sum(VD.CANTIDADVENTA) as numeric(18,5)) as CANTIDADVENTA, " & vbNewLine & _
                        " isnull((select sum(VD1.CANTIDADVENTA) from VENTASDETALLE VD1 where VD1.CODVENTA = max(V.CODVENTA) " & vbNewLine & _
                        " and VD1.CODPRODUCTO = max(P.CODPRODUCTO) and VD1.[DESC] = 100), 0) as CANTIDADBONIFICADA, " & vbNewLine & _
                        " isnull((select sum(CANTIDADPEDIDO) from PEDIDODETALLE where CODPEDIDO = max(PE.CODPEDIDO) and CODPRODUCTO = max(P.CODPRODUCTO)),0) as CANTIDADPEDIDO, " & vbNewLine & _
                        " cast(sum(VD.PRECIOVENTABRUTO * ((100 - VD.[DESC])) / 100) as numeric(18,5)) as PRECIONETO, " & vbNewLine & _
                        " cast(sum(VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO) as numeric(18,5)) as MONTOTOTAL, " & vbNewLine & _
                        " cast(sum(VD.CANTIDADVENTA * (VD.PRECIOVENTABRUTO - (VD.PRECIOVENTABRUTO / I.COHEFICIENTE))) as numeric(18,5)) as MONTOIVA, " & vbNewLine & _
                        " cast(sum((VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO) / I.COHEFICIENTE) as numeric(18,5)) as MONTONETOIVA, " & vbNewLine & _
                        " cast(min(VD.[DESC]) as numeric(18,5)) as DESCUENTO, " & vbNewLine & _
                        " cast(sum(VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO * (VD.[DESC]) / 100) as numeric(18,5)) as MONTODESCUENTO, " & vbNewLine & _
                        " isnull(max(CL.CODLISTA), 0) as CODLISTA, " & vbNewLine & _
                        " isnull(rtrim(max(TL.NUMLISTA)), '0') as NUMLISTA " & vbNewLine & _
                        " from VENTAS V " & vbNewLine & _
                        " inner join VENTASDETALLE VD on V.CODVENTA = VD.CODVENTA " & vbNewLine & _
                        " inner join SUCURSAL S on V.CODSUCURSAL = S.CODSUCURSAL " & vbNewLine & _
                        " inner join SUCURSAL SS on VD.CODSUCURSAL = SS.CODSUCURSAL " & vbNewLine & _
                        " inner join PRODUCTOS P on VD.CODPRODUCTO = P.CODPRODUCTO " & vbNewLine & _
                        " inner join IVA I on P.CODIVA = I.CODIVA " & vbNewLine & _
                        " inner join CLIENTES CL on V.CODCLIENTE = CL.CODCLIENTE " & vbNewLine & _
                        " inner join DIVISION D on CL.CODDIVISION = D.CODDIVISION " & vbNewLine & _
                        " inner join PEDIDO PE on V.CODPEDIDO = PE.CODPEDIDO " & vbNewLine & _
                        " inner join VENDEDOR VE on PE.CODVENDEDOR = VE.CODVENDEDOR " & vbNewLine & _
                        " left outer join CONDICIONPAGO CP on V.MODALIDADPAGO = CP.CODCONDICION " & vbNewLine & _
                        " left outer join TIPOLISTA TL on CL.CODLISTA = TL.CODLISTA " & vbNewLine & _
                        " where V.CODEMPRESA = " & codEmpresa & condicionFecha & condicionSucursal & vbNewLine & _
                        " and VD.[DESC] <> 100 " & vbNewLine & _
                        " and V.CODVENTA in(select VD1.CODVENTA from VENTASDETALLE VD1 inner join PRODUCTOS P1 " & vbNewLine & _
                        "               on VD1.CODPRODUCTO = P1.CODPRODUCTO where P1.CODPROVEEDOR " & vbNewLine & _
                        "               in(select CODPROVEEDOR from PROVEEDOR where NUMPROVEEDOR = '80009641-0')) " & vbNewLine & _
                        " /*and CL.OBSERVACION like 'NUMCUENTA= %'*/ /*and len(CL.CONDICIONVENTA) > 0*/ " & vbNewLine & _
                        " and (S.CODSUCURSAL = " & codSucursal & " or S.CODSUCURSAL in(select CODSUCURSAL from SUCURSAL where CODSUCURSALPERTENECE = " & codSucursal & ")) " & vbNewLine & _
                        " and VE.CODESCALA in(select CODESCALA from ESCALATARJETAS where NUMESCALA = '1') " & vbNewLine & _
                        " AND  P.CODPROVEEDOR in (select CODPROVEEDOR from PROVEEDOR where NUMPROVEEDOR = '80009641-0')  " & vbNewLine & _
                        " group by V.CODVENTA, VD.CODPRODUCTO " & vbNewLine & _
                        " " & vbNewLine & _
                        " union all /*PRODUCTOS BONIFICADOS por otros productos*/ " & vbNewLine & _
                        " " & vbNewLine & _
                        " select V.CODVENTA, " & vbNewLine & _
                        " cast(max(V.NUMVENTA) as numeric(18,0)) as NUMVENTA, " & vbNewLine & _
                        " isnull(cast(max(PE.NUMPEDIDO) as varchar(18)), '') as NUMPEDIDO, " & vbNewLine & _
                        " max(V.CODCLIENTE) as CODCLIENTE, " & vbNewLine & _
                        " rtrim(max(CL.NUMCLIENTE)) as NUMCLIENTE, " & vbNewLine & _
                        " case when len(max(CL.CONDICIONVENTA)) > 0 then max(CL.CONDICIONVENTA) " & vbNewLine & _
                        " else max(CL.NUMCLIENTE) end as NUMCLIENTE, " & vbNewLine & _
                        " cast(max(D.NUMDIVISION) as integer) as NUMDIVISION, " & vbNewLine & _
                        " isnull(max(V.CODVENDEDOR), 0) as CODVENDEDOR, " & vbNewLine & _
                        " cast(max(VE.NUMVENDEDOR) as integer) as NUMVENDEDOR, ISNULL(CAST(RTRIM(max(VE.PUNTOEXPEDISION)) AS INTEGER),0) AS CODIGOAJ, " & vbNewLine & _
                        " max(V.CODSUCURSAL) as CODAGENCIA, " & vbNewLine & _
                        " cast(max(S.NUMSUCURSAL) as integer) as NUMAGENCIA, " & vbNewLine & _
                        " isnull(max(VD.CODSUCURSAL), 0) as CODDEPOSITO, " & vbNewLine & _
                        " cast(max(SS.NUMSUCURSAL) as integer) as NUMDEPOSITO, " & vbNewLine & _
                        " max(V.CODMONEDA) as CODMONEDA, " & vbNewLine & _
                        " max(V.FECHAVENTA) as FECHAVENTA, " & vbNewLine & _
                        " isnull(cast(max(CP.PLAZO) as numeric(5,0)), 0) as PLAZO, " & vbNewLine & _
                        " isnull(cast(max(V.PORCENTAJEDESCUENTO) as numeric(18,5)), 0) as PORCENTAJEDESCUENTO, " & vbNewLine & _
                        " case isnull(max(V.TIPOPRECIO), 0) when 1 then 'E' else 'N' end as TIPOPRECIO, " & vbNewLine & _
                        " isnull(cast(max(V.TOTALEXENTA + V.TOTALGRAVADA + V.TOTALIVA) as numeric(18,5)), 0) as TOTALVENTA, " & vbNewLine & _
                        " isnull(cast(max(V.TOTALIVA) as numeric(18,5)), 0) as TOTALIVA, " & vbNewLine & _
                        " isnull(cast(max(V.TOTALEXENTA + V.TOTALGRAVADA) as numeric(18,5)), 0) as TOTALNETOVENTA, " & vbNewLine & _
                        " isnull(cast(max(V.TOTALDESCUENTO) as numeric(18,5)), 0) as TOTALDESCUENTO, " & vbNewLine & _
                        " VD.CODPRODUCTO, rtrim(max(P.CODIGOBARRA)) as CODIGOBARRA, " & vbNewLine & _
                        " rtrim(max(P.CODIGOORIGINAL)) as CODIGOORIGINAL, " & vbNewLine & _
                        " cast(max(VD.PRECIOVENTABRUTO) as numeric(18,5)) as PRECIOBRUTO, " & vbNewLine & _
                        " max(P.CODIVA) as CODIVA, " & vbNewLine & _
                        " cast(max(I.NUMIVA) as integer) as NUMIVA, " & vbNewLine & _
                        " cast(max(VD.IVA) as numeric(18,5)) as IVA, " & vbNewLine & _
                        " 0 as CANTIDADVENTA, cast(sum(VD.CANTIDADVENTA) as numeric(18,5)) as CANTIDADBONIFICADA, " & vbNewLine & _
                        " isnull((select sum(CANTIDADPEDIDO) from PEDIDODETALLE where " & vbNewLine & _
                        " CODPEDIDO = max(PE.CODPEDIDO) and CODPRODUCTO = max(P.CODPRODUCTO)),0) as CANTIDADPEDIDO, " & vbNewLine & _
                        " cast(sum(VD.PRECIOVENTABRUTO * ((100 - VD.[DESC])) / 100) as numeric(18,5)) as PRECIONETO, " & vbNewLine & _
                        " cast(sum(VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO) as numeric(18,5)) as MONTOTOTAL, " & vbNewLine & _
                        " cast(sum(VD.CANTIDADVENTA * (VD.PRECIOVENTABRUTO - (VD.PRECIOVENTABRUTO / I.COHEFICIENTE))) as numeric(18,5)) as MONTOIVA, " & vbNewLine & _
                        " cast(sum((VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO) / I.COHEFICIENTE) as numeric(18,5)) as MONTONETOIVA, " & vbNewLine & _
                        " cast(min(VD.[DESC]) as numeric(18,5)) as DESCUENTO, " & vbNewLine & _
                        " cast(sum(VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO * (VD.[DESC]) / 100) as numeric(18,5)) as MONTODESCUENTO, " & vbNewLine & _
                        " isnull(max(CL.CODLISTA), 0) as CODLISTA, " & vbNewLine & _
                        " isnull(rtrim(max(TL.CODLISTA)), '0') as NUMLISTA " & vbNewLine & _
                        " from VENTAS V " & vbNewLine & _
                        " inner join VENTASDETALLE VD on V.CODVENTA = VD.CODVENTA " & vbNewLine & _
                        " inner join SUCURSAL S on V.CODSUCURSAL = S.CODSUCURSAL " & vbNewLine & _
                        " inner join SUCURSAL SS on VD.CODSUCURSAL = SS.CODSUCURSAL " & vbNewLine & _
                        " inner join PRODUCTOS P on VD.CODPRODUCTO = P.CODPRODUCTO " & vbNewLine & _
                        " inner join IVA I on P.CODIVA = I.CODIVA " & vbNewLine & _
                        " inner join CLIENTES CL on V.CODCLIENTE = CL.CODCLIENTE " & vbNewLine & _
                        " inner join DIVISION D on CL.CODDIVISION = D.CODDIVISION " & vbNewLine & _
                        " inner join PEDIDO PE on V.CODPEDIDO = PE.CODPEDIDO " & vbNewLine & _
                        " inner join VENDEDOR VE on PE.CODVENDEDOR = VE.CODVENDEDOR " & vbNewLine & _
                        " left outer join CONDICIONPAGO CP on V.MODALIDADPAGO = CP.CODCONDICION " & vbNewLine & _
                        " left outer join TIPOLISTA TL on CL.CODLISTA = TL.CODLISTA " & vbNewLine & _
                        " where V.CODEMPRESA = " & codEmpresa & condicionFecha & condicionSucursal & vbNewLine & _
                        " and VD.CODPRODUCTOPROMOCION is not null " & vbNewLine & _
                        " and VD.[DESC] = 100 " & vbNewLine & _
                        " and (select count(CODVENTA) from VENTASDETALLE where CODVENTA = V.CODVENTA and CODPRODUCTO = VD.CODPRODUCTO) = 1 " & vbNewLine & _
                        " and V.CODVENTA in(select VD1.CODVENTA from VENTASDETALLE VD1 inner join PRODUCTOS P1 " & vbNewLine & _
                        "               on VD1.CODPRODUCTO = P1.CODPRODUCTO where P1.CODPROVEEDOR " & vbNewLine & _
                        "               in(select CODPROVEEDOR from PROVEEDOR where NUMPROVEEDOR = '80009641-0')) " & vbNewLine & _
                        " /*and CL.OBSERVACION like 'NUMCUENTA= %'*/ /*and len(CL.CONDICIONVENTA) > 0*/ " & vbNewLine & _
                        " and (S.CODSUCURSAL = " & codSucursal & " or S.CODSUCURSAL in(select CODSUCURSAL from SUCURSAL where CODSUCURSALPERTENECE = " & codSucursal & ")) " & vbNewLine & _
                        " and VE.CODESCALA in(select CODESCALA from ESCALATARJETAS where NUMESCALA = '1') " & vbNewLine & _
                        " AND  P.CODPROVEEDOR in (select CODPROVEEDOR from PROVEEDOR where NUMPROVEEDOR = '80009641-0')  " & vbNewLine & _
                        " group by V.CODVENTA, VD.CODPRODUCTO " & vbNewLine
                ' sqlc1 is the source connection; all writes below use sqlc2, so reading and
                ' writing never share a connection.
                cmd1.Connection = Me.sqlc1
                cmd1.CommandText = sql1
                ' CommandTimeout is in seconds, so the limit on this query is very large.
                cmd1.CommandTimeout = 300000
                da1 = New SqlClient.SqlDataAdapter(cmd1)
                ' Fill adds the query rows to the cleared dtDetalle, using the column aliases from
                ' the first SELECT of the union.
                da1.Fill(dtDetalle)

                ' A pair with no matching sales writes nothing and moves on to the next dtCodigos
                ' row.
                If dtDetalle.Rows.Count > 0 Then
                    ' Every field travels as text so that numbers can be normalized with Replace
                    ' before ValorSqlNumerico parses them. The literal "NULL" marks a value that
                    ' must reach SQL as DBNull.
                    Dim v_nroVenta As String = "", v_codPedido As String = "NULL", v_nroCuenta As String = "", v_nroDivision As String = "", v_nroVendedor As String = "", v_nroAgencia As String = "", v_nroDeposito As String = "", _
                        v_codMoneda As String = "", v_fechaVenta As String = "", v_plazo As String = "", v_porcDescuento As String = "", v_tipoPrecio As String = "", v_totalVenta As String = "", v_totalIva As String = ""
                    Dim v_totalNetoVenta As String = "", v_totalDescuento As String = "", v_nroArticulo As String = "", v_precioBruto As String = "", v_nroIva As String = "", v_porcIva As String = "", v_cantidadVenta As String = ""
                    Dim v_cantidadBonificada As String = "", v_cantidadPedida As String = "", v_precioNeto As String = "", v_montoTotal As String = "", v_montoIva As String = "", v_montoNetoIva As String = ""
                    Dim v_porcDescuentoArt As String = "", v_montoDescuento As String = "", v_nroListaPrecio As String = ""
                    Dim v_dc As Integer

                    ' Each row is one sale and product. Its header insert is skipped once the sale
                    ' exists, so the first row of a sale sets the header fields. The later rows of
                    ' that sale only add detail lines.
                    For v_dc = 0 To dtDetalle.Rows.Count - 1

                        ' NUMVENTA is cast to numeric(18,0) in the query, so its text has no
                        ' decimal part and parses as a whole number.
                        v_nroVenta = dtDetalle.Rows(v_dc).Item("NUMVENTA")
                        ' No order number is exported with a sale, so @NROPEDIDO below always gets
                        ' DBNull.
                        v_codPedido = "NULL"
                        ' NUMCUENTA is the client's CONDICIONVENTA when that has any length,
                        ' otherwise NUMCLIENTE.
                        v_nroCuenta = dtDetalle.Rows(v_dc).Item("NUMCUENTA")
                        ' Hyphens are removed so the account parses as a number, for example
                        ' "1234-5" becomes "12345".
                        v_nroCuenta = v_nroCuenta.Replace("-", "")
                        ' A blank account becomes the "NULL" marker and is stored as DBNull rather
                        ' than failing to parse.
                        If v_nroCuenta.Trim.Length = 0 Then
                            v_nroCuenta = "NULL"
                        End If
                        ' NUMDIVISION is cast to integer in the query and is passed on as the
                        ' division code.
                        v_nroDivision = dtDetalle.Rows(v_dc).Item("NUMDIVISION")
                        ' A positive CODIGOAJ, the trimmed PUNTOEXPEDISION of the order's seller,
                        ' takes precedence over the seller number. For example, CODIGOAJ 0 with
                        ' NUMVENDEDOR 15 yields "15", while CODIGOAJ 7 yields "7".
                        If dtDetalle.Rows(v_dc).Item("CODIGOAJ") > 0 Then
                            v_nroVendedor = dtDetalle.Rows(v_dc).Item("CODIGOAJ")
                        Else
                            v_nroVendedor = dtDetalle.Rows(v_dc).Item("NUMVENDEDOR")
                        End If
                        ' A zero seller code from either source is sent as DBNull instead of 0.
                        If v_nroVendedor.Trim = "0" Then
                            v_nroVendedor = "NULL"
                        End If
                        ' NUMAGENCIA is the number of the sale's branch. By default the deposit
                        ' gets the same number.
                        v_nroAgencia = dtDetalle.Rows(v_dc).Item("NUMAGENCIA")
                        ' The deposit starts equal to the agency. Only the remapped branch below
                        ' gets a different deposit.
                        v_nroDeposito = v_nroAgencia
                        ' Branch number 148 is exported as agency 10 with deposit 5. Every other
                        ' branch keeps its own number for both.
                        Select Case v_nroAgencia
                            Case "148"
                                v_nroAgencia = "10"
                                v_nroDeposito = "5"
                            Case Else

                        End Select
                        ' CODMONEDA is taken as stored in the sale; it must be numeric text for
                        ' ValorSqlNumerico.
                        v_codMoneda = dtDetalle.Rows(v_dc).Item("CODMONEDA")

                        ' The date becomes text in the current culture. The server then reads that
                        ' text under SET LANGUAGE 'spanish' in the insert batch, which reads day
                        ' before month.
                        v_fechaVenta = dtDetalle.Rows(v_dc).Item("FECHAVENTA")
                        v_plazo = dtDetalle.Rows(v_dc).Item("PLAZO")
                        ' The query rounds the percentage to numeric(18,5), so its text carries
                        ' five decimals.
                        v_porcDescuento = dtDetalle.Rows(v_dc).Item("PORCENTAJEDESCUENTO")
                        ' The conversion turns a number written with dot thousands separators and
                        ' a comma decimal into invariant form: "1.234,50000" becomes "1234,50000"
                        ' and then "1234.50000". The same two Replace calls follow every amount
                        ' below, and they give this result only when the current culture writes
                        ' numbers that way.
                        v_porcDescuento = v_porcDescuento.Replace(".", "").Replace(",", ".")
                        v_tipoPrecio = dtDetalle.Rows(v_dc).Item("TIPOPRECIO")
                        ' TOTALVENTA is the sale's exempt plus taxed plus tax totals. It is
                        ' written to the header first and then replaced by the recomputed detail
                        ' sums.
                        v_totalVenta = dtDetalle.Rows(v_dc).Item("TOTALVENTA")
                        v_totalVenta = v_totalVenta.Replace(".", "").Replace(",", ".")
                        v_totalIva = dtDetalle.Rows(v_dc).Item("TOTALIVA")
                        v_totalIva = v_totalIva.Replace(".", "").Replace(",", ".")
                        v_totalNetoVenta = dtDetalle.Rows(v_dc).Item("TOTALNETOVENTA")
                        v_totalNetoVenta = v_totalNetoVenta.Replace(".", "").Replace(",", ".")
                        v_totalDescuento = dtDetalle.Rows(v_dc).Item("TOTALDESCUENTO")
                        v_totalDescuento = v_totalDescuento.Replace(".", "").Replace(",", ".")
                        ' CODIGOORIGINAL is the article number. It goes through ValorSqlNumerico,
                        ' so a code with non-numeric characters raises a format error and is
                        ' logged to a file.
                        v_nroArticulo = dtDetalle.Rows(v_dc).Item("CODIGOORIGINAL")
                        ' PRECIOBRUTO is the largest gross unit price among the grouped lines of
                        ' that product in the sale.
                        v_precioBruto = dtDetalle.Rows(v_dc).Item("PRECIOBRUTO")
                        v_precioBruto = v_precioBruto.Replace(".", "").Replace(",", ".")
                        v_nroIva = dtDetalle.Rows(v_dc).Item("NUMIVA")
                        ' IVA is the line's own tax value (VD.IVA), not the tax table's
                        ' percentage.
                        v_porcIva = dtDetalle.Rows(v_dc).Item("IVA")
                        v_porcIva = v_porcIva.Replace(".", "").Replace(",", ".")
                        ' In rows from the promotion part of the query this is 0. The whole
                        ' quantity is in CANTIDADBONIFICADA instead.
                        v_cantidadVenta = dtDetalle.Rows(v_dc).Item("CANTIDADVENTA")
                        v_cantidadVenta = v_cantidadVenta.Replace(".", "").Replace(",", ".")
                        ' In paid rows this is the quantity of the same product in 100%-discount
                        ' lines of the sale, or 0 when there are none.
                        v_cantidadBonificada = dtDetalle.Rows(v_dc).Item("CANTIDADBONIFICADA")
                        v_cantidadBonificada = v_cantidadBonificada.Replace(".", "").Replace(",", ".")
                        ' CANTIDADPEDIDO adds up the ordered quantity of this product in the
                        ' sale's order, or 0 when the order has no such line.
                        v_cantidadPedida = dtDetalle.Rows(v_dc).Item("CANTIDADPEDIDO")
                        v_cantidadPedida = v_cantidadPedida.Replace(".", "").Replace(",", ".")
                        ' PRECIONETO adds up each line's price after its discount: one line priced
                        ' 100 with DESC 10 gives 90. Two grouped lines add up both net prices.
                        v_precioNeto = dtDetalle.Rows(v_dc).Item("PRECIONETO")
                        v_precioNeto = v_precioNeto.Replace(".", "").Replace(",", ".")
                        ' MONTOTOTAL is quantity times gross price, summed over the grouped lines;
                        ' for example, 2 × 110 = 220.
                        v_montoTotal = dtDetalle.Rows(v_dc).Item("MONTOTOTAL")
                        v_montoTotal = v_montoTotal.Replace(".", "").Replace(",", ".")
                        ' Tax is quantity × (price − price / COHEFICIENTE). With quantity 2, price
                        ' 110 and coefficient 1.1, this gives 2 × (110 − 100) = 20. MONTONETOIVA
                        ' is then 220 / 1.1 = 200.
                        v_montoIva = dtDetalle.Rows(v_dc).Item("MONTOIVA")
                        v_montoIva = v_montoIva.Replace(".", "").Replace(",", ".")
                        v_montoNetoIva = dtDetalle.Rows(v_dc).Item("MONTONETOIVA")
                        v_montoNetoIva = v_montoNetoIva.Replace(".", "").Replace(",", ".")
                        ' DESCUENTO is the smallest line discount of the group, so mixed discounts
                        ' report the lowest.
                        v_porcDescuentoArt = dtDetalle.Rows(v_dc).Item("DESCUENTO")
                        v_porcDescuentoArt = v_porcDescuentoArt.Replace(".", "").Replace(",", ".")
                        ' MONTODESCUENTO is quantity × price × DESC / 100; for example, 2 × 110 ×
                        ' 10 / 100 = 22.
                        v_montoDescuento = dtDetalle.Rows(v_dc).Item("MONTODESCUENTO")
                        v_montoDescuento = v_montoDescuento.Replace(".", "").Replace(",", ".")
                        ' NUMLISTA is the client's price-list number, or '0' when the client has
                        ' no list.
                        v_nroListaPrecio = dtDetalle.Rows(v_dc).Item("NUMLISTA")

                        ' The handler covers only this row. An error here is logged to a file, and
                        ' the loop continues with the next row of the same sale.
                        Try
                            ' Only company code 6 is written. For any other codEmpresaAJ, rows are
                            ' read and normalized but nothing is inserted.
                            If codEmpresaAJ = 6 Then
                                ' The batch inserts a header only when no TRANSACCIONVENTA row
                                ' exists with this company and invoice number, so exporting a sale
                                ' again or its later product rows add nothing. FECHAOPERACION and
                                ' FECHAENTREGA both get the sale date, and MIGRADO is set to 'S'.
                                sql2 = "" & _
                                    " set language 'spanish' " & vbCrLf & _
                                    " declare @CODEMPRESA as smallint, @CODIGO as bigint " & vbCrLf & _
                                    " declare @CODEXISTE as numeric(18,0) " & vbCrLf & _
                                    " set @CODEMPRESA = " & codEmpresaAJ & " " & vbCrLf & _
                                    " set @CODIGO = @NUMVENTA " & vbCrLf & _
                                    " select @CODEXISTE = isnull((select max(CODEMPRESA) from TRANSACCIONVENTA " & vbCrLf & _
                                    " where CODEMPRESA = @CODEMPRESA and NROFACTURA = @CODIGO), 0) " & vbCrLf & _
                                    " if @CODEXISTE = 0 " & vbCrLf & _
                                    "	begin " & vbCrLf & _
                                    "		insert into TRANSACCIONVENTA (CODEMPRESA, NROFACTURA, NROPEDIDO, NROCUENTA, " & vbCrLf & _
                                    "       CODVENDEDOR, CODDIVISION, CODAGENCIA, CODDEPOSITO, CODMONEDA, " & vbCrLf & _
                                    "       FECHAOPERACION, FECHAENTREGA, CONDICPAGO, PORCDESCUENTO, " & vbCrLf & _
                                    "       TIPOPRECIO, MIGRADO, MONTOTOTAL, MONTOIVA, " & vbCrLf & _
                                    "       MONTONETOIVA, MONTODESCUENTO) " & vbCrLf & _
                                    " 		values(@CODEMPRESA, @CODIGO, @NROPEDIDO, @NROCUENTA, " & vbCrLf & _
                                    "       @CODVENDEDOR, @CODDIVISION, @CODAGENCIA, @CODDEPOSITO, @CODMONEDA, " & vbCrLf & _
                                    "       @FECHAVENTA, @FECHAVENTA, @CONDICPAGO, @PORCDESCUENTO, " & vbCrLf & _
                                    "       @TIPOPRECIO, 'S', @MONTOTOTAL, @MONTOIVA, " & vbCrLf & _
                                    "       @MONTONETOIVA, @MONTODESCUENTO) " & vbCrLf & _
                                    "   end " & vbCrLf & _
                                    " set language 'english' " & vbCrLf
                                ' cmd2 is reused for every statement, so its connection, text,
                                ' timeout and parameters are all reset before each run.
                                cmd2.Connection = Me.sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                ' Clear is required because the same command object carried the
                                ' previous statement's parameters; adding a duplicate name would
                                ' fail.
                                cmd2.Parameters.Clear()
                                ' The same @NUMVENTA feeds the batch variable @CODIGO, so the
                                ' existence check and the insert use one value.
                                cmd2.Parameters.AddWithValue("@NUMVENTA", ValorSqlNumerico(v_nroVenta))
                                ' v_codPedido is always "NULL" here, so NROPEDIDO is stored as
                                ' DBNull.
                                cmd2.Parameters.AddWithValue("@NROPEDIDO", ValorSqlNumerico(v_codPedido))
                                cmd2.Parameters.AddWithValue("@NROCUENTA", ValorSqlNumerico(v_nroCuenta))
                                cmd2.Parameters.AddWithValue("@CODVENDEDOR", ValorSqlNumerico(v_nroVendedor))
                                cmd2.Parameters.AddWithValue("@CODDIVISION", ValorSqlNumerico(v_nroDivision))
                                cmd2.Parameters.AddWithValue("@CODAGENCIA", ValorSqlNumerico(v_nroAgencia))
                                cmd2.Parameters.AddWithValue("@CODDEPOSITO", ValorSqlNumerico(v_nroDeposito))
                                cmd2.Parameters.AddWithValue("@CODMONEDA", ValorSqlNumerico(v_codMoneda))
                                ' The date goes in as text, not Date, and the server converts it
                                ' using the language set at the top of the batch.
                                cmd2.Parameters.AddWithValue("@FECHAVENTA", v_fechaVenta)
                                cmd2.Parameters.AddWithValue("@CONDICPAGO", ValorSqlNumerico(v_plazo))
                                cmd2.Parameters.AddWithValue("@PORCDESCUENTO", ValorSqlNumerico(v_porcDescuento))
                                ' TIPOPRECIO is 'E' when the sale's price type is 1 and 'N'
                                ' otherwise, including when it is null.
                                cmd2.Parameters.AddWithValue("@TIPOPRECIO", v_tipoPrecio)
                                cmd2.Parameters.AddWithValue("@MONTOTOTAL", ValorSqlNumerico(v_totalVenta))
                                cmd2.Parameters.AddWithValue("@MONTOIVA", ValorSqlNumerico(v_totalIva))
                                cmd2.Parameters.AddWithValue("@MONTONETOIVA", ValorSqlNumerico(v_totalNetoVenta))
                                cmd2.Parameters.AddWithValue("@MONTODESCUENTO", ValorSqlNumerico(v_totalDescuento))
                                ' The header insert runs alone before the detail insert, so a
                                ' header can exist even if its detail fails afterwards.
                                cmd2.ExecuteNonQuery()

                                ' The detail existence check and insert always use agency 10 and
                                ' deposit 5, whatever v_nroAgencia and v_nroDeposito hold. A
                                ' second row for the same company, invoice and article is
                                ' therefore skipped. CANTIDADENTREGADA receives the same value as
                                ' CANTIDADFACTURADA.
                                sql2 = "" & _
                                    " set language 'spanish' " & vbCrLf & _
                                    " declare @CODEMPRESA as smallint, @NROFACTURA as bigint " & vbCrLf & _
                                    " declare @CODAGENCIA as smallint, @CODDEPOSITO as smallint " & vbCrLf & _
                                    " declare @NROARTICULO as int, @CODEXISTE as numeric(18,0) " & vbCrLf & _
                                    " set @CODEMPRESA = " & codEmpresaAJ & " " & vbCrLf & _
                                    " set @NROFACTURA = @NUMVENTA " & vbCrLf & _
                                    " set @CODAGENCIA = 10 " & vbCrLf & _
                                    " set @CODDEPOSITO = 5 " & vbCrLf & _
                                    " set @NROARTICULO = @CODIGOORIGINAL " & vbCrLf & _
                                    " select @CODEXISTE = isnull((select max(CODEMPRESA) from DETALLETRANSACCIONVENTA " & vbCrLf & _
                                    " where CODEMPRESA = @CODEMPRESA and NROFACTURA = @NROFACTURA " & vbCrLf & _
                                    " and CODAGENCIA = @CODAGENCIA and CODDEPOSITO = @CODDEPOSITO and NROARTICULO = @NROARTICULO), 0) " & vbCrLf & _
                                    " if @CODEXISTE = 0 " & vbCrLf & _
                                    "	begin " & vbCrLf & _
                                    "		insert into DETALLETRANSACCIONVENTA (CODEMPRESA, NROFACTURA, CODAGENCIA, " & vbCrLf & _
                                    "       CODDEPOSITO, NROARTICULO, PRECIO, CODREGIMEN, " & vbCrLf & _
                                    "       PORCENTAJEIVA, CANTIDADPEDIDA, CANTIDADBONIFICADA, CANTIDADFACTURADA, " & vbCrLf & _
                                    "       CANTIDADENTREGADA, PRECIONETO, MONTOTOTAL, MONTOIVA, " & vbCrLf & _
                                    "       MONTONETOIVA, PORCDESCUENTODETALLE, MONTODESCUENTO, NROLISTAPRECIO) " & vbCrLf & _
                                    " 		values(@CODEMPRESA, @NROFACTURA, @CODAGENCIA, " & vbCrLf & _
                                    "       @CODDEPOSITO, @NROARTICULO, @PRECIO, @CODREGIMEN, " & vbCrLf & _
                                    "       @PORCENTAJEIVA, @CANTIDADPEDIDA, @CANTIDADBONIFICADA, @CANTIDADFACTURADA, " & vbCrLf & _
                                    "       @CANTIDADFACTURADA, @PRECIONETO, @MONTOTOTAL, @MONTOIVA, " & vbCrLf & _
                                    "       @MONTONETOIVA, @PORCDESCUENTODETALLE, @MONTODESCUENTO, @NROLISTAPRECIO) " & vbCrLf & _
                                    "   end " & vbCrLf & _
                                    " set language 'english' " & vbCrLf

                                ' The detail uses the same cmd2 and connection, with only the
                                ' parameters this batch reads.
                                cmd2.Connection = Me.sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                cmd2.Parameters.Clear()
                                cmd2.Parameters.AddWithValue("@NUMVENTA", ValorSqlNumerico(v_nroVenta))
                                ' @CODIGOORIGINAL is copied into the int variable @NROARTICULO in
                                ' the batch, so the article number must fit in an int.
                                cmd2.Parameters.AddWithValue("@CODIGOORIGINAL", ValorSqlNumerico(v_nroArticulo))
                                cmd2.Parameters.AddWithValue("@PRECIO", ValorSqlNumerico(v_precioBruto))
                                cmd2.Parameters.AddWithValue("@CODREGIMEN", ValorSqlNumerico(v_nroIva))
                                cmd2.Parameters.AddWithValue("@PORCENTAJEIVA", ValorSqlNumerico(v_porcIva))
                                cmd2.Parameters.AddWithValue("@CANTIDADPEDIDA", ValorSqlNumerico(v_cantidadPedida))
                                cmd2.Parameters.AddWithValue("@CANTIDADBONIFICADA", ValorSqlNumerico(v_cantidadBonificada))
                                ' The quantity sold is stored as both invoiced and delivered
                                ' quantity through the shared @CANTIDADFACTURADA parameter.
                                cmd2.Parameters.AddWithValue("@CANTIDADFACTURADA", ValorSqlNumerico(v_cantidadVenta))
                                cmd2.Parameters.AddWithValue("@PRECIONETO", ValorSqlNumerico(v_precioNeto))
                                cmd2.Parameters.AddWithValue("@MONTOTOTAL", ValorSqlNumerico(v_montoTotal))
                                cmd2.Parameters.AddWithValue("@MONTOIVA", ValorSqlNumerico(v_montoIva))
                                cmd2.Parameters.AddWithValue("@MONTONETOIVA", ValorSqlNumerico(v_montoNetoIva))
                                cmd2.Parameters.AddWithValue("@PORCDESCUENTODETALLE", ValorSqlNumerico(v_porcDescuentoArt))
                                cmd2.Parameters.AddWithValue("@MONTODESCUENTO", ValorSqlNumerico(v_montoDescuento))
                                cmd2.Parameters.AddWithValue("@NROLISTAPRECIO", ValorSqlNumerico(v_nroListaPrecio))
                                ' After this detail insert, the header totals below are recomputed
                                ' so that they include it.
                                cmd2.ExecuteNonQuery()


                                'Actualizacion del cabecero


                                sql2 = "" & _
                                        " set language 'spanish' " & vbCrLf & _
                                        " declare @CODEMPRESA as smallint, @CODIGO as bigint " & vbCrLf & _
                                        " set @CODEMPRESA = " & codEmpresaAJ & " " & vbCrLf & _
                                        " set @CODIGO = @NUMVENTA " & vbCrLf & _
                                        "		UPDATE TRANSACCIONVENTA SET MONTOTOTAL = ISNULL((SELECT SUM(MONTOTOTAL) FROM DETALLETRANSACCIONVENTA WHERE NROFACTURA = @CODIGO AND CODEMPRESA = @CODEMPRESA),0),  " & vbCrLf & _
                                        "       MONTOIVA =  ISNULL((SELECT SUM(MONTOIVA) FROM DETALLETRANSACCIONVENTA WHERE NROFACTURA = @CODIGO AND CODEMPRESA = @CODEMPRESA),0) ," & vbCrLf & _
                                        "       MONTONETOIVA = ISNULL((SELECT SUM(MONTONETOIVA) FROM DETALLETRANSACCIONVENTA WHERE NROFACTURA = @CODIGO AND CODEMPRESA = @CODEMPRESA),0), " & vbCrLf & _
                                        "       MONTODESCUENTO = ISNULL((SELECT SUM(MONTODESCUENTO) FROM DETALLETRANSACCIONVENTA WHERE NROFACTURA = @CODIGO AND CODEMPRESA = @CODEMPRESA),0)  " & vbCrLf & _
                                        " 		WHERE NROFACTURA = @CODIGO AND CODEMPRESA = @CODEMPRESA " & vbCrLf & _
                                        " set language 'english' " & vbCrLf
                                ' The update replaces the header's total, tax, net and discount
                                ' amounts with sums over all its detail rows for this company and
                                ' invoice. It runs after every detail line, so the last row of the
                                ' sale leaves the final totals. A header with no details gets 0
                                ' through ISNULL.
                                cmd2.Connection = Me.sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                cmd2.Parameters.Clear()
                                cmd2.Parameters.AddWithValue("@NUMVENTA", ValorSqlNumerico(v_nroVenta))
                                ' Only @NUMVENTA is needed; the company is written into the batch
                                ' text.
                                cmd2.ExecuteNonQuery()

                            End If
                        Catch ex As Exception
                            ' The error log is placed beside the application. An AppPath ending in
                            ' "bin" is moved up one folder.
                            Dim sist As New Funcion.Sistema
                            ' The False argument to AppPath is passed as it stands.
                            Dim errMsg As String = sist.AppPath(False)
                            Dim tamaño As String
                            Try
                                ' The last three characters are compared to "bin"; the path needs
                                ' at least three characters for this Substring call.
                                tamaño = errMsg.Substring(errMsg.Length - 3, 3)
                                If tamaño = "bin" Then
                                    ' Dropping four characters removes "bin" and the separator
                                    ' before it, so "C:\App\bin" becomes "C:\App".
                                    errMsg = errMsg.Substring(0, errMsg.Length - 4)
                                End If
                            Finally

                            End Try
                            ' The name combines the time to the minute with the dtCodigos index
                            ' and row index. Rows failing in the same minute therefore get
                            ' separate files, for example
                            ' ErrorInsercionTransaccionVenta_..._0_12.txt. The Reg_Error folder
                            ' must already exist, otherwise the exception escapes to the outer
                            ' handler and ends the export.
                            errMsg += "\Reg_Error\ErrorInsercionTransaccionVenta_" & Now.ToString("yyyyMMdd_HHmm") & "_" & i.ToString & "_" & v_dc.ToString & ".txt"

                            ' File.Create replaces any file of the same name, so a repeat failure
                            ' of the same row in the same minute keeps only the last message.
                            Dim fs As FileStream = File.Create(errMsg)
                            ' The record lists company, invoice, agency, deposit, article, the
                            ' exception message and the last SQL text assigned to sql2. That text
                            ' is the statement that failed, or the previous one when the error
                            ' came while building parameters.
                            Dim info As Byte() = New System.Text.UTF8Encoding(True).GetBytes("TRANSACCIONVENTA;" & vbCrLf & _
                                                                                              "codEmpresaAJ: " & codEmpresaAJ.ToString & ";" & vbCrLf & _
                                                                                              "Factura: " & v_nroVenta.ToString & ";" & vbCrLf & _
                                                                                              "Agencia: " & v_nroAgencia.ToString & ";" & vbCrLf & _
                                                                                              "Deposito: " & v_nroDeposito.ToString & ";" & vbCrLf & _
                                                                                              "Articulo: " & v_nroArticulo.ToString & ";" & vbCrLf & _
                                                                                              "Error: " & ex.Message & ";" & vbCrLf & _
                                                                                              "Sentencia: " & sql2.ToString)

                            ' All the bytes are written at once, and the stream is closed right
                            ' after.
                            fs.Write(info, 0, info.Length)
                            fs.Close()

                        End Try

                    Next
                End If
            Next
        Catch ex As Exception
            ' Any error outside the per-row handler is shown to the user and stops the whole
            ' export. Pairs already processed stay written.
            MsgBox(ex.ToString)
            Return False
        Finally
            ' Both connections are closed on every exit path, including the early Return False in
            ' the Catch.
            Me.ser1.Cerrar(Me.sqlc1)
            Me.ser2.Cerrar(Me.sqlc2)
        End Try
        ' Reached after all pairs are processed; rows that failed and were logged do not change
        ' this result.
        Return True

    End Function

    ''' <summary>
    ''' Writes the orders of the date or range (condicionFecha, on PE.FECHAPEDIDO) into
    ''' TRANSACCIONVENTA and DETALLETRANSACCIONVENTA the way Exportar_TransaccionVenta writes sales,
    ''' keyed by NROPEDIDO with no NROFACTURA. Lines are priced by the client's price list. An order
    ''' or line already there is not written again; a line that fails goes to a Reg_Error file.
    ''' </summary>
    Public Function Exportar_TransaccionPedido(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable, ByVal condicionFecha As String, ByVal condicionSucursal As String) As Boolean

        ' Same roles as in the sales export: the company code for the target rows and the write
        ' test, and the branch for filtering.
        Dim codEmpresaAJ As Long, codSucursal As Long

        ' As in the sales export, an empty table returns before the connections are opened.
        If dtCodigos.Rows.Count = 0 Then MsgBox("No existe código de Sucursal - Empresa") : Return False
        ' The connections are opened before the Try, and its Finally closes both.
        Me.AbrirConexiones()

        ' The date condition applies to the order date. The caller supplies only the comparison
        ' part, and a blank value adds no filter.
        If condicionFecha.Trim.Length > 0 Then
            condicionFecha = " and PE.FECHAPEDIDO " & condicionFecha
        End If
        Try
            ' Each company–branch pair is read and written independently; its index appears in
            ' error file names.
            For i As Integer = 0 To dtCodigos.Rows.Count - 1

                ' dtDetalle is the same shared table used by the sales export, so it is cleared
                ' before each fill.
                dtDetalle.Rows.Clear()

                ' The Long conversion requires both columns to be present and non-null.
                codEmpresaAJ = dtCodigos.Rows(i).Item("CODEMPRESA")
                codSucursal = dtCodigos.Rows(i).Item("CODSUCURSAL")

                ' One row per order and product. The price comes from the PRECIO entry for the
                ' product in the client's list, using the highest when there are several, or 0
                ' when there is none. Tax uses the coefficient and PORCENTAJEIVA from the tax
                ' table. With quantity 3, price 110 and coefficient 1.1, the amounts are total
                ' 330, tax 30 and net 300. The same provider, seller scale and branch-tree filters
                ' as in the sales export apply.
                sql1 = " select PE.CODPEDIDO, " & vbNewLine & _
                        " cast(max(PE.NUMPEDIDO) as numeric(18,0)) as NUMPEDIDO, " & vbNewLine & _
                        " case when len(max(CL.CONDICIONVENTA)) > 0 then max(CL.CONDICIONVENTA) " & vbNewLine & _
                        " else max(CL.NUMCLIENTE) end as NUMCUENTA, " & vbNewLine & _
                        " cast(max(D.NUMDIVISION) as integer) as NUMDIVISION, " & vbNewLine & _
                        " cast(max(VE.NUMVENDEDOR) as integer) as NUMVENDEDOR, ISNULL(CAST(RTRIM(max(VE.PUNTOEXPEDISION)) AS INTEGER),0) AS CODIGOAJ, " & vbNewLine & _
                        " cast(max(S.NUMSUCURSAL) as integer) as NUMAGENCIA, " & vbNewLine & _
                        " max(P.CODMONEDA) as CODMONEDA, " & vbNewLine & _
                        " max(PE.FECHAPEDIDO) as FECHAPEDIDO, " & vbNewLine & _
                        " rtrim(max(P.CODIGOORIGINAL)) as CODIGOORIGINAL, " & vbNewLine & _
                        " cast(isnull(max(PR.PRECIOVENTA), 0) as numeric(18,5)) as PRECIO, " & vbNewLine & _
                        " cast(max(I.NUMIVA) as integer) as NUMIVA, " & vbNewLine & _
                        " cast(max(I.PORCENTAJEIVA) as numeric(18,5)) as IVA, " & vbNewLine & _
                        " cast(sum(PD.CANTIDADPEDIDO) as numeric(18,5)) as CANTIDADPEDIDO, " & vbNewLine & _
                        " cast(sum(PD.CANTIDADPEDIDO * isnull(PR.PRECIOVENTA, 0)) as numeric(18,5)) as MONTOTOTAL, " & vbNewLine & _
                        " cast(sum(PD.CANTIDADPEDIDO * (isnull(PR.PRECIOVENTA, 0) - (isnull(PR.PRECIOVENTA, 0) / I.COHEFICIENTE))) as numeric(18,5)) as MONTOIVA, " & vbNewLine & _
                        " cast(sum((PD.CANTIDADPEDIDO * isnull(PR.PRECIOVENTA, 0)) / I.COHEFICIENTE) as numeric(18,5)) as MONTONETOIVA, " & vbNewLine & _
                        " isnull(rtrim(max(TL.NUMLISTA)), '0') as NUMLISTA " & vbNewLine & _
                        " from PEDIDO PE " & vbNewLine & _
                        " inner join PEDIDODETALLE PD on PE.CODPEDIDO = PD.CODPEDIDO " & vbNewLine & _
                        " inner join SUCURSAL S on PE.CODSUCURSAL = S.CODSUCURSAL " & vbNewLine & _
                        " inner join PRODUCTOS P on PD.CODPRODUCTO = P.CODPRODUCTO " & vbNewLine & _
                        " inner join IVA I on P.CODIVA = I.CODIVA " & vbNewLine & _
                        " inner join CLIENTES CL on PE.CODCLIENTE = CL.CODCLIENTE " & vbNewLine & _
                        " inner join DIVISION D on CL.CODDIVISION = D.CODDIVISION " & vbNewLine & _
                        " inner join VENDEDOR VE on PE.CODVENDEDOR = VE.CODVENDEDOR " & vbNewLine & _
                        " left outer join TIPOLISTA TL on CL.CODLISTA = TL.CODLISTA " & vbNewLine & _
                        " left outer join (select CODPRODUCTO, CODLISTA, max(PRECIOVENTA) as PRECIOVENTA from PRECIO " & vbNewLine & _
                        "               group by CODPRODUCTO, CODLISTA) PR on PR.CODPRODUCTO = PD.CODPRODUCTO and PR.CODLISTA = CL.CODLISTA " & vbNewLine & _
                        " where S.CODEMPRESA = @CODEMPRESA" & condicionFecha & condicionSucursal & vbNewLine & _
                        " and (S.CODSUCURSAL = @CODSUCURSAL or S.CODSUCURSAL in(select CODSUCURSAL from SUCURSAL where CODSUCURSALPERTENECE = @CODSUCURSAL)) " & vbNewLine & _
                        " and VE.CODESCALA in(select CODESCALA from ESCALATARJETAS where NUMESCALA = '1') " & vbNewLine & _
                        " AND  P.CODPROVEEDOR in (select CODPROVEEDOR from PROVEEDOR where NUMPROVEEDOR = '80009641-0')  " & vbNewLine & _
                        " group by PE.CODPEDIDO, PD.CODPRODUCTO " & vbNewLine
                ' The company and branch are bound as parameters here; the date and branch
                ' conditions are still appended text.
                Dim cmdPedidos As New SqlClient.SqlCommand(sql1, Me.sqlc1)
                cmdPedidos.CommandTimeout = 300000
                ' @CODEMPRESA on the read side is the function argument codEmpresa. The write side
                ' uses codEmpresaAJ from dtCodigos.
                cmdPedidos.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
                cmdPedidos.Parameters.AddWithValue("@CODSUCURSAL", codSucursal)
                da1 = New SqlClient.SqlDataAdapter(cmdPedidos)
                ' The rows are added to the cleared shared table, and the loop below writes each
                ' one in turn.
                da1.Fill(dtDetalle)

                ' Unlike the sales export, rows go straight from the DataRow to parameters without
                ' Replace; only the codes that may be "NULL" pass through ValorSqlNumerico.
                For v_dc As Integer = 0 To dtDetalle.Rows.Count - 1
                    Dim fila As DataRow = dtDetalle.Rows(v_dc)
                    ' Hyphens are removed, for example "1234-5" becomes "12345". A blank account
                    ' is sent as DBNull.
                    Dim v_nroCuenta As String = fila.Item("NUMCUENTA").ToString.Replace("-", "")
                    If v_nroCuenta.Trim.Length = 0 Then v_nroCuenta = "NULL"
                    ' A positive CODIGOAJ is used as the seller code, otherwise NUMVENDEDOR. For
                    ' example, 0 and 15 give "15".
                    Dim v_nroVendedor As String = IIf(fila.Item("CODIGOAJ") > 0, fila.Item("CODIGOAJ"), fila.Item("NUMVENDEDOR")).ToString
                    ' A zero seller code is sent as DBNull.
                    If v_nroVendedor.Trim = "0" Then v_nroVendedor = "NULL"
                    ' The deposit is the order's branch; branch 148 is agency 10, deposit 5.
                    Dim v_nroAgencia As String = fila.Item("NUMAGENCIA").ToString
                    ' By default the deposit equals the agency.
                    Dim v_nroDeposito As String = v_nroAgencia
                    If v_nroAgencia = "148" Then v_nroAgencia = "10" : v_nroDeposito = "5"

                    ' A failure on one row is logged, and the next row still runs.
                    Try
                        ' As in the sales export, only company code 6 is written.
                        If codEmpresaAJ = 6 Then
                            ' One batch for each row does three steps. First, it inserts the order
                            ' header unless one exists for this company and order with no invoice.
                            ' Second, it inserts the detail unless one exists for this order and
                            ' article, using the row's own agency and deposit. Third, it
                            ' recomputes the header total, tax and net from all the order's detail
                            ' rows, so the last row of an order leaves the final totals.
                            ' PRECIONETO receives the list price itself.
                            sql2 = "" & _
                                " declare @CODEXISTE as numeric(18,0) " & vbCrLf & _
                                " select @CODEXISTE = isnull((select max(CODEMPRESA) from TRANSACCIONVENTA " & vbCrLf & _
                                " where CODEMPRESA = @CODEMPRESA and NROPEDIDO = @NROPEDIDO and NROFACTURA is null), 0) " & vbCrLf & _
                                " if @CODEXISTE = 0 " & vbCrLf & _
                                "	begin " & vbCrLf & _
                                "		insert into TRANSACCIONVENTA (CODEMPRESA, NROPEDIDO, NROCUENTA, " & vbCrLf & _
                                "       CODVENDEDOR, CODDIVISION, CODAGENCIA, CODDEPOSITO, CODMONEDA, " & vbCrLf & _
                                "       FECHAOPERACION, FECHAENTREGA, MIGRADO) " & vbCrLf & _
                                " 		values(@CODEMPRESA, @NROPEDIDO, @NROCUENTA, " & vbCrLf & _
                                "       @CODVENDEDOR, @CODDIVISION, @CODAGENCIA, @CODDEPOSITO, @CODMONEDA, " & vbCrLf & _
                                "       @FECHAPEDIDO, @FECHAPEDIDO, 'S') " & vbCrLf & _
                                "   end " & vbCrLf & _
                                " select @CODEXISTE = isnull((select max(CODEMPRESA) from DETALLETRANSACCIONVENTA " & vbCrLf & _
                                " where CODEMPRESA = @CODEMPRESA and NROPEDIDO = @NROPEDIDO and NROFACTURA is null " & vbCrLf & _
                                " and NROARTICULO = @NROARTICULO), 0) " & vbCrLf & _
                                " if @CODEXISTE = 0 " & vbCrLf & _
                                "	begin " & vbCrLf & _
                                "		insert into DETALLETRANSACCIONVENTA (CODEMPRESA, NROPEDIDO, CODAGENCIA, " & vbCrLf & _
                                "       CODDEPOSITO, NROARTICULO, PRECIO, CODREGIMEN, PORCENTAJEIVA, CANTIDADPEDIDA, " & vbCrLf & _
                                "       PRECIONETO, MONTOTOTAL, MONTOIVA, MONTONETOIVA, NROLISTAPRECIO) " & vbCrLf & _
                                " 		values(@CODEMPRESA, @NROPEDIDO, @CODAGENCIA, " & vbCrLf & _
                                "       @CODDEPOSITO, @NROARTICULO, @PRECIO, @CODREGIMEN, @PORCENTAJEIVA, @CANTIDADPEDIDA, " & vbCrLf & _
                                "       @PRECIO, @MONTOTOTAL, @MONTOIVA, @MONTONETOIVA, @NROLISTAPRECIO) " & vbCrLf & _
                                "   end " & vbCrLf & _
                                " UPDATE TRANSACCIONVENTA SET " & vbCrLf & _
                                "       MONTOTOTAL = ISNULL((SELECT SUM(MONTOTOTAL) FROM DETALLETRANSACCIONVENTA WHERE NROPEDIDO = @NROPEDIDO AND NROFACTURA IS NULL AND CODEMPRESA = @CODEMPRESA),0), " & vbCrLf & _
                                "       MONTOIVA = ISNULL((SELECT SUM(MONTOIVA) FROM DETALLETRANSACCIONVENTA WHERE NROPEDIDO = @NROPEDIDO AND NROFACTURA IS NULL AND CODEMPRESA = @CODEMPRESA),0), " & vbCrLf & _
                                "       MONTONETOIVA = ISNULL((SELECT SUM(MONTONETOIVA) FROM DETALLETRANSACCIONVENTA WHERE NROPEDIDO = @NROPEDIDO AND NROFACTURA IS NULL AND CODEMPRESA = @CODEMPRESA),0) " & vbCrLf & _
                                " 		WHERE NROPEDIDO = @NROPEDIDO AND NROFACTURA IS NULL AND CODEMPRESA = @CODEMPRESA " & vbCrLf
                            ' cmd2 is reset exactly as in the sales export before it is reused.
                            cmd2.Connection = Me.sqlc2
                            cmd2.CommandText = sql2
                            cmd2.CommandTimeout = 300000
                            cmd2.Parameters.Clear()
                            cmd2.Parameters.AddWithValue("@CODEMPRESA", codEmpresaAJ)
                            ' The order number is passed as the Decimal read from the query; no
                            ' text conversion is involved.
                            cmd2.Parameters.AddWithValue("@NROPEDIDO", fila.Item("NUMPEDIDO"))
                            cmd2.Parameters.AddWithValue("@NROCUENTA", ValorSqlNumerico(v_nroCuenta))
                            cmd2.Parameters.AddWithValue("@CODVENDEDOR", ValorSqlNumerico(v_nroVendedor))
                            ' The division, currency, date, price, tax and quantity values keep
                            ' the types filled in by the query. Dates therefore arrive typed, and
                            ' no SET LANGUAGE is needed.
                            cmd2.Parameters.AddWithValue("@CODDIVISION", fila.Item("NUMDIVISION"))
                            cmd2.Parameters.AddWithValue("@CODAGENCIA", ValorSqlNumerico(v_nroAgencia))
                            cmd2.Parameters.AddWithValue("@CODDEPOSITO", ValorSqlNumerico(v_nroDeposito))
                            cmd2.Parameters.AddWithValue("@CODMONEDA", fila.Item("CODMONEDA"))
                            cmd2.Parameters.AddWithValue("@FECHAPEDIDO", fila.Item("FECHAPEDIDO"))
                            ' The article code must be numeric text; otherwise the parse error is
                            ' logged for this row.
                            cmd2.Parameters.AddWithValue("@NROARTICULO", ValorSqlNumerico(fila.Item("CODIGOORIGINAL").ToString))
                            ' With no price in the client's list, @PRECIO is 0, so the line's
                            ' amounts are all 0.
                            cmd2.Parameters.AddWithValue("@PRECIO", fila.Item("PRECIO"))
                            cmd2.Parameters.AddWithValue("@CODREGIMEN", fila.Item("NUMIVA"))
                            cmd2.Parameters.AddWithValue("@PORCENTAJEIVA", fila.Item("IVA"))
                            cmd2.Parameters.AddWithValue("@CANTIDADPEDIDA", fila.Item("CANTIDADPEDIDO"))
                            cmd2.Parameters.AddWithValue("@MONTOTOTAL", fila.Item("MONTOTOTAL"))
                            cmd2.Parameters.AddWithValue("@MONTOIVA", fila.Item("MONTOIVA"))
                            cmd2.Parameters.AddWithValue("@MONTONETOIVA", fila.Item("MONTONETOIVA"))
                            cmd2.Parameters.AddWithValue("@NROLISTAPRECIO", ValorSqlNumerico(fila.Item("NUMLISTA").ToString))
                            ' A single execution runs the whole batch for the row. A failure at
                            ' any step is caught below, and earlier steps of the batch may already
                            ' have taken effect.
                            cmd2.ExecuteNonQuery()
                        End If
                    Catch ex As Exception
                        ' The log goes next to the application, one folder up when AppPath ends in
                        ' "bin".
                        Dim errMsg As String = New Funcion.Sistema().AppPath(False)
                        ' Dropping four characters removes "bin" and its separator; for example,
                        ' "C:\App\bin" becomes "C:\App".
                        If errMsg.EndsWith("bin") Then errMsg = errMsg.Substring(0, errMsg.Length - 4)
                        ' The time to the minute plus the pair and row indexes keep files apart.
                        ' The Reg_Error folder must already exist.
                        errMsg += "\Reg_Error\ErrorInsercionTransaccionPedido_" & Now.ToString("yyyyMMdd_HHmm") & "_" & i.ToString & "_" & v_dc.ToString & ".txt"
                        ' WriteAllText replaces an existing file of the same name. The record
                        ' holds order, agency, deposit, article, the message and the batch text.
                        File.WriteAllText(errMsg, "TRANSACCIONPEDIDO;" & vbCrLf & _
                                          "codEmpresaAJ: " & codEmpresaAJ.ToString & ";" & vbCrLf & _
                                          "Pedido: " & fila.Item("NUMPEDIDO").ToString & ";" & vbCrLf & _
                                          "Agencia: " & v_nroAgencia & ";" & vbCrLf & _
                                          "Deposito: " & v_nroDeposito & ";" & vbCrLf & _
                                          "Articulo: " & fila.Item("CODIGOORIGINAL").ToString & ";" & vbCrLf & _
                                          "Error: " & ex.Message & ";" & vbCrLf & _
                                          "Sentencia: " & sql2)
                    End Try
                Next
            Next
        Catch ex As Exception
            ' Errors outside the per-row handler stop the export, and the user sees the full
            ' exception.
            MsgBox(ex.ToString)
            Return False
        Finally
            ' Both connections are closed on every exit, including after an error.
            Me.ser1.Cerrar(Me.sqlc1)
            Me.ser2.Cerrar(Me.sqlc2)
        End Try
        ' True even when some rows were only logged as failures.
        Return True

    End Function

    ''' <summary>
    ''' Turns normalized text into a value for a SqlParameter: the "NULL" marker becomes DBNull, and
    ''' anything else becomes a Decimal.
    ''' </summary>
    Private Shared Function ValorSqlNumerico(ByVal valor As String) As Object
        ' Only the exact uppercase text "NULL" is treated as missing; an empty string does not
        ' match and fails in the parse below.
        If valor = "NULL" Then Return DBNull.Value
        ' Parsing uses invariant culture with Float style. This allows surrounding spaces, a sign,
        ' a dot decimal and an exponent, but no thousands separators, so "1234.50000" gives 1234.5
        ' and "1,234" throws FormatException.
        Return Decimal.Parse(valor, NumberStyles.Float, CultureInfo.InvariantCulture)
    End Function

#End Region


End Class
