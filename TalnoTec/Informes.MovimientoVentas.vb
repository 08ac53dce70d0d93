Imports System.Data
Imports System.Data.SqlClient
Imports BD
Imports Funcion

Partial Public Class Informes

    ''' <summary>
    ''' Builds the sales-movement report as a DataSet with one Detalle row per sold line and a
    ''' single Cabecera row for the ranges and report currency. Rows are limited only by the
    ''' company, the ESTADO = 0 test and the text in condiciones; the range descriptions go to the
    ''' header as given.
    ''' </summary>
    Public Function InfMovimientoVenta(ByVal codMoneda As Long, ByVal moneda_informe As String, ByVal cotizacion As String, ByVal canDecimales As Integer, ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, ByVal cliente_desde As String, ByVal cli_descripcion_desde As String, ByVal cliente_hasta As String, ByVal cli_descripcion_hasta As String, ByVal vendedor_desde As String, ByVal vend_descripcion_desde As String, ByVal vendedor_hastas As String, ByVal vend_descripcion_hasta As String, ByVal producto_desde As String, ByVal producto_descripcion_desde As String, ByVal producto_hasta As String, ByVal producto_descripcion_hasta As String, ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' condiciones is appended verbatim after the company filter, so it must be empty or begin
        ' with a connector such as AND. Each result row is one VENTASDETALLE line. The INFORME
        ' columns multiply by the sale's COTIZACION1, and MONTODESCUENTO treats [DESC] as a
        ' percentage of the gross amount: gross 100, quantity 2 and DESC 10 give 20.
        sql = " SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " _
            & " CONVERT(VARCHAR(10),V.FECHAVENTA,103) AS FECHAVENTA, " _
            & " RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, RTRIM (V.NUMVENTA) AS NROCOMPROBANTE, " _
            & " RTRIM(RTRIM(CL.APELLIDO)+' '+RTRIM(CL.NOMBRE))AS CLIENTE, RTRIM(VE.DESVENDEDOR) AS VENDEDOR, " _
            & " V.COTIZACION1 AS COTIZACION, RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " _
            & " VD.CANTIDADVENTA AS CANTIDAD, VD.PRECIOVENTABRUTO AS PRECIOVENTABRUTO, " _
            & " VD.PRECIOVENTANETO AS PRECIOVENTANETO, (VD.CANTIDADVENTA * VD.PRECIOVENTANETO) AS TOTALNETO, " _
            & " (VD.CANTIDADVENTA * VD.PRECIOVENTANETO * V.COTIZACION1) AS TOTALNETOINFORME, " _
            & " ((VD.PRECIOVENTABRUTO * VD.CANTIDADVENTA * VD.[DESC]) / 100) AS MONTODESCUENTO, " _
            & " ((VD.PRECIOVENTABRUTO * VD.CANTIDADVENTA * VD.[DESC] * V.COTIZACION1) / 100) AS MONTODESCUENTOINFORME, " _
            & " RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, M.CODMONEDA AS CODMONEDA " _
            & " FROM VENTAS V " _
            & " INNER JOIN CLIENTES CL ON V.CODCLIENTE = CL.CODCLIENTE " _
            & " INNER JOIN MONEDA M ON V.CODMONEDA = M.CODMONEDA " _
            & " INNER JOIN TIPOCOMPROBANTE T ON V.CODCOMPROBANTE = T.CODCOMPROBANTE " _
            & " INNER JOIN SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL " _
            & " INNER JOIN VENDEDOR VE ON V.CODVENDEDOR = VE.CODVENDEDOR " _
            & " INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " _
            & " INNER JOIN PRODUCTOs P ON VD.CODPRODUCTO = P.CODPRODUCTO " _
            & " WHERE V.ESTADO = 0 AND V.CODEMPRESA = " & empCodigo & " " & condiciones & " " _
            & " ORDER BY NUMSUCURSAL, CODIGO, NUMMONEDA "

        Try
            ' The XML at direccion must yield the Detalle and Cabecera tables, since both are
            ' looked up by name below. ds was cleared first, so rows from a previous call do not
            ' carry over.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader()
            While dr.Read()
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr("NUMSUCURSAL")
                row.Item("Campo11") = dr("SUCURSAL")
                row.Item("Campo10") = dr("CODIGO")
                row.Item("Campo6") = dr("DESCRIPCION")
                row.Item("Campo8") = dr("NUMMONEDA")
                row.Item("Campo9") = dr("MONEDA")
                row.Item("Campo4") = dr("NROCOMPROBANTE")
                row.Item("Campo3") = dr("TIPOCOMPROBANTE")
                row.Item("Campo5") = dr("CLIENTE")
                row.Item("Campo7") = dr("VENDEDOR")
                ' FECHAVENTA arrives as dd/mm/yyyy text (style 103), so this field holds a string
                ' rather than a date.
                row.Item("Campo2") = dr("FECHAVENTA")
                row.Item("Numero1") = dr("CANTIDAD")
                row.Item("Numero2") = dr("PRECIOVENTABRUTO")
                row.Item("Numero3") = dr("PRECIOVENTANETO")
                row.Item("Numero4") = dr("TOTALNETO")
                row.Item("Numero5") = dr("MONTODESCUENTO")
                ' Lines already in the report currency keep their totals. Other lines are rebased
                ' through the sale's rate and then divided by the report rate.
                If codMoneda = dr("CODMONEDA") Then
                    row.Item("Numero6") = dr("TOTALNETO")
                    row.Item("Numero7") = dr("MONTODESCUENTO")
                Else
                    ' cotizacion is a string that is converted implicitly for the division. For
                    ' example, quantity 2, net 50 and COTIZACION1 10 give a TOTALNETOINFORME of
                    ' 1000; with cotizacion "5" and canDecimales 2, this stores 200.
                    row.Item("Numero6") = Math.Round(dr("TOTALNETOINFORME") / cotizacion, canDecimales)
                    row.Item("Numero7") = Math.Round(dr("MONTODESCUENTOINFORME") / cotizacion, canDecimales)
                End If
                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' The header row is added once, after all detail rows. It carries the company name,
            ' the range descriptions, the dates, the report currency and the rate.
            row = ds.Tables("Cabecera").NewRow
            row.Item("Numero1") = titulo
            titulo = row.Item("Numero1")
            row.Item("Campo1") = empDescripcion
            row.Item("Campo16") = suc_descripcion_desde
            row.Item("Campo17") = suc_descripcion_hasta
            row.Item("Campo18") = cli_descripcion_desde
            row.Item("Campo19") = cli_descripcion_hasta
            row.Item("Campo20") = vend_descripcion_desde
            row.Item("Campo21") = vend_descripcion_hasta
            row.Item("Campo22") = producto_descripcion_desde
            row.Item("Campo23") = producto_descripcion_hasta
            row.Item("Campo24") = fecha_desde
            row.Item("Campo25") = fecha_hasta
            row.Item("Campo14") = moneda_informe
            row.Item("Numero2") = cotizacion
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' A failure is only shown in a message box. The method still returns ds, which may
            ' hold some detail rows and no header.
            MsgBox(ex.ToString)
        Finally
            ' The connection opened through ser is closed whether or not the read succeeded.
            ser.Cerrar(sqlc)
        End Try
        ' The returned object is the shared ds field itself, so the next call clears it.
        Return ds
    End Function
End Class
