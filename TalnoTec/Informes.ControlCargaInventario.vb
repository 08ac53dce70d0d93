Imports BD.ABD
Imports System.Data.SqlClient

Partial Public Class Informes

#Region "DECLARACION DE VARIABLES"

    'Informacion de empresa
#End Region

#Region "INFORME DE CONTROL DE CARGA INVENTARIO"
    Public Function infControlCargaInventario( _
                                                ByVal codMoneda As Long, _
                                                ByVal moneda As String, _
                                                ByVal cotizacion As String, _
                                                ByVal candecimales As Integer, _
                                                ByVal sucursalDesde As String, _
                                                ByVal sucursalDescripcionDesde As String, _
                                                ByVal sucursalHasta As String, _
                                                ByVal sucursalDescripcionHasta As String, _
                                                ByVal comprobanteDesde As String, _
                                                ByVal comprobanteDescripcionDesde As String, _
                                                ByVal comprobanteHasta As String, _
                                                ByVal comprobanteDescripcionHasta As String, _
                                                ByVal numeroDesde As String, _
                                                ByVal numeroHasta As String, _
                                                ByVal monedaDesde As String, _
                                                ByVal monedaDescripciondesde As String, _
                                                ByVal monedaHasta As String, _
                                                ByVal monedaDescripcionHasta As String, _
                                                ByVal fechaDesde As String, _
                                                ByVal fechaHasta As String, _
                                                ByVal condiciones As String, _
                                                ByVal TARJETA As Long, _
                                                ByVal ESN As Long, _
                                                ByVal SIMCARD As Long, _
                                                ByVal mostrarDetalle As Boolean, _
                                                ByVal titulo As Byte, _
                                                ByVal tipoCosto As Byte) As DataSet
        ' Clears rows left in the shared ds by an earlier report before the layout file is read
        ' again below.
        ds.Clear()
        sql = ""

        ' Only inventories of the current company with ESTADO 0 are read, and condiciones is
        ' concatenated right after that filter, so it must be empty or begin with AND. ULTIMOCOSTO
        ' and TOTALINFORME multiply by the highest FACTORVENTA on the most recent quote date of
        ' the product's currency. TOTAL rounds to zero places when the inventory currency has
        ' DECIMALES 0, otherwise to candecimales: quantity 3 at cost 10.456 with candecimales 2
        ' gives 31.37. Dates use style 103, dd/mm/yyyy.
        sql = " SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL," & _
              " RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
              " CONVERT(VARCHAR(10),I.FECHAINVENTARIO,103) AS FECHAINVENTARIO," & _
              " RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPRO,  " & _
              " RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE," & _
              " RTRIM (I.NUMINVENTARIO) AS NROINVENTARIO,  " & _
              " RTRIM(M.DESMONEDA) AS MONEDA, I.TIPOINVENTARIO AS TIPOINVENTARIO, P.CODPRODUCTO, I.COTIZACION1 AS COTIZACION, " & _
              " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, IND.CANTIDAD AS CANTIDAD,  " & _
              " P.CODMONEDA AS CODMONEDA, " & _
              " P.ULTIMOCOSTO AS ULTIMOCOSTOINFORME," & _
              " P.ULTIMOCOSTO*(SELECT MAX(FACTORVENTA) FROM COTIZACION C WHERE C.CODMONEDA = P.CODMONEDA " & _
              " AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODMONEDA = P.CODMONEDA)) AS ULTIMOCOSTO,  " & _
              " CASE M.DECIMALES WHEN 0 THEN ROUND(IND.CANTIDAD * P.ULTIMOCOSTO, 0) " & _
              " ELSE ROUND(IND.CANTIDAD * P.ULTIMOCOSTO, " & candecimales & ") END AS TOTAL, " & _
              " IND.CANTIDAD * P.ULTIMOCOSTO*(SELECT MAX(FACTORVENTA) FROM COTIZACION C WHERE C.CODMONEDA = P.CODMONEDA " & _
              " AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODMONEDA = P.CODMONEDA)) AS TOTALINFORME,  " & _
              " CONVERT(VARCHAR(10),I.FECGRA,103) AS FECHAINGRESO, M.CODMONEDA, P.CODMONEDA  " & _
              " FROM INVENTARIO I " & _
              " INNER JOIN INVENTARIODETALLE IND ON I.CODINVENTARIO = IND.CODINVENTARIO " & _
              " INNER JOIN PRODUCTOS P ON IND.CODPRODUCTO = P.CODPRODUCTO " & _
              " INNER JOIN SUCURSAL S ON I.CODSUCURSAL = S.CODSUCURSAL " & _
              " INNER JOIN MONEDA M ON I.CODMONEDA = M.CODMONEDA " & _
              " INNER JOIN TIPOCOMPROBANTE T ON I.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
              " WHERE I.CODEMPRESA = " & Me.empCodigo & _
              " AND I.ESTADO = 0 " & condiciones & _
              "  ORDER BY S.NUMSUCURSAL, I.TIPOINVENTARIO, T.NUMTIPOCOMPRO, I.FECHAINVENTARIO, I.NUMINVENTARIO, CODIGO "

        Try
            ' ReadXml loads the report layout from direccion, and the loop below needs it to
            ' provide the Detalle and Cabecera tables.
            ds.ReadXml(direccion)
            ' The connection is opened before the command is bound to it and executed.
            ser.Abrir(sqlc)
            cmd.Connection = sqlc

            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Try
                While dr.Read
                    ' Each row of the result becomes exactly one Detalle row, in the query's
                    ' branch, type, voucher, date, number and code order.
                    row = ds.Tables("Detalle").NewRow

                    row("Campo1") = dr("NUMSUCURSAL")
                    row("Campo10") = dr("SUCURSAL")
                    ' TIPOINVENTARIO 0 is labelled PARCIAL; any other value is labelled GENERAL.
                    If dr("TIPOINVENTARIO") = 0 Then
                        row("Campo5") = "PARCIAL"
                    Else
                        row("Campo5") = "GENERAL"
                    End If

                    row("Campo3") = dr("NUMCOMPRO")
                    row("Campo9") = dr("TIPOCOMPROBANTE")
                    row("Campo4") = dr("NROINVENTARIO")
                    row("Campo2") = dr("FECHAINVENTARIO")
                    row("Campo6") = dr("MONEDA")
                    row("Numero4") = dr("COTIZACION")
                    row("Campo7") = dr("CODIGO")
                    row("Campo8") = dr("DESCRIPCION")
                    row("Numero5") = dr("CANTIDAD")
                    row("Numero5") = dr("CANTIDAD")
                    ' Numero7 keeps TOTAL in the product's own currency, already rounded by the
                    ' query.
                    row("Numero7") = dr("TOTAL")

                    ' When the report currency equals the row's CODMONEDA the stored total and
                    ' cost are used; otherwise they go through the latest quote and are divided by
                    ' cotizacion. Example: quantity 2, cost 5 and latest factor 7000 give
                    ' TOTALINFORME 70000, and with cotizacion 7000 and two decimals Numero10 is
                    ' 10.00.
                    If codMoneda = dr("CODMONEDA") Then
                        row("Numero10") = Math.Round(dr("TOTAL"), candecimales)
                        row("Numero6") = dr("ULTIMOCOSTOINFORME")
                    Else
                        row("Numero10") = Math.Round(dr("TOTALINFORME") / cotizacion, candecimales)
                        row("Numero6") = Math.Round(dr("ULTIMOCOSTO") / cotizacion, candecimales)
                    End If

                    ds.Tables("Detalle").Rows.Add(row)
                End While

                ' The single Cabecera row is added only after every detail row has been read, so
                ' an error during the loop leaves the dataset without a header row.
                row = ds.Tables("Cabecera").NewRow

                row("Numero1") = titulo
                row("Campo1") = Me.empDescripcion
                row("Campo16") = sucursalDescripcionDesde
                row("Campo17") = sucursalDescripcionHasta
                row("Campo18") = comprobanteDescripcionDesde
                row("Campo19") = comprobanteDescripcionHasta
                row("Campo20") = numeroDesde
                row("Campo21") = numeroHasta
                row("Campo14") = fechaDesde
                row("Campo15") = fechaHasta
                row("Campo29") = moneda
                row("Numero2") = cotizacion

                ds.Tables("Cabecera").Rows.Add(row)


            Catch ex As SqlException
                ' A SqlException raised while reading is shown in a message box and is not
                ' rethrown, and the partly filled dataset is still returned.
                MsgBox(ex.ToString)
            Finally
                ser.Cerrar(sqlc)
            End Try

        Catch ex As Exception
            ' Other failures, including a missing or unreadable layout file in ReadXml, are shown
            ' the same way and the method still returns ds.
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        ' Callers receive the class-level ds itself, so the next report call on the same instance
        ' clears and refills it.
        Return ds
    End Function
#End Region

End Class
