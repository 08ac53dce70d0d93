Imports System.Data.SqlClient
Partial Public Class Informes

    'FUNCIONES PROPIAS***********************************************************************************************
    Public Function infControlCargaPedidoMateriales(ByVal codMoneda As Long, ByVal moneda As String, ByVal cotizacion As String, ByVal candecimales As Integer, ByVal sucursalDesde As String, ByVal sucursalDescripcionDesde As String, ByVal sucursalHasta As String, ByVal sucursalDescripcionHasta As String, ByVal comprobanteDesde As String, ByVal comprobanteDescripcionDesde As String, ByVal comprobanteHasta As String, ByVal comprobanteDescripcionHasta As String, ByVal numeroDesde As String, ByVal numeroHasta As String, ByVal monedaDesde As String, ByVal monedaDescripciondesde As String, ByVal monedaHasta As String, ByVal monedaDescripcionHasta As String, ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet

        ' ds is a member shared by every report method of this class, not a local. Clear empties
        ' the rows of all its tables left by the previous report and keeps the tables, so this
        ' report starts with no earlier rows.
        ds.Clear()
        ' The query is built as text. condiciones is inserted verbatim right after the company
        ' filter, so it must be empty or begin with AND. It must also end with a space, because
        ' ORDER BY is appended to it with no separator; candecimales and empCodigo are inserted as
        ' literal text too.
        sql = ""
        ' One result row per material line: each pedido header is inner-joined to its branch,
        ' comprobante type, currency, technician, work order (with that order's comprobante type),
        ' detail lines and products, so a pedido lacking any of these matches is left out.
        ' FECHAMOVIMIENTO comes back as dd/mm/yyyy text (style 103), so the ORDER BY sorts on
        ' PM.FECHAMOV itself. ULTIMACOTIZACION takes FACTORVENTA from the newest COTIZACION row
        ' for the company and the product's currency dated on or before the pedido date, or 0 when
        ' there is none.
        sql = "SELECT RTRIM(S.NUMSUCURSAL)AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, " & _
                "RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, CONVERT(VARCHAR(10),PM.FECHAMOV,103) AS FECHAMOVIMIENTO, RTRIM(PM.NUMOTPEDIDO) AS NUMERO, " & _
                "M.CODMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, PM.COTIZACION1 AS COTIZACION, P.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
                "TE.CODTECNICO, RTRIM(TE.NUMTECNICO) AS NUMTECNICO, RTRIM(TE.DESTECNICO) AS DESTECNICO, OT.NUMOT, RTRIM(TCOT.NUMTIPOCOMPRO) AS NUMTIPOCOMPROOT, " & _
                "PMD.CANTIDAD AS CANTIDAD, PMD.COSTOULTIMO AS COSTOULTIMO, ROUND(PMD.CANTIDAD * PMD.COSTOULTIMO, " & candecimales & ") AS TOTAL, ISNULL(PMD.COSTOPP,0) AS COSTOPPRECALCULADO, " & _
                "ISNULL((SELECT FACTORVENTA FROM COTIZACION WHERE FECHAMOVIMIENTO = (SELECT  MAX(FECHAMOVIMIENTO) AS MAXIMO FROM COTIZACION WHERE CODEMPRESA = " & empCodigo & " AND CODMONEDA = P.CODMONEDA AND FECHAMOVIMIENTO <= PM.FECHAMOV)AND CODEMPRESA = " & empCodigo & " AND CODMONEDA = P.CODMONEDA), 0) AS ULTIMACOTIZACION" & _
                " FROM OTPEDIDOCABECERA PM INNER JOIN SUCURSAL S ON PM.CODSUCURSAL = S.CODSUCURSAL INNER JOIN TIPOCOMPROBANTE T ON PM.CODCOMPROBANTE = T.CODCOMPROBANTE" & _
                " INNER JOIN MONEDA M ON PM.CODMONEDA = M.CODMONEDA INNER JOIN OTTECNICO TE ON PM.CODTECNICO = TE.CODTECNICO INNER JOIN OTCABECERA OT ON PM.CODOT = OT.CODOT" & _
                " INNER JOIN TIPOCOMPROBANTE TCOT ON OT.CODCOMPROBANTE = TCOT.CODCOMPROBANTE INNER JOIN OTPEDIDODETALLE PMD ON PM.CODOTPEDIDO = PMD.CODOTPEDIDO" & _
                " INNER JOIN PRODUCTOS P ON PMD.CODPRODUCTO = P.CODPRODUCTO WHERE PM.CODEMPRESA = " & empCodigo & " " & condiciones & "ORDER BY NUMSUCURSAL, NUMTECNICO, NUMCOMPROBANTE, PM.FECHAMOV, NUMERO"

        ' The outer Try covers loading the layout, opening the connection and running the query.
        ' An exception in any of those goes to the outer Catch, which only shows it, and the
        ' method still returns ds.
        Try

            ' direccion names the XML file read into ds. The code below needs it to define the
            ' Detalle and Cabecera tables with every CampoN and NumeroN column used, or the row
            ' assignments throw.
            ds.ReadXml(direccion)
            ' Abrir and the Cerrar call in the inner Finally bracket the use of the member
            ' connection sqlc, which cmd is bound to next.
            ser.Abrir(sqlc)

            cmd.Connection = sqlc
            cmd.CommandText = sql

            ' dr is read forward only, one row per loop pass, in the order set by the ORDER BY.
            dr = cmd.ExecuteReader

            ' The inner Try covers reading rows and writing the header. A SqlException raised here
            ' is shown, and its Finally closes sqlc through ser.Cerrar; other exception types pass
            ' on to the outer Catch after that Finally has run.
            Try

                While dr.Read
                    ' Each result row becomes one new Detalle row, created from that table's
                    ' layout and added once all its fields are set.
                    row = ds.Tables("Detalle").NewRow
                    row("Campo1") = dr("NUMSUCURSAL")
                    row("Campo2") = dr("FECHAMOVIMIENTO")
                    row("Campo3") = dr("NUMCOMPROBANTE")
                    row("Campo4") = dr("NUMERO")
                    row("Campo5") = dr("NUMTECNICO")
                    row("Campo6") = dr("MONEDA")
                    row("Campo7") = dr("CODIGO")
                    row("Campo8") = dr("DESCRIPCION")
                    row("Campo9") = dr("SUCURSAL")
                    row("Campo10") = dr("TIPOCOMPROBANTE")
                    row("Campo11") = dr("DESTECNICO")
                    ' Campo12 joins the work order's comprobante type and number into one text,
                    ' e.g. type A and order 15 give A - 15.
                    row("Campo12") = dr("NUMTIPOCOMPROOT") & " - " & dr("NUMOT")
                    ' Numero4 gets the pedido's own COTIZACION1 rate and Numero5 the quantity.
                    row("Numero4") = dr("COTIZACION")
                    row("Numero5") = dr("CANTIDAD")
                    ds.Tables("Detalle").Rows.Add(row)
                End While

                ' Exactly one Cabecera row is added after the loop, so the header exists even when
                ' the query returned no lines. It carries the title choice in Numero1, the company
                ' name, and the filter descriptions exactly as the caller passed them.
                row = ds.Tables("Cabecera").NewRow
                row("Numero1") = titulo
                row("Campo1") = empDescripcion
                row("Campo16") = sucursalDescripcionDesde
                row("Campo17") = sucursalDescripcionHasta
                row("Campo18") = comprobanteDescripcionDesde
                row("Campo19") = comprobanteDescripcionHasta
                row("Campo20") = numeroDesde
                row("Campo21") = numeroHasta
                row("Campo14") = fechaDesde
                row("Campo15") = fechaHasta
                ' moneda and cotizacion are stored as received; no amount in this method is
                ' converted with them.
                row("Campo28") = moneda
                row("Campo29") = cotizacion
                ds.Tables("Cabecera").Rows.Add(row)

            Catch ex As SqlException
                ' The message shows the full exception text. Execution then reaches the Finally,
                ' and ds is returned with the rows added before the failure.
                MsgBox(ex.ToString)
            Finally
                ser.Cerrar(sqlc)
            End Try

        Catch ex As Exception
            ' Non-SQL errors, and any error raised before the inner Try, end here; the user sees
            ' the text and the method does not rethrow.
            MsgBox(ex.ToString)
        Finally
        End Try
        ' The returned object is the member ds itself, so the next report call's Clear empties the
        ' DataSet this caller received.
        Return ds

    End Function

    ''' <summary>
    ''' Same flow as infControlCargaPedidoMateriales, reading OTDEVOLUCIONCABECERA returns instead
    ''' of pedidos. The same Detalle and Cabecera columns are filled, except that there is no
    ''' technician, so Campo5 and Campo11 are not set.
    ''' </summary>
    Public Function infControlCargaDevolucionMateriales(ByVal codMoneda As Long, ByVal moneda As String, ByVal cotizacion As String, ByVal candecimales As Integer, ByVal sucursalDesde As String, ByVal sucursalDescripcionDesde As String, ByVal sucursalHasta As String, ByVal sucursalDescripcionHasta As String, ByVal comprobanteDesde As String, ByVal comprobanteDescripcionDesde As String, ByVal comprobanteHasta As String, ByVal comprobanteDescripcionHasta As String, ByVal numeroDesde As String, ByVal numeroHasta As String, ByVal monedaDesde As String, ByVal monedaDescripciondesde As String, ByVal monedaHasta As String, ByVal monedaDescripcionHasta As String, ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet

        ds.Clear()
        sql = ""
        ' Each return is joined back to its originating pedido through DM.CODOTPEDIDO, so NUMOT
        ' and NUMTIPOCOMPROOT here are that pedido's number and comprobante type, not a work
        ' order's. With no technician join, the ORDER BY groups by branch, comprobante type, date
        ' and number only.
        sql = "SELECT RTRIM(S.NUMSUCURSAL)AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, " & _
                "RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, CONVERT(VARCHAR(10),DM.FECHAMOVIMIENTO,103) AS FECHAMOVIMIENTO, RTRIM(DM.NUMOTDEVOLUCION) AS NUMERO, " & _
                "M.CODMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, DM.COTIZACION1 AS COTIZACION, P.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
                "RTRIM(TCOT.NUMTIPOCOMPRO) AS NUMTIPOCOMPROOT, RTRIM(PC.NUMOTPEDIDO) AS NUMOT, " & _
                "DMD.CANTIDAD AS CANTIDAD, DMD.COSTOULTIMO AS COSTOULTIMO, ROUND(DMD.CANTIDAD * DMD.COSTOULTIMO, " & candecimales & ") AS TOTAL, ISNULL(DMD.COSTOPP,0) AS COSTOPPRECALCULADO, " & _
                "ISNULL((SELECT FACTORVENTA FROM COTIZACION WHERE FECHAMOVIMIENTO = (SELECT  MAX(FECHAMOVIMIENTO) AS MAXIMO FROM COTIZACION WHERE CODEMPRESA = " & empCodigo & " AND CODMONEDA = P.CODMONEDA AND FECHAMOVIMIENTO <= DM.FECHAMOVIMIENTO)AND CODEMPRESA = " & empCodigo & " AND CODMONEDA = P.CODMONEDA), 0) AS ULTIMACOTIZACION" & _
                " FROM OTDEVOLUCIONCABECERA DM INNER JOIN SUCURSAL S ON DM.CODSUCURSAL = S.CODSUCURSAL INNER JOIN TIPOCOMPROBANTE T ON DM.CODCOMPROBANTE = T.CODCOMPROBANTE" & _
                " INNER JOIN MONEDA M ON DM.CODMONEDA = M.CODMONEDA" & _
                " INNER JOIN OTDEVOLUCIONDETALLE DMD ON DM.CODOTDEVOLUCION = DMD.CODOTDEVOLUCION INNER JOIN PRODUCTOS P ON DMD.CODPRODUCTO = P.CODPRODUCTO" & _
                " INNER JOIN OTPEDIDOCABECERA PC ON DM.CODOTPEDIDO = PC.CODOTPEDIDO INNER JOIN TIPOCOMPROBANTE TCOT ON PC.CODCOMPROBANTE = TCOT.CODCOMPROBANTE WHERE DM.CODEMPRESA = " & empCodigo & " " & condiciones & "ORDER BY NUMSUCURSAL, NUMCOMPROBANTE, DM.FECHAMOVIMIENTO, NUMERO"

        Try

            ds.ReadXml(direccion)
            ser.Abrir(sqlc)

            cmd.Connection = sqlc
            cmd.CommandText = sql

            dr = cmd.ExecuteReader

            Try

                While dr.Read

                    row = ds.Tables("Detalle").NewRow
                    row("Campo1") = dr("NUMSUCURSAL")
                    row("Campo2") = dr("FECHAMOVIMIENTO")
                    row("Campo3") = dr("NUMCOMPROBANTE")
                    row("Campo4") = dr("NUMERO")
                    row("Campo6") = dr("MONEDA")
                    row("Campo7") = dr("CODIGO")
                    row("Campo8") = dr("DESCRIPCION")
                    row("Campo9") = dr("SUCURSAL")
                    row("Campo10") = dr("TIPOCOMPROBANTE")
                    ' Campo12 therefore shows the source pedido as type - number.
                    row("Campo12") = dr("NUMTIPOCOMPROOT") & " - " & dr("NUMOT")
                    row("Numero4") = dr("COTIZACION")
                    row("Numero5") = dr("CANTIDAD")
                    ds.Tables("Detalle").Rows.Add(row)

                End While

                row = ds.Tables("Cabecera").NewRow
                row("Numero1") = titulo
                row("Campo1") = empDescripcion
                row("Campo16") = sucursalDescripcionDesde
                row("Campo17") = sucursalDescripcionHasta
                row("Campo18") = comprobanteDescripcionDesde
                row("Campo19") = comprobanteDescripcionHasta
                row("Campo20") = numeroDesde
                row("Campo21") = numeroHasta
                row("Campo14") = fechaDesde
                row("Campo15") = fechaHasta
                row("Campo28") = moneda
                row("Campo29") = cotizacion
                ds.Tables("Cabecera").Rows.Add(row)

            Catch ex As SqlException
                MsgBox(ex.ToString)
            Finally
                ser.Cerrar(sqlc)
            End Try

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
        End Try
        Return ds

    End Function

#Region "INFORMES DE MOVIMIENTOS*********************************************************************************************************"

    ''' <summary>
    ''' Lists every pedido material line like the control report, but grouped by branch, then
    ''' product, then currency. It adds cost and rounded total per line and puts the caller's range
    ''' codes and descriptions in the header.
    ''' </summary>
    Public Function InfMovimientoPedidoMateriales(ByVal codMoneda As Long, ByVal moneda_informe As String, ByVal cotizacion As String, ByVal canDecimales As Integer, ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, ByVal producto_desde As String, ByVal producto_descripcion_desde As String, ByVal producto_hasta As String, ByVal producto_descripcion_hasta As String, ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet

        ds.Clear()
        sql = ""
        ' TOTAL is CANTIDAD times COSTOULTIMO rounded to canDecimales places, e.g. 3 units at
        ' 12.347 with canDecimales 2 give 37.041, stored as 37.04. Without the technician and work
        ' order joins, a pedido is kept whenever branch, comprobante type, currency and products
        ' match. condiciones follows the same rule as in the control reports.
        sql = "SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, CONVERT(VARCHAR(10),PM.FECHAMOV,103) AS FECHAMOVIMIENTO, " & _
              "RTRIM(TC.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(TC.DESCOMPROBANTE) AS TIPOCOMPROBANTE, RTRIM (PM.NUMOTPEDIDO) AS NUMERO, " & _
              "M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, PM.COTIZACION1 AS COTIZACION, " & _
              "RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, PMD.CANTIDAD AS CANTIDAD, PMD.COSTOULTIMO AS COSTOULTIMO, " & _
              "ROUND(PMD.CANTIDAD *PMD.COSTOULTIMO, " & canDecimales & ") AS TOTAL FROM OTPEDIDOCABECERA PM INNER JOIN SUCURSAL S ON PM.CODSUCURSAL = S.CODSUCURSAL " & _
              "INNER JOIN TIPOCOMPROBANTE TC ON PM.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
              "INNER JOIN MONEDA M ON PM.CODMONEDA = M.CODMONEDA " & _
              "INNER JOIN OTPEDIDODETALLE PMD ON PM.CODOTPEDIDO = PMD.CODOTPEDIDO " & _
              "INNER JOIN PRODUCTOS P ON PMD.CODPRODUCTO = P.CODPRODUCTO " & _
              "WHERE PM.CODEMPRESA = " & empCodigo & " " & condiciones & "ORDER BY NUMSUCURSAL, P.CODIGOBARRA, M.NUMMONEDA, NUMCOMPROBANTE, NUMERO "

        ' Here one Try covers everything, and its Finally closes sqlc whatever the outcome.
        Try

            ds.ReadXml(direccion)
            ser.Abrir(sqlc)

            cmd.Connection = sqlc
            cmd.CommandText = sql

            dr = cmd.ExecuteReader

            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("NUMSUCURSAL")
                row("Campo15") = dr("SUCURSAL")
                ' Campo14 and Campo16 are set to empty text rather than left null.
                row("Campo14") = ""
                row("Campo16") = ""
                row("Campo2") = dr("FECHAMOVIMIENTO")
                row("Campo3") = dr("NUMCOMPROBANTE")
                row("Campo4") = dr("NUMERO")
                row("Campo6") = dr("MONEDA")
                ' Campo9 holds the currency number here, while the branch description moves to
                ' Campo15; the same column names carry different data in each report.
                row("Campo9") = dr("NUMMONEDA")
                row("Numero4") = dr("COTIZACION")
                row("Campo7") = dr("CODIGO")
                row("Campo8") = dr("DESCRIPCION")
                row("Numero5") = dr("CANTIDAD")
                row("Numero6") = dr("COSTOULTIMO")
                row("Numero7") = dr("TOTAL")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' Range codes go to Campo2 through Campo5 and their descriptions to Campo16 through
            ' Campo19; Campo10 through Campo13 are blanked.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = sucursal_desde
            row("Campo16") = suc_descripcion_desde
            row("Campo3") = sucursal_hasta
            row("Campo10") = ""
            row("Campo11") = ""
            row("Campo12") = ""
            row("Campo17") = suc_descripcion_hasta
            ' campo13 resolves to the Campo13 column, since DataColumnCollection name lookup falls
            ' back to a case-insensitive match.
            row("campo13") = ""
            row("Campo4") = producto_desde
            row("Campo18") = producto_descripcion_desde
            row("Campo5") = producto_hasta
            row("Campo19") = producto_descripcion_hasta
            row("Campo14") = fecha_desde
            row("Campo15") = fecha_hasta
            row("Campo28") = moneda_informe
            row("Campo29") = cotizacion
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds

    End Function

    ''' <summary>
    ''' Same as InfMovimientoPedidoMateriales but over OTDEVOLUCIONCABECERA and OTDEVOLUCIONDETALLE,
    ''' filling identical Detalle and Cabecera columns.
    ''' </summary>
    Public Function InfMovimientoDevolucionMateriales(ByVal codMoneda As Long, ByVal moneda_informe As String, ByVal cotizacion As String, ByVal canDecimales As Integer, ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, ByVal producto_desde As String, ByVal producto_descripcion_desde As String, ByVal producto_hasta As String, ByVal producto_descripcion_hasta As String, ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet

        ds.Clear()
        sql = ""
        sql = "SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, CONVERT(VARCHAR(10),DM.FECHAMOVIMIENTO,103) AS FECHAMOVIMIENTO, " & _
              "RTRIM(TC.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(TC.DESCOMPROBANTE) AS TIPOCOMPROBANTE, RTRIM (DM.NUMOTDEVOLUCION) AS NUMERO, " & _
              "M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, DM.COTIZACION1 AS COTIZACION, " & _
              "RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, DMD.CANTIDAD AS CANTIDAD, DMD.COSTOULTIMO AS COSTOULTIMO, " & _
              "ROUND(DMD.CANTIDAD *DMD.COSTOULTIMO, " & canDecimales & ") AS TOTAL FROM OTDEVOLUCIONCABECERA DM INNER JOIN SUCURSAL S ON DM.CODSUCURSAL = S.CODSUCURSAL " & _
              "INNER JOIN TIPOCOMPROBANTE TC ON DM.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
              "INNER JOIN MONEDA M ON DM.CODMONEDA = M.CODMONEDA " & _
              "INNER JOIN OTDEVOLUCIONDETALLE DMD ON DM.CODOTDEVOLUCION = DMD.CODOTDEVOLUCION " & _
              "INNER JOIN PRODUCTOS P ON DMD.CODPRODUCTO = P.CODPRODUCTO " & _
              "WHERE DM.CODEMPRESA = " & empCodigo & " " & condiciones & "ORDER BY NUMSUCURSAL, P.CODIGOBARRA, M.NUMMONEDA, NUMCOMPROBANTE, NUMERO "

        Try

            ds.ReadXml(direccion)
            ser.Abrir(sqlc)

            cmd.Connection = sqlc
            cmd.CommandText = sql

            dr = cmd.ExecuteReader

            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("NUMSUCURSAL")
                row("Campo15") = dr("SUCURSAL")
                row("Campo14") = ""
                row("Campo16") = ""
                row("Campo2") = dr("FECHAMOVIMIENTO")
                row("Campo3") = dr("NUMCOMPROBANTE")
                row("Campo4") = dr("NUMERO")
                row("Campo6") = dr("MONEDA")
                row("Campo9") = dr("NUMMONEDA")
                row("Numero4") = dr("COTIZACION")
                row("Campo7") = dr("CODIGO")
                row("Campo8") = dr("DESCRIPCION")
                row("Numero5") = dr("CANTIDAD")
                row("Numero6") = dr("COSTOULTIMO")
                row("Numero7") = dr("TOTAL")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = sucursal_desde
            row("Campo16") = suc_descripcion_desde
            row("Campo3") = sucursal_hasta
            row("Campo10") = ""
            row("Campo11") = ""
            row("Campo12") = ""
            row("Campo17") = suc_descripcion_hasta
            row("campo13") = ""
            row("Campo4") = producto_desde
            row("Campo18") = producto_descripcion_desde
            row("Campo5") = producto_hasta
            row("Campo19") = producto_descripcion_hasta
            row("Campo14") = fecha_desde
            row("Campo15") = fecha_hasta
            row("Campo28") = moneda_informe
            row("Campo29") = cotizacion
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
