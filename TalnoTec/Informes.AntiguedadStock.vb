Imports System.Data.SqlClient
Partial Public Class Informes

#Region "InfAntiguedadStock"
    ''' <summary>
    ''' Builds the stock-aging report. One query returns a row per product with stock, converted
    ''' cost, price, and last sale and purchase data. Each row with nonzero stock becomes a Detalle
    ''' row, and one Cabecera row carries the filter descriptions. The query depends on empCodigo,
    ''' HastaFecha and the three condiciones strings, while the description parameters only reach
    ''' the header. The class-level ds is cleared, reloaded from direccion and returned.
    ''' </summary>
    Public Function InfAntiguedadStock(ByVal desdeFecha As String, ByVal HastaFecha As String,
                                       ByVal DesdeSucursal As String, ByVal HastaSucursal As String,
                                       ByVal DesdeFamilia As String, ByVal HastaFamilia As String,
                                       ByVal DesdeLinea As String, ByVal HastaLinea As String,
                                       ByVal DesdeRubro As String, ByVal HastaRubro As String,
                                       ByVal DesdeProducto As String, ByVal HastaProducto As String,
                                       ByVal MonedaInforme As String, ByVal CotizacionMonedaInf As String,
                                       ByVal codMoneda As Long, ByVal canDecimales As Integer,
                                       ByVal DesSuc1 As String, ByVal DesSuc2 As String, ByVal DesFami1 As String, ByVal DesFami2 As String,
                                       ByVal DesLin1 As String, ByVal DesLin2 As String, ByVal DesRub1 As String, ByVal DesRub2 As String,
                                       ByVal DesProd1 As String, ByVal DesProd2 As String, ByVal PRODUCTO1 As String, ByVal PRODUCTO2 As String, ByVal PRODUCTO3 As String,
                                       ByVal condiciones As String, ByVal condiciones_sucursal As String, ByVal condiciones_compra As String,
                                       ByVal titulo As Byte, ByVal tipo As Byte, ByVal tipoPrecio As Byte) As DataSet
        ' ds is reused across report calls, so its rows are emptied before the XML is read into it
        ' again.
        ds.Clear()
        ' An empty start date becomes 01/01/1900. It is only written to the header (Campo10),
        ' because the query filters by HastaFecha and the condiciones strings.
        If desdeFecha.Trim.Length = 0 Then
            desdeFecha = "01/01/1900"
        End If
        ' The three condiciones strings are spliced in as raw text. condiciones_sucursal is
        ' repeated inside every subquery with a SUCURSAL S alias, and condiciones_compra inside
        ' each COMPRAS C subquery. Each string must be empty or start with AND, and may only use
        ' aliases those subqueries define. Only products with at least one purchase matching both
        ' strings are listed.
        sql = ""
        ' ULTIMACOTIZACION is the FACTORVENTA of the latest COTIZACION on or before @HastaFecha
        ' for the product's currency, or 0 if none exists. STOCKACTUAL sums PRODUCTOSUCURSAL
        ' quantities over the filtered branches. Wholesale prices come from client types '1' or
        ' 'MAY', retail from '2', 'MIN' or 'DET', and price and currency are separate MAX values.
        ' Last sale and purchase dates use style 103 (dd/mm/yyyy), or '' when none. Their
        ' quantities take the largest line at both the latest date and latest FECGRA, or 0. Sales
        ' count only with ESTADO 0 or 9.
        sql = "SELECT RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
              "ISNULL(P.COSTOPP,0) AS COSTOPP, " & _
              "P.CODMONEDA AS CODMONEDAPRODUCTO, ISNULL((SELECT C.FACTORVENTA FROM COTIZACION C " & _
              "WHERE C.FECHAMOVIMIENTO = (SELECT MAX(C.FECHAMOVIMIENTO) FROM COTIZACION C WHERE C.CODEMPRESA =" & empCodigo & "AND C.CODMONEDA = P.CODMONEDA " & _
              "AND C.FECHAMOVIMIENTO <= CAST(@HastaFecha AS DATETIME)) " & _
              "AND C.CODEMPRESA =" & empCodigo & "AND C.CODMONEDA = P.CODMONEDA), 0) AS ULTIMACOTIZACION, " & _
              "RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, RTRIM(F.DESFAMILIA) AS DESFAMILIA,  " & _
              "RTRIM(L.NUMLINEA) AS NUMLINEA, RTRIM(L.DESLINEA)AS DESLINEA, " & _
              "RTRIM(R.NUMRUBRO) AS NUMRUBRO, RTRIM(R.DESRUBRO) AS DESRUBRO, " & _
              "REPLICATE('0',5-LEN(F.NUMFAMILIA))+LTRIM(RTRIM(F.NUMFAMILIA)) AS NUMFAMILIAORDEN, " & _
              "REPLICATE('0',5-LEN(L.NUMLINEA))+LTRIM(RTRIM(L.NUMLINEA)) AS NUMLINEAORDEN, " & _
              "REPLICATE('0',5-LEN(R.NUMRUBRO))+LTRIM(RTRIM(R.NUMRUBRO)) AS NUMRUBROORDEN, " & _
              "REPLICATE('0',15-LEN(P.CODIGOBARRA))+LTRIM(RTRIM(P.CODIGOBARRA)) AS CODIGOBARRAORDEN, " & _
              "ISNULL((SELECT SUM(PS.CANTIDAD) FROM PRODUCTOSUCURSAL PS, SUCURSAL S " & _
              "WHERE PS.CODSUCURSAL = S.CODSUCURSAL AND P.CODPRODUCTO = PS.CODPRODUCTO " & condiciones_sucursal & ") ,0) AS STOCKACTUAL, " & _
              "P.COSTOPP AS COSTOPPRECALCULADO, " & _
              "ISNULL((SELECT MAX(PR.PRECIOVENTA) FROM PRECIO PR, TIPOCLIENTE T, SUCURSAL S " & _
              "WHERE PR.CODSUCURSAL = S.CODSUCURSAL AND PR.CODTIPOCLIENTE = T.CODTIPOCLIENTE " & _
              "AND PR.CODPRODUCTO = P.CODPRODUCTO AND PR.CODEMPRESA =" & empCodigo & " AND (T.NUMTIPOCLIENTE = '1' " & _
              "OR UPPER(T.NUMTIPOCLIENTE) = UPPER('MAY'))" & condiciones_sucursal & "),0) " & _
              "AS PRECIOMAYORISTA, " & _
              "ISNULL((SELECT MAX(PR.CODMONEDA) FROM PRECIO PR, TIPOCLIENTE T, SUCURSAL S " & _
              "WHERE PR.CODSUCURSAL = S.CODSUCURSAL AND PR.CODTIPOCLIENTE = T.CODTIPOCLIENTE " & _
              "AND PR.CODPRODUCTO = P.CODPRODUCTO AND PR.CODEMPRESA =" & empCodigo & " AND (T.NUMTIPOCLIENTE = '1' " & _
              "OR UPPER(T.NUMTIPOCLIENTE) = UPPER('MAY'))" & condiciones_sucursal & "),0) " & _
              "AS CODMONEDAMAYORISTA, " & _
              "ISNULL((SELECT MAX(PR.PRECIOVENTA) FROM PRECIO PR, TIPOCLIENTE T, SUCURSAL S " & _
              "WHERE PR.CODSUCURSAL = S.CODSUCURSAL AND PR.CODTIPOCLIENTE = T.CODTIPOCLIENTE " & _
              "AND PR.CODPRODUCTO = P.CODPRODUCTO AND PR.CODEMPRESA =" & empCodigo & " AND (T.NUMTIPOCLIENTE = '2' " & _
              "OR UPPER(T.NUMTIPOCLIENTE) = UPPER('MIN') OR UPPER(T.NUMTIPOCLIENTE) = UPPER('DET'))" & condiciones_sucursal & "),0) " & _
              "AS PRECIOMINORISTA, " & _
              "ISNULL((SELECT MAX(PR.CODMONEDA) FROM PRECIO PR, TIPOCLIENTE T, SUCURSAL S " & _
              "WHERE PR.CODSUCURSAL = S.CODSUCURSAL AND PR.CODTIPOCLIENTE = T.CODTIPOCLIENTE " & _
              "AND PR.CODPRODUCTO = P.CODPRODUCTO AND PR.CODEMPRESA =" & empCodigo & " AND (T.NUMTIPOCLIENTE = '2' " & _
              "OR UPPER(T.NUMTIPOCLIENTE) = UPPER('MIN') OR UPPER(T.NUMTIPOCLIENTE) = UPPER('DET'))" & condiciones_sucursal & "),0) " & _
              "AS CODMONEDAMINORISTA, " & _
              "ISNULL(CONVERT(VARCHAR(10),(SELECT MAX(V.FECHAVENTA) FROM VENTASDETALLE VD, VENTAS V, PRODUCTOSUCURSAL PS, SUCURSAL S " & _
              "WHERE (V.ESTADO = 0 OR V.ESTADO = 9) AND V.CODEMPRESA =" & empCodigo & " AND V.CODVENTA = VD.CODVENTA " & _
              "AND P.CODPRODUCTO = VD.CODPRODUCTO AND P.CODPRODUCTO = PS.CODPRODUCTO AND S.CODSUCURSAL=PS.CODSUCURSAL " & _
              "AND PS.CODSUCURSAL = V.CODSUCURSAL " & condiciones_sucursal & "), 103), '') " & _
              " AS FECHAULTIMAVENTA, " & _
              "ISNULL((SELECT MAX(VD.CANTIDADVENTA) FROM VENTASDETALLE VD, VENTAS V, PRODUCTOSUCURSAL PS, SUCURSAL S " & _
              "WHERE (V.ESTADO = 0 OR V.ESTADO = 9) AND V.CODEMPRESA =" & empCodigo & " AND V.CODVENTA = VD.CODVENTA " & _
              "AND P.CODPRODUCTO = VD.CODPRODUCTO AND P.CODPRODUCTO = PS.CODPRODUCTO AND S.CODSUCURSAL=PS.CODSUCURSAL " & _
              "AND PS.CODSUCURSAL = V.CODSUCURSAL AND V.FECHAVENTA = (SELECT MAX(V.FECHAVENTA) FROM VENTASDETALLE VD, VENTAS V, PRODUCTOSUCURSAL PS, SUCURSAL S " & _
              "WHERE (V.ESTADO = 0 OR V.ESTADO = 9) AND V.CODEMPRESA =" & empCodigo & " AND V.CODVENTA = VD.CODVENTA " & _
              "AND P.CODPRODUCTO = VD.CODPRODUCTO AND P.CODPRODUCTO = PS.CODPRODUCTO AND S.CODSUCURSAL=PS.CODSUCURSAL " & _
              "AND PS.CODSUCURSAL = V.CODSUCURSAL " & condiciones_sucursal & ")" & _
              "AND V.FECGRA = (SELECT MAX(V.FECGRA) FROM VENTASDETALLE VD, VENTAS V, PRODUCTOSUCURSAL PS, SUCURSAL S " & _
              "WHERE (V.ESTADO = 0 OR V.ESTADO = 9) AND V.CODEMPRESA =" & empCodigo & " AND V.CODVENTA = VD.CODVENTA " & _
              "AND P.CODPRODUCTO = VD.CODPRODUCTO AND P.CODPRODUCTO = PS.CODPRODUCTO AND S.CODSUCURSAL=PS.CODSUCURSAL " & _
              "AND PS.CODSUCURSAL = V.CODSUCURSAL " & _
              condiciones_sucursal & ")" & condiciones_sucursal & ") , 0) AS CANTIDADULTIMAVENTA, " & _
              "ISNULL((SELECT MAX(CD.CANTIDADCOMPRA) FROM COMPRASDETALLE CD, COMPRAS C, PRODUCTOSUCURSAL PS, SUCURSAL S " & _
              "WHERE C.CODEMPRESA =" & empCodigo & " AND C.CODCOMPRA = CD.CODCOMPRA " & _
              "AND P.CODPRODUCTO = CD.CODPRODUCTO AND P.CODPRODUCTO = PS.CODPRODUCTO AND S.CODSUCURSAL=PS.CODSUCURSAL " & _
              "AND PS.CODSUCURSAL = C.CODSUCURSAL AND C.FECHACOMPRA = (SELECT MAX(C.FECHACOMPRA) FROM COMPRASDETALLE CD, COMPRAS C, PRODUCTOSUCURSAL PS, SUCURSAL S " & _
              "WHERE C.CODEMPRESA =" & empCodigo & " AND C.CODCOMPRA = CD.CODCOMPRA " & _
              "AND P.CODPRODUCTO = CD.CODPRODUCTO AND P.CODPRODUCTO = PS.CODPRODUCTO AND S.CODSUCURSAL=PS.CODSUCURSAL " & _
              "AND PS.CODSUCURSAL = C.CODSUCURSAL " & condiciones_compra & " " & condiciones_sucursal & ")" & _
              "AND C.FECGRA = (SELECT MAX(C.FECGRA) FROM COMPRASDETALLE CD, COMPRAS C, PRODUCTOSUCURSAL PS, SUCURSAL S " & _
              "WHERE C.CODEMPRESA =" & empCodigo & " AND C.CODCOMPRA = CD.CODCOMPRA " & _
              "AND P.CODPRODUCTO = CD.CODPRODUCTO AND P.CODPRODUCTO = PS.CODPRODUCTO AND S.CODSUCURSAL=PS.CODSUCURSAL " & _
              "AND PS.CODSUCURSAL = C.CODSUCURSAL " & condiciones_compra & " " & condiciones_sucursal & ")" & condiciones_sucursal & " " & condiciones_compra & ") , 0) AS CANTIDADULTIMACOMPRA, " & _
              "ISNULL(CONVERT(VARCHAR(10),(SELECT MAX(C.FECHACOMPRA) FROM COMPRASDETALLE CD, COMPRAS C, PRODUCTOSUCURSAL PS, SUCURSAL S " & _
              "WHERE C.CODEMPRESA =" & empCodigo & " AND C.CODCOMPRA = CD.CODCOMPRA " & _
              "AND P.CODPRODUCTO = CD.CODPRODUCTO AND P.CODPRODUCTO = PS.CODPRODUCTO AND S.CODSUCURSAL=PS.CODSUCURSAL " & _
              "AND PS.CODSUCURSAL = C.CODSUCURSAL " & condiciones_compra & " " & condiciones_sucursal & "),103) , '') " & _
              "AS FECHAULTIMACOMPRA " & _
              "FROM PRODUCTOS P, FAMILIA F, LINEA L, RUBRO R " & _
              " WHERE P.CODEMPRESA =" & empCodigo & " AND P.CODFAMILIA = F.CODFAMILIA" & _
              " And P.CODLINEA = L.CODLINEA" & _
              " And P.CODRUBRO = R.CODRUBRO " & _
              "AND (P.CODPRODUCTO IN(SELECT CD.CODPRODUCTO FROM COMPRASDETALLE CD, COMPRAS C, SUCURSAL S WHERE C.CODCOMPRA = CD.CODCOMPRA AND C.CODSUCURSAL = S.CODSUCURSAL AND C.CODEMPRESA = " & empCodigo & " " & condiciones_sucursal & " " & condiciones_compra & ")) " & condiciones & " "
        ' tipo 0 sorts by the codes as stored text, so family '10' comes before '9'. Any other
        ' value sorts by the zero-padded ORDEN columns, where '9' becomes '00009' and precedes
        ' '00010'.
        If tipo = 0 Then
            sql = sql & " ORDER BY NUMFAMILIA, NUMLINEA, NUMRUBRO, CODIGOBARRA "
        Else
            sql = sql & " ORDER BY NUMFAMILIAORDEN, NUMLINEAORDEN, NUMRUBROORDEN, CODIGOBARRA "
        End If
        Try
            ' Loading the XML at direccion supplies the Detalle and Cabecera tables that NewRow
            ' uses below, so it must run before any row is built.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' A Nothing end date is sent as an empty string, so the parameter always has a value.
            cmd.Parameters.AddWithValue("@HastaFecha", If(HastaFecha, ""))
            dr = cmd.ExecuteReader

            While dr.Read = True
                ' Products whose summed stock is exactly zero are skipped, while negative stock
                ' still produces a row.
                If dr("STOCKACTUAL") <> 0 Then
                    row = ds.Tables("Detalle").NewRow()
                    row("Campo1") = dr("NUMFAMILIA")
                    row("Campo4") = dr("DESFAMILIA")
                    row("Campo2") = dr("NUMLINEA")
                    row("Campo5") = dr("DESLINEA")
                    row("Campo3") = dr("NUMRUBRO")
                    row("Campo6") = dr("DESRUBRO")
                    row("Campo7") = dr("CODIGOBARRA")
                    row("Campo8") = dr("DESPRODUCTO")
                    row("Numero1") = dr("STOCKACTUAL")
                    ' When the product's currency differs from codMoneda, the cost is multiplied
                    ' by the product currency's latest rate and divided by the report rate, then
                    ' rounded to canDecimales. For example, COSTOPP 10, ULTIMACOTIZACION 40 and
                    ' CotizacionMonedaInf "20" give 10 * 40 / 20 = 20. A missing rate, stored as
                    ' 0, yields 0. The string rate is converted at run time, because the reader
                    ' values are late-bound Objects.
                    If dr("CODMONEDAPRODUCTO") = codMoneda Then
                        row("Numero2") = dr("COSTOPP")
                    Else
                        row("Numero2") = Math.Round(dr("COSTOPP") * dr("ULTIMACOTIZACION") / CotizacionMonedaInf, canDecimales)
                    End If
                    ' tipoPrecio 0 reports retail prices and any other value reports wholesale.
                    ' Either price is converted with ULTIMACOTIZACION, the rate of the product's
                    ' currency, whenever the price's own currency differs from codMoneda.
                    If tipoPrecio = 0 Then 'precios detallistas
                        If dr("CODMONEDAMINORISTA") = codMoneda Then
                            row("Numero3") = dr("PRECIOMINORISTA")
                        Else
                            row("Numero3") = Math.Round(dr("PRECIOMINORISTA") * dr("ULTIMACOTIZACION") / CotizacionMonedaInf, canDecimales)
                        End If
                    Else
                        If dr("CODMONEDAMAYORISTA") = codMoneda Then
                            row("Numero3") = dr("PRECIOMAYORISTA")
                        Else
                            row("Numero3") = Math.Round(dr("PRECIOMAYORISTA") * dr("ULTIMACOTIZACION") / CotizacionMonedaInf, canDecimales)
                        End If
                    End If
                    row("Numero4") = dr("CANTIDADULTIMAVENTA")
                    row("Campo9") = dr("FECHAULTIMAVENTA")
                    row("Numero5") = dr("CANTIDADULTIMACOMPRA")
                    row("Campo10") = dr("FECHAULTIMACOMPRA")
                    ' The stock value uses the already converted and rounded Numero2, so stock 5
                    ' and cost 20 give 100.
                    row("Numero6") = CDec(dr("STOCKACTUAL")) * CDec(row("Numero2"))
                    ds.Tables("Detalle").Rows.Add(row)
                End If
            End While

            ' One header row is added after all detail rows. It holds the title code, company
            ' name, filter descriptions, both dates and the price-type label.
            row = ds.Tables("Cabecera").NewRow()
            row("Numero1") = titulo
            row("Campo1") = empDescripcion

            row("Campo2") = DesSuc1
            row("Campo3") = DesSuc2
            row("Campo4") = DesFami1
            row("Campo5") = DesFami2
            row("Campo6") = DesLin1
            row("Campo7") = DesLin2
            row("Campo8") = DesRub1
            row("Campo9") = DesRub2
            row("Campo10") = desdeFecha
            row("Campo18") = HastaFecha
            row("Campo11") = DesProd1
            row("Campo12") = DesProd2
            row("Campo13") = MonedaInforme
            row("Campo14") = PRODUCTO1
            row("Campo15") = PRODUCTO2
            row("Campo16") = PRODUCTO3
            If tipoPrecio = 0 Then
                row("Campo17") = "DETALLE"
            Else
                row("Campo17") = "MAYORISTA"
            End If


            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' Clearing the parameters keeps @HastaFecha from staying on the shared cmd, and the
            ' connection is closed on both paths.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
        Return ds

    End Function
#End Region


#Region "Informe de Movimiento de Inventario por Producto"

    ''' <summary>
    ''' Lists every inventory detail line for the company, ordered by branch, product code and
    ''' currency. Each line becomes one Detalle row, with no filtering in code. One Cabecera row
    ''' describes the filters and the report currency.
    ''' </summary>
    Function InfMovimientoInventario(ByVal codMoneda As Long, ByVal moneda_informe As String, ByVal cotizacion As String, ByVal canDecimales As Integer, _
                                     ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, _
                                     ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, _
                                      ByVal producto_desde As String, ByVal producto_descripcion_desde As String, _
                                     ByVal producto_hasta As String, ByVal producto_descripcion_hasta As String, _
                                     ByVal fecha_desde As String, ByVal fecha_hasta As String, _
                                     ByVal condiciones As String, _
                                     ByVal titulo As Byte) As DataSet

        Dim titulo_informe As Byte

        ds.Clear()
        sql = ""
        ' TOTALINVENTARIO is quantity times cost. It is rounded to 0 places when the inventory
        ' currency has DECIMALES 0, and to canDecimales otherwise. TOTALINFORME also multiplies by
        ' the inventory's COTIZACION1 and stays unrounded. condiciones goes raw into the WHERE
        ' before ORDER BY, so it must be empty or start with AND and use the I, S, T, M, INVD or P
        ' aliases.
        sql = " SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
              " CONVERT(VARCHAR(10),I.FECHAINVENTARIO,103) AS FECHAINVENTARIO, RTRIM(T.DESCOMPROBANTE) AS DESCOMPRO, " & _
              " RTRIM(T.NUMTIPOCOMPRO) AS TIPOCOMPROBANTE, RTRIM (I.NUMINVENTARIO) AS NROINVENTARIO, " & _
              " M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, I.COTIZACION1 AS COTIZACION, " & _
              " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
              " INVD.CANTIDAD AS CANTIDAD, " & _
              " INVD.COSTOPP AS COSTOPP, INVD.COSTOPP * I.COTIZACION1 AS COSTOPPINFORME, " & _
              " CASE M.DECIMALES WHEN 0 THEN ROUND(INVD.CANTIDAD * INVD.COSTOPP, 0) " & _
              " ELSE ROUND(INVD.CANTIDAD * INVD.COSTOPP, " & canDecimales & ") END AS TOTALINVENTARIO, " & _
              "INVD.CANTIDAD * INVD.COSTOPP * I.COTIZACION1 AS TOTALINFORME " & _
              " FROM INVENTARIO I INNER JOIN SUCURSAL S ON I.CODSUCURSAL = S.CODSUCURSAL " & _
              " INNER JOIN TIPOCOMPROBANTE T ON I.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
              " INNER JOIN MONEDA M ON I.CODMONEDA = M.CODMONEDA " & _
              " INNER JOIN INVENTARIODETALLE INVD ON I.CODINVENTARIO = INVD.CODINVENTARIO " & _
              " INNER JOIN PRODUCTOS P ON INVD.CODPRODUCTO = P.CODPRODUCTO " & _
              " WHERE I.CODEMPRESA = " & empCodigo & " " & condiciones & "  ORDER BY NUMSUCURSAL, CODIGO, NUMMONEDA "
        Try

            ds.ReadXml(direccion)

            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            While dr.Read = True
                row = ds.Tables("Detalle").NewRow()

                row("Campo1") = dr("NUMSUCURSAL")
                row("Campo11") = dr("DESSUCURSAL")
                row("Campo7") = dr("CODIGO")
                row("Campo8") = dr("DESCRIPCION")
                row("Campo9") = dr("NUMMONEDA")
                row("Campo6") = dr("MONEDA")

                row("Campo4") = dr("NROINVENTARIO") 'Numero de operacion
                row("Campo3") = dr("DESCOMPRO") 'Tipo de comprobante
                row("Campo2") = dr("FECHAINVENTARIO") 'Fecha del inventario

                row("Numero4") = dr("COTIZACION") 'Cotizacion del inventario
                row("Numero5") = dr("CANTIDAD") 'Cantidad invetariada
                row("Numero6") = dr("COSTOPP") 'Costo ponderado promedio
                row("Numero7") = dr("TOTALINVENTARIO") 'Total inventario


                ' An inventory already in the report currency keeps its own rounded total.
                ' Otherwise the total converted by the inventory rate is divided by the report
                ' rate: quantity 2, cost 50, COTIZACION1 40 and cotizacion "20" give 4000 / 20 =
                ' 200.
                If codMoneda = dr("CODMONEDA") Then 'si es la misma moneda del informe
                    row("Numero8") = dr("TOTALINVENTARIO") 'Total inventario
                Else
                    row("Numero8") = Math.Round(dr("TOTALINFORME") / cotizacion, canDecimales) 'Total inventario
                End If

                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' The header takes the title code in Numero1, the filter descriptions and dates, and
            ' the report currency name and rate in Campo28 and Numero2.
            row = ds.Tables("Cabecera").NewRow()
            row("Numero1") = titulo
            titulo_informe = row("Numero1")

            row("Campo1") = empDescripcion
            row("Campo16") = suc_descripcion_desde
            row("Campo17") = suc_descripcion_hasta
            row("Campo18") = producto_descripcion_desde
            row("Campo19") = producto_descripcion_hasta

            row("Campo14") = fecha_desde
            row("Campo15") = fecha_hasta

            'Monedas y cotizaciones
            row("Campo28") = moneda_informe
            row("Numero2") = cotizacion

            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

#End Region


End Class
