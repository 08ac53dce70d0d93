Imports System.Data.SqlClient
Imports BD
Imports Funcion

Partial Public Class Informes

#Region "Informes Compras Detallado"
    ''' <summary>
    ''' Summarises sales whose header has ESTADO 0 per branch, customer, month and product, and
    ''' spreads each group into one of twelve month columns. condicion sits between the WHERE clause
    ''' and GROUP BY with no space added after it, so it must be empty or start with AND and end
    ''' with a space. The amount is reported in the currency of rate cotizacion, rounded to
    ''' canDecimales.
    ''' </summary>
    Public Function InfResumenComprasCliente(ByVal moneda_descripcion As String, ByVal cotizacion As Decimal, ByVal canDecimales As Integer, ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, ByVal cliente_desde As String, ByVal cli_descripcion_desde As String, ByVal cliente_hasta As String, ByVal cli_descripcion_hasta As String, ByVal moneda_desde As String, ByVal mon_descripcion_desde As String, ByVal moneda_hasta As String, ByVal mon_descripcion_hasta As String, ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal resumen As Boolean, ByVal titulo As Byte, ByVal tipo As Byte, ByVal condicion As String) As DataSet
        ds.Clear()
        sql = ""
        ' MAX wraps the descriptive columns only so they can appear beside the GROUP BY. Within a
        ' group they share one value, except FECHAVENTA, which yields the latest sale date.
        ' Grouping uses the month number alone, so sales from March of two different years fall
        ' into one group. IMPORTE multiplies by COTIZACION1 to bring every sale to a common base
        ' that the loop divides by cotizacion.
        sql = "SELECT MAX(RTRIM(S.NUMSUCURSAL)) AS  NUMSUCURSAL, MAX(RTRIM(S.DESSUCURSAL)) AS DESSUCURSAL, CONVERT(VARCHAR(10), MAX(V.FECHAVENTA), 103) AS FECHAVENTA, MAX(MONTH(V.FECHAVENTA)) AS MESFECHAVENTA, "
        sql = sql + "MAX(RTRIM(M.NUMMONEDA)) AS NUMMONEDA, MAX(RTRIM(M.DESMONEDA)) AS DESMONEDA, MAX(RTRIM(CL.NUMCLIENTE)) AS NUMCLIENTE, "
        sql = sql + "MAX(RTRIM(CL.APELLIDO)+' '+RTRIM(CL.NOMBRE)) AS CLIENTE, MAX(RTRIM(P.CODIGOBARRA)) AS CODIGOBARRA, MAX(RTRIM(P.DESPRODUCTO)) AS DESPRODUCTO, "
        sql = sql + "SUM(VD.CANTIDADVENTA) AS CANTIDAD, SUM(VD.CANTIDADVENTA * VD.PRECIOVENTANETO * V.COTIZACION1) AS IMPORTE FROM VENTAS V "
        sql = sql + "INNER JOIN SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL "
        sql = sql + "INNER JOIN MONEDA M ON V.CODMONEDA = M.CODMONEDA "
        sql = sql + "INNER JOIN CLIENTES CL ON V.CODCLIENTE = CL.CODCLIENTE "
        sql = sql + "INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA "
        sql = sql + "INNER JOIN PRODUCTOS P ON VD.CODPRODUCTO = P.CODPRODUCTO WHERE V.ESTADO = 0 " & condicion
        sql = sql + "GROUP BY V.CODSUCURSAL, V.CODCLIENTE, MONTH(V.FECHAVENTA), P.CODPRODUCTO ORDER BY NUMSUCURSAL, NUMCLIENTE, MESFECHAVENTA, CODIGOBARRA"

        Dim CantidadTotal As Decimal
        Dim cont As Integer
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)

            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("NUMSUCURSAL")
                row("Campo2") = dr("DESSUCURSAL")
                row("Campo3") = dr("NUMCLIENTE")
                row("Campo4") = dr("CLIENTE")
                row("Campo5") = dr("CODIGOBARRA")
                row("Campo6") = dr("DESPRODUCTO")

                ' With resumen False the second block of month columns gets the unit quantity;
                ' with resumen True it gets the same converted amount as the first block. Example:
                ' IMPORTE 5000, cotizacion 25 and canDecimales 2 give 200.00.
                If Not resumen Then
                    CantidadTotal = CDec(dr("CANTIDAD"))
                Else
                    CantidadTotal = Math.Round(dr("IMPORTE") / cotizacion, canDecimales)
                End If

                ' Month m puts the amount in Numero m and the value chosen above in Numero m+12;
                ' March, for instance, fills Numero3 and Numero15.
                Select Case CInt(dr("MESFECHAVENTA"))
                    Case 1
                        row("Numero1") = Math.Round(dr("IMPORTE") / cotizacion, canDecimales)
                        row("Numero13") = CantidadTotal
                    Case 2
                        row("Numero2") = Math.Round(dr("IMPORTE") / cotizacion, canDecimales)
                        row("Numero14") = CantidadTotal
                    Case 3
                        row("Numero3") = Math.Round(dr("IMPORTE") / cotizacion, canDecimales)
                        row("Numero15") = CantidadTotal
                    Case 4
                        row("Numero4") = Math.Round(dr("IMPORTE") / cotizacion, canDecimales)
                        row("Numero16") = CantidadTotal
                    Case 5
                        row("Numero5") = Math.Round(dr("IMPORTE") / cotizacion, canDecimales)
                        row("Numero17") = CantidadTotal
                    Case 6
                        row("Numero6") = Math.Round(dr("IMPORTE") / cotizacion, canDecimales)
                        row("Numero18") = CantidadTotal
                    Case 7
                        row("Numero7") = Math.Round(dr("IMPORTE") / cotizacion, canDecimales)
                        row("Numero19") = CantidadTotal
                    Case 8
                        row("Numero8") = Math.Round(dr("IMPORTE") / cotizacion, canDecimales)
                        row("Numero20") = CantidadTotal
                    Case 9
                        row("Numero9") = Math.Round(dr("IMPORTE") / cotizacion, canDecimales)
                        row("Numero21") = CantidadTotal
                    Case 10
                        row("Numero10") = Math.Round(dr("IMPORTE") / cotizacion, canDecimales)
                        row("Numero22") = CantidadTotal
                    Case 11
                        row("Numero11") = Math.Round(dr("IMPORTE") / cotizacion, canDecimales)
                        row("Numero23") = CantidadTotal
                    Case 12
                        row("Numero12") = Math.Round(dr("IMPORTE") / cotizacion, canDecimales)
                        row("Numero24") = CantidadTotal
                End Select
                ' Each Detalle row fills only two of the 24 numeric columns. The rest start as
                ' DBNull, which IsNumeric rejects, so they are set to 0 and every Numero column
                ' ends up holding a number.
                For cont = 1 To 24
                    If Not IsNumeric(row("Numero" & cont)) Then
                        row("Numero" & cont) = 0
                    End If
                Next
                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' The Cabecera row keeps both the code and the description of each range, the report
            ' currency description in Campo35, and the title code in Numero1.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = sucursal_desde
            row("Campo16") = suc_descripcion_desde
            row("Campo3") = sucursal_hasta
            row("Campo17") = suc_descripcion_hasta
            row("Campo4") = cliente_desde
            row("Campo18") = cli_descripcion_desde
            row("Campo5") = cliente_hasta
            row("Campo19") = cli_descripcion_hasta
            row("Campo8") = moneda_desde
            row("Campo22") = mon_descripcion_desde
            row("Campo9") = moneda_hasta
            row("Campo23") = mon_descripcion_hasta
            row("Campo14") = fecha_desde
            row("Campo15") = fecha_hasta
            row("Campo35") = moneda_descripcion
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            ' An error is shown and the dataset is still returned with the Detalle rows added so
            ' far, and possibly without a Cabecera row.
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return ds
    End Function
#End Region
End Class
