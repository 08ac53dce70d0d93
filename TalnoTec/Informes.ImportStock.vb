' Builds a stock movement report for one company: one SQL query groups products by original code
' and, per group, gets the stock quantity, weight, units per box, distributor list price, and
' purchase and sales totals between two dates. Each result row whose numeric code falls in range
' becomes a "Detalle" row with money values, weights divided by a million, and box counts for
' stock, purchases and sales. One "Cabecera" row carries the company description. The SQL text,
' command, reader and result set are members of the partial class, which this method clears, fills
' and returns.
Imports BD
Imports System.Data.SqlClient

Partial Public Class Informes

    Public Function CARGAR_ImportStock(ByVal codempresa As Long, ByVal fecha1 As String, ByVal fecha2 As String) As DataSet
        Dim codigo As Long = 0
        ds.Clear()
        sql = ""
        ' Grouping by CODIGOORIGINAL folds product records that share a code into one row, and MAX
        ' picks one value per column. The subqueries filter on MAX(P.CODPRODUCTO), so price,
        ' purchases and sales come only from the highest product id in the group. Sales with
        ' estado other than 0 are excluded, and both date bounds are inclusive.
        sql = " SELECT ISNULL(LTRIM(RTRIM(SUBSTRING(MAX(P.CODIGOORIGINAL),1,20))),'')AS CDPRODUCT, " &
                     " ISNULL(MAX(P.DESPRODUCTO),'') AS DESPRODUCTO, " &
                     " ISNULL(MAX(PS.CANTIDAD),0) AS CANTIDAD, " &
                     " ISNULL(MAX(P.PESO),0) AS GRAMOS, " &
                     " ISNULL(MAX(P.CONTENIDO),0) AS CAJAS, " &
                     "          ISNULL((SELECT  STR(PR.PRECIOVENTA,18,2) AS PRECIOVENTA " &
                     " FROM PRECIO PR " &
                     " INNER JOIN PRODUCTOS PO ON PR.CODPRODUCTO = PO.CODPRODUCTO " &
                     " INNER JOIN MONEDA M ON PR.CODMONEDA = M.CODMONEDA " &
                     " INNER JOIN SUCURSAL S ON PR.CODSUCURSAL = S.CODSUCURSAL " &
                     " INNER JOIN PRECIOPRIORIDAD PP ON PR.CODPRIORIDAD = PP.CODPRIORIDAD " &
                     " LEFT OUTER JOIN TIPOLISTA TL ON PR.CODLISTA = TL.CODLISTA " &
                     " WHERE PR.CODPRODUCTO = MAX(P.CODPRODUCTO) AND" &
                     " TL.DESLISTA='DISTRIBUIDOR'),0) AS PRECIO, " &
                     "            ISNULL((SELECT SUM(CD.CANTIDADCOMPRA)FROM COMPRAS C INNER JOIN  " &
                     " COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " &
                     " WHERE CD.CODPRODUCTO = MAX(P.CODPRODUCTO) AND " &
                     " C.FECHACOMPRA >= @fecha1 AND C.FECHACOMPRA <= @fecha2),0) AS CANTIDADCOMPRADA, " &
                     "            ISNULL((SELECT SUM(VD.CANTIDADVENTA) FROM VENTAS V INNER JOIN  " &
                     " VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " &
                     " WHERE v.estado = 0 and VD.CODPRODUCTO = MAX(P.CODPRODUCTO) and " &
                     " V.FECHAVENTA >= @fecha1 AND V.FECHAVENTA <= @fecha2),0) AS CANTIDADVENTA " &
                     "        FROM PRODUCTOS P INNER JOIN PRODUCTOSUCURSAL PS  " &
                     " ON P.CODPRODUCTO = PS.CODPRODUCTO " &
                     " INNER JOIN SUCURSAL SU ON PS.CODSUCURSAL = SU.CODSUCURSAL " &
                     " WHERE P.CODEMPRESA = " & codempresa & " " &
                     " AND P.CODIGOORIGINAL IS NOT NULL GROUP BY P.CODIGOORIGINAL " &
                     " ORDER BY P.CODIGOORIGINAL "

        Try
            ' The Detalle and Cabecera tables used below must come from this XML read. A failure
            ' here or while opening goes to the outer handler, and the method then returns with no
            ' rows.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            Try
                cmd.Connection = sqlc
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                ' If(..., "") turns Nothing into an empty string, so the parameter value is never
                ' null.
                cmd.Parameters.AddWithValue("@fecha1", If(fecha1, ""))
                cmd.Parameters.AddWithValue("@fecha2", If(fecha2, ""))
                dr = cmd.ExecuteReader()
                While dr.Read
                    row = ds.Tables("Detalle").NewRow
                    Dim pr As String = dr("CDPRODUCT")
                    ' Val reads only leading digits, so "1234AB" gives 1234 and is kept, while
                    ' "AB12" gives 0 and is dropped. Only codes from 999 to 10000000 produce a
                    ' row.
                    If Val(pr) >= 999 And Val(pr) <= 10000000 Then
                        row("Campo1") = dr("CDPRODUCT")
                        row("Campo2") = dr("DESPRODUCTO")
                        ' PRECIO arrives as text from STR with two decimals, and Val reads past
                        ' its leading spaces. For example, CANTIDAD 12 with PRECIO 1500.00 gives
                        ' 18000.
                        row("Numero1") = Math.Round(Val(dr("CANTIDAD")) * Val(dr("PRECIO")), 0)
                        ' With GRAMOS 500, 12 units give 12 * 500 / 1000000 = 0.006.
                        row("Numero2") = Val(dr("CANTIDAD")) * Val(dr("GRAMOS")) / 1000000
                        ' When CAJAS is zero, the three box counts are left unset rather than
                        ' divided by zero. Math.Round rounds halves to even, so 15 / 6 = 2.5
                        ' becomes 2.
                        If Val(dr("CAJAS")) > 0 Then
                            row("Numero3") = Math.Round(Val(dr("CANTIDAD")) / Val(dr("CAJAS")), 0)
                            row("Numero9") = Math.Round(Val(dr("CANTIDADCOMPRADA")) / Val(dr("CAJAS")), 0)
                            row("Numero6") = Math.Round(Val(dr("CANTIDADVENTA")) / Val(dr("CAJAS")), 0)
                        End If
                        row("Numero4") = Math.Round(Val(dr("CANTIDADVENTA")) * Val(dr("PRECIO")), 0)
                        row("Numero5") = Val(dr("CANTIDADVENTA")) * Val(dr("GRAMOS")) / 1000000
                        row("Numero7") = Math.Round(Val(dr("CANTIDADCOMPRADA")) * Val(dr("PRECIO")), 0)
                        row("Numero8") = Val(dr("CANTIDADCOMPRADA")) * Val(dr("GRAMOS")) / 1000000
                        ds.Tables("Detalle").Rows.Add(row)
                    End If
                End While

                ' A single header row is added after the loop, and only if reading finished
                ' without an error.
                row = ds.Tables("Cabecera").NewRow
                row("Campo1") = empDescripcion
                ds.Tables("Cabecera").Rows.Add(row)
            Catch ex As Exception
                MsgBox("Error" & vbNewLine & ex.Message)
            Finally
                ' The connection is closed whether or not reading failed.
                ser.Cerrar(sqlc)
            End Try
        Catch ex As Exception
            MsgBox("Error" & vbNewLine & ex.Message)
        Finally
        End Try
        ' The same set is returned even after an error, possibly holding only some of the rows.
        Return ds
    End Function

End Class
