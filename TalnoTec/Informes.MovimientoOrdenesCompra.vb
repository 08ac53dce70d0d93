Imports System.Data
Imports System.Data.sqlclient
Imports BD.Funciones

Partial Public Class Informes

#Region "Movimiento de Ordenes de Compra"

    ''' <summary>
    ''' Lists ORDENCOMPRA lines by branch, product, comprobante type and order number. Each line
    ''' also gets its total expressed in the report currency moneda_informe at rate cotizacion.
    ''' </summary>
    Public Function InfMovimientoOrden(ByVal moneda_informe As Long, ByVal moneda_descripcion As String, ByVal cotizacion As Decimal, ByVal candecimales As Integer, ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, _
                                        ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, ByVal codigo_desde As String, ByVal cod_descripcion_desde As String, _
                                        ByVal codigo_hasta As String, ByVal cod_descripcion_hasta As String, ByVal comprobante_desde As String, _
                                        ByVal comprobante_descripcion_desde As String, ByVal comprobante_hasta As String, ByVal comprobante_descripcion_hasta As String, _
                                        ByVal producto_desde As String, ByVal producto_descripcion_desde As String, ByVal producto_hasta As String, ByVal producto_descripcion_hasta As String, _
                                        ByVal moneda_desde As String, ByVal moneda_descripcion_desde As String, ByVal moneda_hasta As String, ByVal moneda_descripcion_hasta As String, _
                                        ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet

        ' Clearing the shared ds drops the rows of the previous report before this one is built.
        ds.Clear()
        sql = ""

        ' TOTAL is CANTIDAD times COSTO in the order's currency, unrounded, and TOTALINFORME
        ' multiplies it by the order's COTIZACION1. A null CANTIDADAUTORI comes back as 0.
        ' condiciones must be empty or start with AND; the date is dd/mm/yyyy text, and the ORDER
        ' BY does not use it.
        sql = " SELECT RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " _
            & " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " _
            & " RTRIM(PRO.NUMPROVEEDOR) AS NUMPROVEEDOR, " _
            & " RTRIM(PRO.APELLIDO)+' '+RTRIM(PRO.NOMBRE) AS PROVEEDOR, " _
            & " RTRIM(TC.NUMTIPOCOMPRO) AS TIPOCOMPROBANTE, " _
            & " RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " _
            & " RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, " _
            & " RTRIM(OC.NUMORDENCOMPRA) AS NROORDEN, " _
            & " OC.CODMONEDA AS CODMONEDA, OC.COTIZACION1 AS COTIZACION, " _
            & " OC.COTIZACION2 AS COTIZACION2, " _
            & " CONVERT(VARCHAR(10),OC.FECHAORDEN,103) AS FECHAORDEN, " _
            & " OCD.CANTIDAD AS CANTIDAD, OCD.COSTO AS COSTO, " _
            & " ISNULL(OCD.CANTIDADAUTORI,0) AS CANTAUTORIZADA, " _
            & " (OCD.CANTIDAD*OCD.COSTO) AS TOTAL, " _
            & " ((OCD.CANTIDAD*OCD.COSTO)*OC.COTIZACION1) AS TOTALINFORME " _
            & " FROM ORDENCOMPRA OC " _
            & " INNER JOIN ORDENCOMPRADETALLE OCD ON OC.CODORDENCOMPRA = OCD.CODORDENCOMPRA " _
            & " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = OCD.CODPRODUCTO " _
            & " INNER JOIN SUCURSAL S ON S.CODSUCURSAL = OC.CODSUCURSAL " _
            & " INNER JOIN PROVEEDOR PRO ON PRO.CODPROVEEDOR = OC.CODPROVEEDOR " _
            & " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = OC.CODCOMPROBANTE " _
            & " INNER JOIN MONEDA M ON M.CODMONEDA = OC.CODMONEDA " _
            & " WHERE OC.CODEMPRESA = " & empCodigo & " " & condiciones _
            & "  ORDER BY NUMSUCURSAL, CODIGO, TIPOCOMPROBANTE, NROORDEN "

        ' ReadXml must supply Detalle and Cabecera with the columns used. Any exception from here
        ' on is shown, ds is returned as filled so far, and the Finally closes sqlc.
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("SUCURSAL")
                row("Campo2") = dr("FECHAORDEN")
                row("Campo3") = dr("TIPOCOMPROBANTE")
                row("Campo4") = dr("NROORDEN")
                row("Campo5") = dr("PROVEEDOR")
                row("Campo6") = dr("MONEDA")
                row("Campo9") = dr("NUMMONEDA")
                row("Numero4") = dr("COTIZACION")
                row("Campo7") = dr("CODIGO")
                row("Campo8") = dr("DESCRIPCION")
                row("Numero5") = dr("CANTIDAD")
                row("Numero6") = dr("CANTAUTORIZADA")
                row("Numero7") = dr("TOTAL")
                ' moneda_informe is a currency code compared with the order's CODMONEDA. When they
                ' match, the order total is already in the report currency and is copied
                ' unchanged.
                If moneda_informe = dr("CODMONEDA") Then
                    row("Numero8") = dr("TOTAL")
                Else
                    ' Otherwise the amount is moved to the order's rate, divided by the report
                    ' rate and then rounded. For example, 10 units at 5 give TOTAL 50, COTIZACION1
                    ' 20 gives 1000, and cotizacion 40 gives 25; cotizacion must not be zero here.
                    row("Numero8") = Math.Round(dr("TOTALINFORME") / cotizacion, candecimales)
                End If
                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' The single header row holds only descriptions for the ranges, not codes, plus the
            ' report currency description and rate.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo16") = suc_descripcion_desde
            row("Campo17") = suc_descripcion_hasta
            row("Campo18") = cod_descripcion_desde
            row("Campo19") = cod_descripcion_hasta
            row("Campo24") = comprobante_descripcion_desde
            row("Campo25") = comprobante_descripcion_hasta
            row("Campo20") = producto_descripcion_desde
            row("Campo21") = producto_descripcion_hasta
            row("Campo26") = moneda_descripcion_desde
            row("Campo27") = moneda_descripcion_hasta
            row("Campo14") = fecha_desde
            row("Campo15") = fecha_hasta
            row("Campo28") = moneda_descripcion
            row("Campo29") = cotizacion
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        ' Returns the member ds itself, which the next report call clears again.
        Return ds
    End Function

#End Region
End Class
