Imports Funcion
Imports System.Data.SqlClient
Partial Public Class Informes

    ''' <summary>
    ''' Builds a stock valuation report as of a cut-off date into the shared DataSet. A single SQL
    ''' query returns one row per product. Each row carries the stock recorded at the last inventory
    ''' and the purchases, sales, adjustments, transfers and returns posted since then, with branch
    ''' and product filters spliced in as raw SQL text. The loop turns each row into a net quantity
    ''' and drops zero-stock products unless requested. It then picks a unit cost (average or last
    ''' cost, converted when the product currency differs from codMoneda) and writes a "Detalle"
    ''' row. A single "Cabecera" row then records the filter descriptions. ds, sql, cmd, dr, row,
    ''' sqlc and ser are class-level members, so ds is cleared and reloaded from direccion before
    ''' any rows are added.
    ''' </summary>
    Public Function InfStockValorizadoConOpciones(ByVal HastaFecha As String, ByVal DesSuc1 As String, ByVal DesSuc2 As String, _
                                                 ByVal DesFami1 As String, ByVal DesFami2 As String, ByVal DesLin1 As String, _
                                                 ByVal DesLin2 As String, ByVal DesRub1 As String, ByVal DesRub2 As String, _
                                                 ByVal DesProd1 As String, ByVal DesProd2 As String, ByVal MonedaInforme As String, ByVal CotizacionMonedaInf As String, _
                                                 ByVal codMoneda As Long, ByVal canDecimales As Integer, ByVal ultimocosto As Boolean, ByVal mostrarStockCero As Boolean, ByVal CotizafactorIngresado As Decimal, _
                                                 ByVal PRODUCTO1 As String, ByVal PRODUCTO2 As String, ByVal PRODUCTO3 As String, ByVal condiciones As String, ByVal condicionesSucursal As String, ByVal Orden As String) As DataSet

        ' Net quantity of the current product, recomputed for every reader row from the movement
        ' columns.
        Dim Tstock As Decimal
        Dim estaEnElInforme As Boolean
        ' Assigned only in average-cost mode and declared outside the loop, so in last-cost mode
        ' it is never read.
        Dim costoMonedaPrincipal As Decimal
        ' ds is shared across report calls, so rows left by a previous report are removed before
        ' this one is built.
        ds.Clear()
        ' Movement subqueries count only documents dated from PS.ULTIMOINVENTARIO up to
        ' @HastaFecha, on top of PS.STOCKINICIAL. condicionesSucursal is appended to every
        ' subquery, so it must be an SQL fragment starting with AND that uses the PS or S aliases.
        ' Outgoing transfers match the branch on T.CODSUCURSAL, incoming ones on
        ' T.SUCURSALDESTINO. The REPLICATE columns left-pad codes with zeros so text sorts
        ' numerically, e.g. family '9' becomes '0000000009' and sorts before '0000000010'.
        ' COTIZACION takes FACTORVENTA on the latest quote date not after @HastaFecha for the
        ' product's currency.
        sql = "SELECT P.CODPRODUCTO, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA,P.CODFAMILIA, P.CODLINEA, P.CODRUBRO, " & _
            "RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, " & _
            "ISNULL(P.COSTOPP,0) AS COSTOPP," & _
            "ISNULL(P.ULTIMOCOSTO,0) AS ULTIMOCOSTO, " & _
                "ISNULL(RTRIM(CAST((SELECT RTRIM(M.NUMMONEDA) AS NUMMONEDA " & _
            "FROM MONEDA M WHERE M.CODMONEDA = P.CODMONEDA) AS VARCHAR(5))),'') AS MONEDACOSTO, " & _
            "ISNULL((SELECT C.FACTORVENTA " & _
            "FROM COTIZACION C " & _
            "WHERE C.FECHAMOVIMIENTO = " & _
                "(SELECT MAX(C.FECHAMOVIMIENTO) AS MAXIMO FROM COTIZACION C WHERE C.CODEMPRESA = " & empCodigo & " AND C.CODMONEDA = P.CODMONEDA AND C.FECHAMOVIMIENTO " & _
                    "<= CAST(@HastaFecha AS DATETIME))" & _
            "AND C.CODEMPRESA =  " & empCodigo & " AND C.CODMONEDA = P.CODMONEDA), 0) AS COTIZACION, " & _
            "RTRIM(F.DESFAMILIA) AS DESFAMILIA, RTRIM(L.NUMLINEA) AS NUMLINEA, RTRIM(L.DESLINEA)AS DESLINEA, " & _
            "RTRIM(R.NUMRUBRO) AS NUMRUBRO, RTRIM(R.DESRUBRO) AS DESRUBRO, P.CODMONEDA, " & _
            "REPLICATE('0',10-LEN(F.NUMFAMILIA))+LTRIM(RTRIM(F.NUMFAMILIA)) AS NUMFAMILIAORDEN, " & _
            "REPLICATE('0',10-LEN(L.NUMLINEA))+LTRIM(RTRIM(L.NUMLINEA)) AS NUMLINEAORDEN, " & _
            "REPLICATE('0',10-LEN(R.NUMRUBRO))+LTRIM(RTRIM(R.NUMRUBRO)) AS NUMRUBROORDEN, " & _
                "REPLICATE('0',25-LEN(P.CODIGOBARRA))+LTRIM(RTRIM(P.CODIGOBARRA)) AS CODIGOBARRAORDEN, " & _
                "ISNULL(RTRIM(CAST((SELECT RTRIM(C.NUMCOLOR) AS NUMCOLOR FROM COLOR C WHERE C.NUMCOLOR = P.NUMCOLOR AND C.CODEMPRESA = P.COL_CODEMPRESA ) AS VARCHAR(5))),'') AS NUMCOLOR," & _
             "ISNULL(RTRIM(CAST((SELECT RTRIM(C.DESCOLOR) AS DESCOLOR FROM COLOR C WHERE C.NUMCOLOR = P.NUMCOLOR AND C.CODEMPRESA = P.COL_CODEMPRESA ) AS VARCHAR(40))),'') AS DESCOLOR, " & _
             "ISNULL(RTRIM(CAST((SELECT RTRIM(T.NUMTALLE) AS NUMTALLE FROM TALLE T WHERE T.NUMTALLE = P.NUMTALLE AND T.CODEMPRESA = P.TAL_CODEMPRESA ) AS VARCHAR(5))),'') AS NUMTALLE, " & _
            "ISNULL(RTRIM(CAST((SELECT RTRIM(T.DESTALLE) AS DESTALLE FROM TALLE T WHERE T.NUMTALLE = P.NUMTALLE AND T.CODEMPRESA = P.TAL_CODEMPRESA ) AS VARCHAR(40))),'') AS DESTALLE, " & _
            "ISNULL((SELECT SUM(PS.STOCKINICIAL) " & _
            "FROM PRODUCTOSUCURSAL PS, SUCURSAL S " & _
            "WHERE PS.CODSUCURSAL = S.CODSUCURSAL " & _
              "AND P.CODPRODUCTO = PS.CODPRODUCTO " & condicionesSucursal & _
            ") ,0) AS CANTIDADSTK, " & _
            "ISNULL((SELECT MAX(PS.COSTOPPALCIERRE) " & _
            "FROM PRODUCTOSUCURSAL PS, SUCURSAL S " & _
            "WHERE PS.CODSUCURSAL = S.CODSUCURSAL " & _
              "AND PS.CODPRODUCTO = P.CODPRODUCTO " & condicionesSucursal & _
            ") ,0) AS CPPALCIERRE, " & _
            "ISNULL((SELECT SUM(CD.CANTIDADCOMPRA) " & _
            "FROM COMPRAS C INNER JOIN COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA" & _
              " INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL" & _
              " INNER JOIN PRODUCTOSUCURSAL PS ON S.CODSUCURSAL = PS.CODSUCURSAL " & _
              "WHERE CD.CODPRODUCTO = P.CODPRODUCTO " & _
              "AND CD.CODPRODUCTO = PS.CODPRODUCTO " & _
              "AND C.FECHACOMPRA >= PS.ULTIMOINVENTARIO " & _
              "AND C.FECHACOMPRA <= CAST(@HastaFecha AS DATETIME) " & condicionesSucursal & _
              ") , 0) AS COMPRA, " & _
              "ISNULL((SELECT SUM(VD.CANTIDADVENTA) " & _
              "FROM VENTAS V INNER JOIN VENTASDETALLE VD ON VD.CODVENTA = V.CODVENTA" & _
              " INNER JOIN SUCURSAL S ON S.CODSUCURSAL = V.CODSUCURSAL" & _
              " INNER JOIN PRODUCTOSUCURSAL PS ON PS.CODSUCURSAL = S.CODSUCURSAL " & _
              "WHERE V.ESTADO = 0 " & _
              "AND VD.CODPRODUCTO = P.CODPRODUCTO " & _
              "AND VD.CODPRODUCTO = PS.CODPRODUCTO " & _
              "AND V.FECHAVENTA >= PS.ULTIMOINVENTARIO " & _
              "AND V.FECHAVENTA <= CAST(@HastaFecha AS DATETIME) " & condicionesSucursal & _
              ") , 0)  AS VENTA, " & _
              "ISNULL((SELECT SUM(AD.CANTIDADAJUSTE) " & _
              "FROM AJUSTE A INNER JOIN AJUSTEDETALLE AD ON AD.CODAJUSTE = A.CODAJUSTE" & _
              " INNER JOIN SUCURSAL S ON S.CODSUCURSAL = A.CODSUCURSAL" & _
              " INNER JOIN PRODUCTOSUCURSAL PS ON PS.CODSUCURSAL = S.CODSUCURSAL " & _
              "WHERE A.TIPOAJUSTE = 1 " & _
              "AND AD.CODPRODUCTO = P.CODPRODUCTO " & _
              "AND AD.CODPRODUCTO = PS.CODPRODUCTO " & _
              "AND A.FECHAAJUSTE >= PS.ULTIMOINVENTARIO " & _
              "AND A.FECHAAJUSTE <= CAST(@HastaFecha AS DATETIME) " & condicionesSucursal & _
              ") , 0) AS AJUSTEMAS, " & _
              "ISNULL((SELECT SUM(AD.CANTIDADAJUSTE) " & _
              "FROM AJUSTE A INNER JOIN AJUSTEDETALLE AD ON AD.CODAJUSTE = A.CODAJUSTE" & _
              " INNER JOIN SUCURSAL S ON S.CODSUCURSAL = A.CODSUCURSAL" & _
              " INNER JOIN PRODUCTOSUCURSAL PS ON PS.CODSUCURSAL = S.CODSUCURSAL " & _
              "WHERE A.TIPOAJUSTE = 0 " & _
              "AND AD.CODPRODUCTO = P.CODPRODUCTO " & _
              "AND AD.CODPRODUCTO = PS.CODPRODUCTO " & _
              "AND A.FECHAAJUSTE >= PS.ULTIMOINVENTARIO " & _
              "AND A.FECHAAJUSTE <= CAST(@HastaFecha AS DATETIME) " & condicionesSucursal & _
              ") , 0)  AS AJUSTEMEN, " & _
            "ISNULL((SELECT SUM(TD.CANTIDADTRANFERENCIA) " & _
              "FROM TRANSFERENCIASDETALLE TD, " & _
              "TRANFERENCIA T, " & _
              "PRODUCTOSUCURSAL PS, " & _
              "SUCURSAL S " & _
              "WHERE " & _
              " T.CODEMPRESA = " & empCodigo & _
              " AND T.CODTRANSFERENCIA = TD.CODTRANSFERENCIA" & _
              " AND P.CODPRODUCTO = TD.CODPRODUCTO" & _
              " AND P.CODPRODUCTO = PS.CODPRODUCTO" & _
              " AND PS.CODSUCURSAL = T.CODSUCURSAL AND S.CODSUCURSAL=PS.CODSUCURSAL" & _
              " AND T.FECHATRANSFERENCIA >= PS.ULTIMOINVENTARIO" & _
              " AND T.FECHATRANSFERENCIA <= CAST(@HastaFecha AS DATETIME) " & condicionesSucursal & _
              ") , 0) AS TRANSFESALIDA, " & _
                           "ISNULL((SELECT SUM(TD.CANTIDADTRANFERENCIA* dbo.fnCostosPromedio(" & empCodigo & ",T.FECHATRANSFERENCIA,PSS.CODPRODUCTO,5 )* dbo.fnUltimaCotizacion(" & empCodigo & ",PSS.CODMONEDA,T.FECHATRANSFERENCIA)) " & _
              "FROM TRANSFERENCIASDETALLE TD, " & _
              "TRANFERENCIA T, " & _
              "PRODUCTOSUCURSAL PS, " & _
              "SUCURSAL S, " & _
              "PRODUCTOS PSS " & _
              "WHERE " & _
              "PSS.CODPRODUCTO = P.CODPRODUCTO" & _
              " AND T.CODEMPRESA = " & empCodigo & _
              " AND T.CODTRANSFERENCIA = TD.CODTRANSFERENCIA" & _
              " AND PSS.CODPRODUCTO = TD.CODPRODUCTO" & _
              " AND PSS.CODPRODUCTO = PS.CODPRODUCTO" & _
              " AND PS.CODSUCURSAL = T.CODSUCURSAL AND S.CODSUCURSAL=PS.CODSUCURSAL" & _
              " AND T.FECHATRANSFERENCIA >= PS.ULTIMOINVENTARIO" & _
              " AND T.FECHATRANSFERENCIA <= CAST(@HastaFecha AS DATETIME) " & condicionesSucursal & _
              ") , 0) AS TRANSFESALIDAINFORME, " & _
              "ISNULL((SELECT SUM(TD.CANTIDADTRANFERENCIA) " & _
              "FROM TRANSFERENCIASDETALLE TD, " & _
              "TRANFERENCIA T, " & _
              "PRODUCTOSUCURSAL PS, " & _
              "SUCURSAL S " & _
              "WHERE  T.CODEMPRESA = " & empCodigo & " AND T.CODTRANSFERENCIA = TD.CODTRANSFERENCIA" & _
              " AND P.CODPRODUCTO = TD.CODPRODUCTO" & _
              " AND P.CODPRODUCTO = PS.CODPRODUCTO" & _
              " AND PS.CODSUCURSAL = T.SUCURSALDESTINO AND S.CODSUCURSAL=PS.CODSUCURSAL" & _
              " AND T.FECHATRANSFERENCIA >= PS.ULTIMOINVENTARIO" & _
              " AND T.FECHATRANSFERENCIA <= CAST(@HastaFecha AS DATETIME) " & condicionesSucursal & _
              ") , 0) AS TRANSFEENTRADA, " & _
              "ISNULL((SELECT SUM(TD.CANTIDADTRANFERENCIA* dbo.fnCostosPromedio(" & empCodigo & ",T.FECHATRANSFERENCIA,PSS.CODPRODUCTO,5 )* dbo.fnUltimaCotizacion(" & empCodigo & ",PSS.CODMONEDA,T.FECHATRANSFERENCIA)) " & _
              "FROM TRANSFERENCIASDETALLE TD, " & _
              "TRANFERENCIA T, " & _
              "PRODUCTOSUCURSAL PS, " & _
              "SUCURSAL S, " & _
              "PRODUCTOS PSS " & _
              "WHERE PSS.CODPRODUCTO = P.CODPRODUCTO" & _
              " AND  T.CODEMPRESA = " & empCodigo & _
              " AND T.CODTRANSFERENCIA = TD.CODTRANSFERENCIA" & _
              " AND PSS.CODPRODUCTO = TD.CODPRODUCTO" & _
              " AND PSS.CODPRODUCTO = PS.CODPRODUCTO" & _
              " AND PS.CODSUCURSAL = T.SUCURSALDESTINO AND S.CODSUCURSAL=PS.CODSUCURSAL" & _
              " AND T.FECHATRANSFERENCIA >= PS.ULTIMOINVENTARIO" & _
              " AND T.FECHATRANSFERENCIA <= CAST(@HastaFecha AS DATETIME) " & condicionesSucursal & _
              ") , 0) AS TRANSFEENTRADAINFORME, " & _
         "ISNULL((SELECT SUM(DD.CANTIDADDEVUELTA) " & _
            "FROM DEVOLUCIONDETALLE DD, " & _
                  "DEVOLUCION D, " & _
                  "PRODUCTOSUCURSAL PS, " & _
                  "SUCURSAL S " & _
                  "WHERE " & _
                  "D.CODEMPRESA = " & empCodigo & _
                  " AND D.CODDEVOLUCION = DD.CODDEVOLUCION " & _
                  "AND P.CODPRODUCTO = DD.CODPRODUCTO" & _
                  " AND P.CODPRODUCTO = PS.CODPRODUCTO" & _
                  " AND PS.CODSUCURSAL = D.CODSUCURSAL AND S.CODSUCURSAL=PS.CODSUCURSAL" & _
                  " AND D.FECHADEVOLUCION >= PS.ULTIMOINVENTARIO" & _
                  " AND D.FECHADEVOLUCION <= CAST(@HastaFecha AS DATETIME) " & condicionesSucursal & _
                  "),0)AS DEVOLUCION " & _
            "FROM PRODUCTOS P, FAMILIA F, LINEA L, RUBRO R " & _
            "WHERE P.CODFAMILIA = F.CODFAMILIA " & _
            "AND P.CODLINEA = L.CODLINEA " & _
            "AND P.CODRUBRO = R.CODRUBRO " & _
            "AND P.CODEMPRESA = " & empCodigo & " "

        ' The main WHERE ends on the company filter, so condiciones must be empty or start with
        ' AND. Orden follows the three padded keys, so it must be empty or begin with a comma to
        ' add further sort columns.
        sql = sql & condiciones & " ORDER BY NUMFAMILIAORDEN, NUMLINEAORDEN, NUMRUBROORDEN " & Orden
        Try
            ' Reloading from direccion provides the "Detalle" and "Cabecera" tables used below. It
            ' runs inside Try, so a missing or unreadable file lands in the Catch.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' Nothing is replaced by an empty string so the parameter always carries a value. The
            ' SQL casts this text to DATETIME, so it must be in a date format SQL Server accepts.
            cmd.Parameters.AddWithValue("@HastaFecha", If(HastaFecha, String.Empty))
            dr = cmd.ExecuteReader

            While dr.Read
                ' Purchases, positive adjustments, returns and incoming transfers add; sales,
                ' negative adjustments and outgoing transfers subtract. Example: 10 + 5 + 1 - 4 +
                ' 2 - 1 - 3 + 0 = 10 for opening 10, purchase 5, adjustment up 1, sale 4, return
                ' 2, adjustment down 1, transfer out 3, transfer in 0.
                Tstock = CDec(dr.Item("CANTIDADSTK")) + CDec(dr.Item("COMPRA")) + CDec(dr.Item("AJUSTEMAS")) - CDec(dr.Item("VENTA")) + CDec(dr.Item("DEVOLUCION")) - CDec(dr.Item("AJUSTEMEN")) - CDec(dr.Item("TRANSFESALIDA")) + CDec(dr.Item("TRANSFEENTRADA"))
                '? Para tener en cuenta los valores positivos y negativos
                If Tstock <> 0 Then
                    estaEnElInforme = True
                Else
                    ' A product whose net quantity is exactly zero is listed only when the caller
                    ' asks for zero-stock rows.
                    If mostrarStockCero = True Then
                        estaEnElInforme = True
                    Else
                        estaEnElInforme = False
                    End If
                End If
                If estaEnElInforme = True Then
                    '? Actualiza nuevo grid
                    row = ds.Tables("Detalle").NewRow()
                    ' Detalle uses generic Campo and Numero columns, so the report layout depends
                    ' on this exact mapping of fields to column names.
                    row.Item("Campo1") = dr.Item("NUMFAMILIA")
                    row.Item("Campo2") = dr.Item("NUMLINEA")
                    row.Item("Campo3") = dr.Item("NUMRUBRO")
                    row.Item("Campo4") = dr.Item("DESFAMILIA")
                    row.Item("Campo5") = dr.Item("DESLINEA")
                    row.Item("Campo6") = dr.Item("DESRUBRO")
                    row.Item("Campo7") = dr.Item("CODIGOBARRA")
                    row.Item("Campo8") = dr.Item("DESPRODUCTO")
                    row.Item("Campo9") = dr.Item("DESCOLOR")
                    row.Item("Campo10") = dr.Item("DESTALLE")
                    ' Numero1 holds the net quantity and is later multiplied by the unit cost in
                    ' Numero4.
                    row.Item("Numero1") = Tstock
                    ' CotizacionMonedaInf arrives as text, and the DataRow converts it to the
                    ' column's type on assignment.
                    row.Item("Numero3") = CotizacionMonedaInf
                    If ultimocosto = False Then
                        ' Average cost is read here only in average-cost mode; last-cost mode
                        ' reads ULTIMOCOSTO directly in the branches below.
                        costoMonedaPrincipal = dr.Item("COSTOPP")
                    End If
                    ' When the product's currency equals the report currency, the cost is copied
                    ' as stored and is not rounded.
                    If codMoneda = dr.Item("CODMONEDA") Then
                        If ultimocosto = True Then
                            row.Item("Numero4") = dr.Item("ULTIMOCOSTO")
                        Else
                            row.Item("Numero4") = costoMonedaPrincipal
                        End If
                    Else
                        If ultimocosto = True Then
                            ' Foreign-currency cost is scaled by the entered factor and divided by
                            ' the report currency quote. Example: cost 10, factor 40, quote 20
                            ' gives 10 * 40 / 20 = 20, rounded to canDecimales.
                            row.Item("Numero4") = Math.Round((dr.Item("ULTIMOCOSTO") * CotizafactorIngresado) / CotizacionMonedaInf, canDecimales)
                        Else
                            row.Item("Numero4") = Math.Round((costoMonedaPrincipal * CotizafactorIngresado) / CotizacionMonedaInf, canDecimales)
                        End If
                    End If
                    ' Line value is unit cost times net quantity, rounded to canDecimales.
                    ' Example: 20 * 10 = 200. A negative quantity yields a negative value.
                    row.Item("Numero2") = Math.Round(CDec(row.Item("Numero4")) * CDec(row.Item("Numero1")), canDecimales)
                    ds.Tables("Detalle").Rows.Add(row)
                End If
            End While

            '? Actualiza grid de cabecera del reporte
            row = ds.Tables("Cabecera").NewRow()
            ' Exactly one header row is added after the loop. It holds the company description and
            ' the trimmed from/to descriptions of each filter the caller applied.
            row.Item("Campo1") = empDescripcion
            row.Item("Campo2") = RTrim(DesSuc1)
            row.Item("Campo3") = RTrim(DesSuc2)
            row.Item("Campo4") = RTrim(DesFami1)
            row.Item("Campo5") = RTrim(DesFami2)
            row.Item("Campo6") = RTrim(DesLin1)
            row.Item("Campo7") = RTrim(DesLin2)
            row.Item("Campo8") = RTrim(DesRub1)
            row.Item("Campo9") = RTrim(DesRub2)
            ' The cut-off date is shown exactly as received, without trimming or reformatting.
            row.Item("Campo10") = HastaFecha
            row.Item("Campo11") = RTrim(DesProd1)
            row.Item("Campo12") = RTrim(DesProd2)
            row.Item("Campo13") = MonedaInforme
            row.Item("Campo14") = PRODUCTO1
            row.Item("Campo15") = PRODUCTO2
            row.Item("Campo16") = PRODUCTO3
            ' Numero1 tells the layout which cost was used: 1 for last cost, 0 for average cost.
            If ultimocosto = True Then
                row.Item("Numero1") = 1
            Else
                row.Item("Numero1") = 0
            End If
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            ' Errors are shown in a message box and not rethrown, so the caller still receives ds.
            ' Any Detalle rows added before the failure stay in it, and the Cabecera row is
            ' missing if the failure came before it was added.
            MsgBox(ex.ToString)
        Finally
            ' The reader is closed before the connection so the connection is released in every
            ' outcome.
            dr.Close()
            ser.Cerrar(sqlc)
        End Try

        ' Returns the class-level DataSet itself, so a later report call on this instance clears
        ' what the caller holds.
        Return ds
    End Function

End Class
