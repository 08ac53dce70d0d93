Imports System
Imports System.Data
Imports System.Net.Mail
Imports System.Windows.Forms

Imports System.XML
Imports System.Data.SqlClient

Imports Funcion.Funcion


''' <summary>
''' Builds export tables of stores, sellers (as regions and users), visits, orders with their
''' invoices and lines, stock, routes and quotas from the sales database, and each public function
''' returns one DataTable. Every function follows the same sequence: it replaces dtDescripcion with
''' a fresh table, passes sqlc to ser.Abrir, assembles a SQL string filtered by codempresa plus an
''' optional caller-supplied fragment, points the shared cmd at it, fills the table through a new
''' SqlDataAdapter, and hands sqlc to ser.Cerrar in Finally. Because sqlc, cmd, sql, da and
''' dtDescripcion are instance fields reused by every call, one instance must not run two of these
''' functions at once. Failures during the query step are shown in a message box rather than thrown,
''' so callers can receive an empty table.
''' </summary>
Public Class SentImports
    Private funcion As New Funcion.Funcion
    Private ser As New BD.ABD

    ''' <summary>
    ''' One connection and one command object serve every function. Each call overwrites
    ''' cmd.Connection and CommandText, and most calls also set CommandTimeout, so any setting a
    ''' function does not assign keeps the value left by the previous call.
    ''' </summary>
    Private sqlc As New SqlConnection
    Private cmd As New SqlCommand
    Private myTrans As SqlTransaction

    Private sql As String

    ''' <summary>
    ''' Each function reassigns this field to a new table before filling it, so a table returned
    ''' earlier is never refilled or cleared by later calls.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")

    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter

    ''' <summary>
    ''' Returns one row per client of the company, ordered by client number, with text columns cut
    ''' to 50 characters, trimmed, and NULLs replaced by empty strings. condiciones is appended
    ''' right after the company test and before ORDER BY, so it must begin with a connector such as
    ''' AND. The empty default leaves the query filtered by company alone.
    ''' </summary>
    Public Function CARGAR_ImportStore(ByVal codempresa As Int64, Optional ByVal condiciones As String = "") As DataTable
        dtDescripcion = New DataTable("DESCRIPCION")
        ser.Abrir(sqlc)
        sql = ""

        ' The inner joins to TIPOCLIENTE, ZONA, CIUDAD and VENDEDOR drop any client that lacks a
        ' type, a zone with a matching city, or an assigned seller. DSNAME and DSCORPORATENAME
        ' both come from APELLIDO, and CDREGION carries the seller number. The brand and address
        ' columns that follow NMADDRESS are fixed literals, not data.
        sql = " SELECT ISNULL(LTRIM(RTRIM(SUBSTRING(C.NUMCLIENTE,1,50))),'') AS cdStore, " & _
              " ISNULL(C.CLIENTEACTIVO,'') AS CDSTATUS, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(C.APELLIDO,1,50))),'') AS DSNAME, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(C.APELLIDO,1,50))),'') AS DSCORPORATENAME, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(TC.CODSUBCANAL,1,50))),'')" & "AS CDCLASS1, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(TC.NUMTIPOCLIENTE,0,50))),'')" & "AS CDCLASS2, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(CIU.NUMCIUDAD,1,50))),'') AS CDCITY, " & _
              " ISNULL(LTRIM(RTRIM(V.NUMVENDEDOR)),0) AS CDREGION, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(C.DIRECCION,1,50))),'') AS NMADDRESS, " & _
              " 'LATAM' AS cdStoreBrand, '0' AS nrAddress, '' AS dsAddressComplement, '' AS nrZipCode, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(C.BARRIO,1,50))),'') AS nmNeighborhood " & _
              " FROM CLIENTES C" & _
              " INNER JOIN TIPOCLIENTE TC ON TC.CODTIPOCLIENTE = C.CODTIPOCLIENTE" & _
              " JOIN ZONA Z ON Z.CODZONA = C.CODZONA" & _
              " JOIN CIUDAD CIU ON Z.CODCIUDAD = CIU.CODCIUDAD" & _
              " JOIN VENDEDOR V ON C.CODVENDEDOR = V.CODVENDEDOR " & _
              " WHERE C.CODEMPRESA = " & codempresa & " " & condiciones & _
              "  ORDER BY C.NUMCLIENTE "

        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' CommandTimeout is measured in seconds, so 300000 allows roughly 83 hours before the
            ' command gives up.
            cmd.CommandTimeout = 300000
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

    ''' <summary>
    ''' Returns every seller of the company, with no filter on status, as a row that serves both as
    ''' a region and as a user. It takes no condiciones, so the result depends only on codempresa.
    ''' </summary>
    Public Function CARGAR_ImportRegionUser(ByVal codempresa As Int64) As DataTable
        dtDescripcion = New DataTable("DESCRIPCION")
        ser.Abrir(sqlc)
        sql = ""

        ' NUMERO and CDREGION hold the same value: the first five characters of the seller number.
        ' CDUSER holds the full trimmed number. For a seven-character seller number, CDREGION
        ' keeps five characters and CDUSER keeps all seven. CDREGIONSTATUS and CDSTATUS both come
        ' from ESTADO.
        sql = " SELECT ISNULL(LTRIM(RTRIM(SUBSTRING(V.NUMVENDEDOR,1,5))),'')AS NUMERO, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(V.NUMVENDEDOR,1,5))),'') AS CDREGION, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(V.DESVENDEDOR,1,30))),'') AS DSREGION, " & _
              " ISNULL(v.ESTADO,'') AS CDREGIONSTATUS, " & _
              " ISNULL(V.ESTADO,'') AS CDSTATUS, " & _
              " ISNULL(LTRIM(RTRIM(V.NUMVENDEDOR)),0) AS CDUSER, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(V.DESVENDEDOR,0,50))),'') AS NMFIRSTNAME, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(V.APELLIDO,0,50))),'') AS NMLASTNAME, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(V.TELEFONO,0,20))),'') AS NROPHONE1, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(V.TELEFONO2,0,20))),'') AS NROPHONE2, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(V.EMAIL,0,50))),'') AS EMAIL " & _
              " FROM VENDEDOR V " & _
              " WHERE V.CODEMPRESA = " & codempresa & _
              "  ORDER BY V.NUMVENDEDOR "

        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.CommandTimeout = 300000
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

    ''' <summary>
    ''' Uses the same row layout as CARGAR_ImportVisit but with no date range, so each active
    ''' client's row reflects its latest sale by the company's sellers over all time. condiciones
    ''' goes before GROUP BY and must start with a connector such as AND.
    ''' </summary>
    Public Function CARGAR_ImportVisit_ANTES(ByVal codempresa As Int64, Optional ByVal condiciones As String = "") As DataTable
        dtDescripcion = New DataTable("DESCRIPCION")
        ser.Abrir(sqlc)
        sql = ""

        ' Grouping by client number yields one row per client. Each column is a separate MAX, so
        ' CDREGION and CDUSER come from the highest seller number among the client's sales, not
        ' necessarily from the seller of the latest one. CDVISITINSTANCE joins the year, month and
        ' day digits with no separator and no zero padding, so month 3 and day 7 append "37" to
        ' the year. DTSTART writes the same parts separated by dashes.
        sql = " SELECT " & _
              "  (LTRIM(Rtrim(STR(YEAR(MAX(VEN.FECHAVENTA))))))+''+(LTRIM(Rtrim(STR(MONTH(MAX(VEN.FECHAVENTA))))))+''+(LTRIM(Rtrim(STR(DAY(MAX(VEN.FECHAVENTA))))))AS CDVISITINSTANCE, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(MAX(V.NUMVENDEDOR),1,5))),'') AS CDREGION, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(MAX(C.NUMCLIENTE),1,45))),'')AS CDSTORE, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(MAX(V.NUMVENDEDOR),1,45))),'') AS CDUSER, " & _
              " LTRIM(Rtrim(STR(YEAR(MAX(VEN.FECHAVENTA)))))+'-'+LTRIM(Rtrim(STR(MONTH(MAX(VEN.FECHAVENTA)))))+'-'+LTRIM(Rtrim(STR(DAY(MAX(VEN.FECHAVENTA))))) AS DTSTART " & _
              " FROM VENDEDOR V INNER JOIN VENTAS VEN " & _
              " ON VEN.CODVENDEDOR = V.CODVENDEDOR " & _
              " INNER JOIN CLIENTES C ON VEN.CODCLIENTE = C.CODCLIENTE " & _
              " WHERE C.CLIENTEACTIVO = 1 " & _
              " AND V.CODEMPRESA = " & codempresa & " " & condiciones & _
              "  GROUP BY C.NUMCLIENTE " & _
              " ORDER BY C.NUMCLIENTE "

        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.CommandTimeout = 300000
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

    ''' <summary>
    ''' Returns one row per active client that has sales by the company's sellers between fecha1 and
    ''' fecha2 inclusive, describing the latest such sale. The dates are sent as parameters, while
    ''' codempresa and condiciones are concatenated into the query text.
    ''' </summary>
    Public Function CARGAR_ImportVisit(ByVal codempresa As Int64, ByVal fecha1 As String, ByVal fecha2 As String, Optional ByVal condiciones As String = "") As DataTable
        dtDescripcion = New DataTable("DESCRIPCION")
        ser.Abrir(sqlc)
        sql = ""

        ' The columns and grouping match CARGAR_ImportVisit_ANTES. The FECHAVENTA range limits
        ' both which clients appear and which sale dates feed the MAX values.
        sql = " SELECT " & _
              "  (LTRIM(Rtrim(STR(YEAR(MAX(VEN.FECHAVENTA))))))+''+(LTRIM(Rtrim(STR(MONTH(MAX(VEN.FECHAVENTA))))))+''+(LTRIM(Rtrim(STR(DAY(MAX(VEN.FECHAVENTA))))))AS CDVISITINSTANCE, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(MAX(V.NUMVENDEDOR),1,5))),'') AS CDREGION, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(MAX(C.NUMCLIENTE),1,45))),'')AS CDSTORE, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(MAX(V.NUMVENDEDOR),1,45))),'') AS CDUSER, " & _
              " LTRIM(Rtrim(STR(YEAR(MAX(VEN.FECHAVENTA)))))+'-'+LTRIM(Rtrim(STR(MONTH(MAX(VEN.FECHAVENTA)))))+'-'+LTRIM(Rtrim(STR(DAY(MAX(VEN.FECHAVENTA))))) AS DTSTART " & _
              " FROM VENDEDOR V INNER JOIN VENTAS VEN " & _
              " ON VEN.CODVENDEDOR = V.CODVENDEDOR " & _
              " INNER JOIN CLIENTES C ON VEN.CODCLIENTE = C.CODCLIENTE " & _
              " WHERE C.CLIENTEACTIVO = 1 " & _
              " AND VEN.FECHAVENTA >= @fecha1 AND VEN.FECHAVENTA <= @fecha2 " & _
              " AND V.CODEMPRESA = " & codempresa & " " & condiciones & _
              "  GROUP BY C.NUMCLIENTE " & _
              " ORDER BY C.NUMCLIENTE "

        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' Parameters are cleared first because the shared cmd may still hold @fecha1 and
            ' @fecha2 from an earlier call. Adding them again without clearing would leave two
            ' parameters of each name on the command.
            cmd.Parameters.Clear()
            ' A null date is sent as an empty string. The values go in as text, so SQL Server
            ' converts them for the comparison with FECHAVENTA using the session's date format.
            cmd.Parameters.AddWithValue("@fecha1", If(fecha1, ""))
            cmd.Parameters.AddWithValue("@fecha2", If(fecha2, ""))
            cmd.CommandTimeout = 300000
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

    ''' <summary>
    ''' Returns one row per sales budget that became a sale, pairing order fields from
    ''' PRESUPUESTOVENTAS with invoice fields from the linked VENTAS row. condiciones is required
    ''' and is inserted after the CODVENTAS test and before the product filters, so it must begin
    ''' with AND or be empty.
    ''' </summary>
    Public Function CARGAR_ImportOrderInvoice(ByVal codempresa As Int64, ByVal condiciones As String) As DataTable
        dtDescripcion = New DataTable("DESCRIPCION")
        ser.Abrir(sqlc)
        sql = ""

        ' The joins to the budget detail and the sale detail multiply rows per budget, so every
        ' column is wrapped in MAX under GROUP BY PR.NUMPRESUPUESTO. MAX over the repeated header
        ' values returns them unchanged. VITOTALORDER and VITOTALINVOICE are taxed plus exempt
        ' minus discount, formatted by STR as 20-character right-aligned whole numbers; for
        ' example, 1500 + 200 - 100 gives 1600. The subquery keeps only budgets whose sale
        ' includes a product with CODIGOORIGINAL strictly between 9999 and 100000000, which for
        ' whole numbers means 10000 through 99999999.
        sql = " SELECT ISNULL(max(PR.NUMPRESUPUESTO),0)AS CDORDER, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(MAX(V.NUMVENDEDOR),1,23))),'') AS CDCREATIONUSER,  " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(MAX(C.NUMCLIENTE),1,45))),'') AS CDSTORE,  " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(MAX(V.NUMVENDEDOR),1,5))),'') AS CDREGION,  " & _
              " LTRIM(Rtrim(STR(YEAR(MAX(PR.FECHAPRESUPUESTO)))))+'-'+LTRIM(Rtrim(STR(MONTH(MAX(PR.FECHAPRESUPUESTO)))))+'-'+LTRIM(Rtrim(STR(DAY(MAX(PR.FECHAPRESUPUESTO))))) AS DTORDER,  " & _
              " STR(ISNULL(MAX(PR.TOTALDESCUENTO),0), 20,0) AS VIDISCUONTTOTAL,  " & _
              " STR(ISNULL(MAX((PR.TOTALGRAVADA) + (PR.TOTALEXENTA) - (PR.TOTALDESCUENTO)),0), 20,0)AS VITOTALORDER,  " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(MAX(R.NUMRUTA),1,50))),'') AS CDROUTE,  " & _
              " ISNULL(MAX(VEN.NUMVENTA),0) AS CDINVOICE,  " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(MAX(P.DESPRODUCTO),0,50))),'') AS DSDISPLAYTEXT, " & _
              " LTRIM(Rtrim(STR(YEAR(MAX(VEN.FECHAVENTA)))))+'-'+LTRIM(Rtrim(STR(MONTH(MAX(VEN.FECHAVENTA)))))+'-'+LTRIM(Rtrim(STR(DAY(MAX(VEN.FECHAVENTA))))) AS DTINVOICE,  " & _
              " STR(ISNULL(MAX((VEN.TOTALGRAVADA) + (VEN.TOTALEXENTA)- (VEN.TOTALDESCUENTO)),0), 20,0) AS VITOTALINVOICE,  " & _
              " MAX(PR.codPresupuesto) AS PRESUPUESTO, MAX(PR.CODVENTAS) AS CODIGOVENTA  " & _
              " FROM PRESUPUESTOVENTAS PR  " & _
              " INNER JOIN PRESUPUESTOVENTASDETALLE PRD ON PR.CODPRESUPUESTO = PRD.CODPRESUPUESTO  " & _
              " INNER JOIN PRODUCTOS P ON PRD.CODPRODUCTO = P.CODPRODUCTO  " & _
              " INNER JOIN VENTAS VEN ON PR.CODVENTAS = VEN.CODVENTA  " & _
              " INNER JOIN VENTASDETALLE VD ON PR.CODVENTAS = VD.CODVENTA  " & _
              " INNER JOIN VENDEDOR V ON PR.CODVENDEDOR = V.CODVENDEDOR  " & _
              " INNER JOIN CLIENTES C ON PR.CODCLIENTE = C.CODCLIENTE  " & _
              " INNER JOIN RUTAS R ON VEN.CODRUTA = R.CODRUTA  " & _
              " WHERE PR.CODEMPRESA = " & codempresa & " AND PR.CODVENTAS IS NOT NULL  " & _
              condiciones & " " & _
              " AND P.CODIGOORIGINAL IS NOT NULL AND ISNULL((SELECT COUNT(VDT.CODPRODUCTO) FROM VENTASDETALLE VDT INNER JOIN PRODUCTOS PR ON VDT.CODPRODUCTO = PR.CODPRODUCTO  WHERE VDT.CODVENTA = VEN.CODVENTA AND PR.CODIGOORIGINAL> 9999 AND PR.CODIGOORIGINAL< 100000000) ,0) > 0 " & _
              " GROUP BY PR.NUMPRESUPUESTO " & _
              " ORDER BY PR.NUMPRESUPUESTO "

        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.CommandTimeout = 300000
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

    ''' <summary>
    ''' Builds the same stock columns as CARGAR_ImportStock for every active product of the company
    ''' with a non-null CODIGOORIGINAL. It omits the numeric code range that CARGAR_ImportStock
    ''' applies.
    ''' </summary>
    Public Function CARGAR_ImportStock_antes(ByVal codempresa As Int64, ByVal fecha1 As String, ByVal fecha2 As String, ByVal condiciones As String) As DataTable
        dtDescripcion = New DataTable("DESCRIPCION")
        ser.Abrir(sqlc)

        ' Moves the start of the range to the first day of fecha1's month. A value shaped
        ' dd/MM/yyyy keeps characters 3 through 9, "MM/yyyy", and gets "01/" in front. The input
        ' must be non-null and at least ten characters long; otherwise Substring throws here,
        ' before the Try, and the exception reaches the caller.
        fecha1 = "01/" + fecha1.Substring(3, 7)

        sql = ""

        ' The subqueries match those in CARGAR_ImportStock. The WHERE clause here ends at the
        ' non-null code test.
        sql = " SELECT ISNULL(LTRIM(RTRIM(SUBSTRING(MAX(P.CODIGOORIGINAL),1,20))),'')AS CDPRODUCT, " & _
              " ISNULL(CAST(MAX(P.CODIGOORIGINAL) AS NUMERIC),0) AS CODIGO, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(MAX(SU.NUMSUCURSAL),1,50))),'') AS CDWAREHOUSE, " & _
              " ISNULL(CAST((SELECT ROUND(MAX(CD.COSTOUNITARIO),2) FROM COMPRAS C INNER JOIN  " & _
              " COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " & _
              " WHERE CD.CODPRODUCTO = mAX(P.CODPRODUCTO) AND " & _
              " C.FECHACOMPRA = (SELECT MAX(C.FECHACOMPRA)FROM COMPRAS C INNER JOIN  " & _
              " COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " & _
              " WHERE CD.CODPRODUCTO = mAX(P.CODPRODUCTO))) AS NUMERIC),0) AS VLMONTHAMOUNT,     " & _
              " STR(ISNULL(CAST((MAX(PS.CANTIDAD)) - ISNULL((SELECT SUM(CD.CANTIDADCOMPRA)FROM COMPRAS C INNER JOIN  " & _
              " COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " & _
              " WHERE CD.CODPRODUCTO = MAX(P.CODPRODUCTO) AND " & _
              " C.FECHACOMPRA >= @fecha1 AND C.FECHACOMPRA <= @fecha2) ,0) " & _
              " - ISNULL((SELECT SUM(CD.CANTIDADDEVUELTA)FROM DEVOLUCION C INNER JOIN  " & _
              " DEVOLUCIONDETALLE CD ON C.CODDEVOLUCION = CD.CODDEVOLUCION " & _
              " WHERE CD.CODPRODUCTO = MAX(P.CODPRODUCTO) AND " & _
              " C.FECHADEVOLUCION >= @fecha1 AND C.FECHADEVOLUCION <= @fecha2) ,0) " & _
              " - ISNULL((SELECT SUM(CD.CANTIDADAJUSTE)FROM AJUSTE C INNER JOIN  " & _
              " AJUSTEDETALLE CD ON C.CODAJUSTE = CD.CODAJUSTE " & _
              " WHERE CD.CODPRODUCTO = MAX(P.CODPRODUCTO) AND C.TIPOAJUSTE = 1 AND " & _
              " C.FECHAAJUSTE >= @fecha1 AND C.FECHAAJUSTE <= @fecha2) ,0) " & _
              " + ISNULL((SELECT SUM(CD.CANTIDADAJUSTE)FROM AJUSTE C INNER JOIN  " & _
              " AJUSTEDETALLE CD ON C.CODAJUSTE = CD.CODAJUSTE " & _
              " WHERE CD.CODPRODUCTO = MAX(P.CODPRODUCTO) AND C.TIPOAJUSTE = 0 AND " & _
              " C.FECHAAJUSTE >= @fecha1 AND C.FECHAAJUSTE <= @fecha2) ,0) " & _
              " + ISNULL((SELECT ROUND(ISNULL(SUM(VD.CANTIDADVENTA),0),2) FROM VENTAS V INNER JOIN  " & _
              " VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " & _
              " WHERE v.estado = 0 and VD.CODPRODUCTO = MAX(P.CODPRODUCTO) and " & _
              " V.FECHAVENTA >= @fecha1 AND V.FECHAVENTA <= @fecha2),0) AS NUMERIC),0),20,0)  " & _
              " AS SADLOINICIAL,    " & _
              " STR(ISNULL(CAST(LTRIM(RTRIM(SUM(PS.CANTIDAD))) AS NUMERIC),0),20,2) AS VLMONTHQUANTITY, " & _
              " STR(STR(ISNULL((SELECT SUM(CD.CANTIDADCOMPRA)FROM COMPRAS C INNER JOIN  " & _
              " COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " & _
              " WHERE CD.CODPRODUCTO = MAX(P.CODPRODUCTO) AND " & _
              " C.FECHACOMPRA >= @fecha1 AND C.FECHACOMPRA <= @fecha2),0),20,0) " & _
              " +ISNULL((SELECT SUM(CD.CANTIDADDEVUELTA)FROM DEVOLUCION C INNER JOIN  " & _
              " DEVOLUCIONDETALLE CD ON C.CODDEVOLUCION = CD.CODDEVOLUCION " & _
              " WHERE CD.CODPRODUCTO = MAX(P.CODPRODUCTO) AND " & _
              " C.FECHADEVOLUCION >= @fecha1 AND C.FECHADEVOLUCION <= @fecha2) ,0) " & _
              " +ISNULL((SELECT SUM(CD.CANTIDADAJUSTE)FROM AJUSTE C INNER JOIN  " & _
              " AJUSTEDETALLE CD ON C.CODAJUSTE = CD.CODAJUSTE " & _
              " WHERE CD.CODPRODUCTO = MAX(P.CODPRODUCTO) AND C.TIPOAJUSTE = 1 AND " & _
              " C.FECHAAJUSTE >= @fecha1 AND C.FECHAAJUSTE <= @fecha2) ,0),20,0) " & _
              " AS VLRECEIVEDQUANTITY,     " & _
              " STR(STR(ISNULL((SELECT SUM(VD.CANTIDADVENTA) FROM VENTAS V INNER JOIN  " & _
              " VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " & _
              " WHERE v.estado = 0 and VD.CODPRODUCTO = MAX(P.CODPRODUCTO) and " & _
              " V.FECHAVENTA >= @fecha1 AND V.FECHAVENTA <= @fecha2),0),20,0)" & _
              " + ISNULL((SELECT SUM(CD.CANTIDADAJUSTE)FROM AJUSTE C INNER JOIN  " & _
              " AJUSTEDETALLE CD ON C.CODAJUSTE = CD.CODAJUSTE " & _
              " WHERE CD.CODPRODUCTO = MAX(P.CODPRODUCTO) AND C.TIPOAJUSTE = 0 AND " & _
              " C.FECHAAJUSTE >= @fecha1 AND C.FECHAAJUSTE <= @fecha2) ,0),20,0)" & _
              "  AS VLDISPATCHEDQUANTITY,    " & _
              " LTRIM(Rtrim(STR(YEAR(MAX(PS.FECGRA)))))+'-'+LTRIM(RTRIM(STR(MONTH(MAX(PS.FECGRA)))))+'-'+LTRIM(Rtrim(STR(DAY(MAX(PS.FECGRA))))) AS DTSTOCK " & _
              " FROM PRODUCTOS P INNER JOIN PRODUCTOSUCURSAL PS " & _
              " ON P.CODPRODUCTO = PS.CODPRODUCTO " & _
              " INNER JOIN SUCURSAL SU ON PS.CODSUCURSAL = SU.CODSUCURSAL " & _
              " WHERE P.PRODUCTOACTIVO = 1 AND P.CODEMPRESA = " & codempresa & " " & _
              " AND P.CODIGOORIGINAL IS NOT NULL GROUP BY P.CODIGOORIGINAL " & _
              " ORDER BY P.CODIGOORIGINAL "

        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@fecha1", If(fecha1, ""))
            cmd.Parameters.AddWithValue("@fecha2", If(fecha2, ""))
            cmd.CommandTimeout = 300000
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function


    ''' <summary>
    ''' Returns one row per product code for the company's active products. Each row combines branch
    ''' stock from PRODUCTOSUCURSAL with purchase, return, adjustment and sale movements between the
    ''' first day of fecha1's month and fecha2. condiciones is placed after the code range and
    ''' before GROUP BY, so it must begin with AND or be empty.
    ''' </summary>
    Public Function CARGAR_ImportStock(ByVal codempresa As Int64, ByVal fecha1 As String, ByVal fecha2 As String, ByVal condiciones As String) As DataTable
        dtDescripcion = New DataTable("DESCRIPCION")
        ser.Abrir(sqlc)

        ' Applies the same month-start rewrite as CARGAR_ImportStock_antes. The input needs at
        ' least ten characters, and a failure here reaches the caller because it happens before
        ' the Try.
        fecha1 = "01/" + fecha1.Substring(3, 7)

        sql = ""

        ' Rows are grouped by CODIGOORIGINAL, and every correlated subquery matches on
        ' MAX(P.CODPRODUCTO), so when several products share a code only the highest product id's
        ' movements count. SADLOINICIAL rebuilds the opening balance: the largest branch quantity
        ' minus purchases, returns and type 1 adjustments, plus type 0 adjustments and sales with
        ' estado 0. VLRECEIVEDQUANTITY adds purchases, returns and type 1 adjustments, and
        ' VLDISPATCHEDQUANTITY adds those sales and type 0 adjustments. For example, stock 100,
        ' purchases 30, returns 5, adjustments 2 and 4, and sales 20 give an opening of 87,
        ' received 37 and dispatched 24, and 87 + 37 - 24 = 100.
        sql = " SELECT ISNULL(LTRIM(RTRIM(SUBSTRING(MAX(P.CODIGOORIGINAL),1,20))),'')AS CDPRODUCT, " & _
              " ISNULL(CAST(MAX(P.CODIGOORIGINAL) AS NUMERIC),0) AS CODIGO, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(MAX(SU.NUMSUCURSAL),1,50))),'') AS CDWAREHOUSE, " & _
              " ISNULL(CAST((SELECT ROUND(MAX(CD.COSTOUNITARIO),2) FROM COMPRAS C INNER JOIN  " & _
              " COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " & _
              " WHERE CD.CODPRODUCTO = mAX(P.CODPRODUCTO) AND " & _
              " C.FECHACOMPRA = (SELECT MAX(C.FECHACOMPRA)FROM COMPRAS C INNER JOIN  " & _
              " COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " & _
              " WHERE CD.CODPRODUCTO = mAX(P.CODPRODUCTO))) AS NUMERIC),0) AS VLMONTHAMOUNT,     " & _
              " STR(ISNULL(CAST((MAX(PS.CANTIDAD)) - ISNULL((SELECT SUM(CD.CANTIDADCOMPRA)FROM COMPRAS C INNER JOIN  " & _
              " COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " & _
              " WHERE CD.CODPRODUCTO = MAX(P.CODPRODUCTO) AND " & _
              " C.FECHACOMPRA >= @fecha1 AND C.FECHACOMPRA <= @fecha2) ,0) " & _
              " - ISNULL((SELECT SUM(CD.CANTIDADDEVUELTA)FROM DEVOLUCION C INNER JOIN  " & _
              " DEVOLUCIONDETALLE CD ON C.CODDEVOLUCION = CD.CODDEVOLUCION " & _
              " WHERE CD.CODPRODUCTO = MAX(P.CODPRODUCTO) AND " & _
              " C.FECHADEVOLUCION >= @fecha1 AND C.FECHADEVOLUCION <= @fecha2) ,0) " & _
              " - ISNULL((SELECT SUM(CD.CANTIDADAJUSTE)FROM AJUSTE C INNER JOIN  " & _
              " AJUSTEDETALLE CD ON C.CODAJUSTE = CD.CODAJUSTE " & _
              " WHERE CD.CODPRODUCTO = MAX(P.CODPRODUCTO) AND C.TIPOAJUSTE = 1 AND " & _
              " C.FECHAAJUSTE >= @fecha1 AND C.FECHAAJUSTE <= @fecha2) ,0) " & _
              " + ISNULL((SELECT SUM(CD.CANTIDADAJUSTE)FROM AJUSTE C INNER JOIN  " & _
              " AJUSTEDETALLE CD ON C.CODAJUSTE = CD.CODAJUSTE " & _
              " WHERE CD.CODPRODUCTO = MAX(P.CODPRODUCTO) AND C.TIPOAJUSTE = 0 AND " & _
              " C.FECHAAJUSTE >= @fecha1 AND C.FECHAAJUSTE <= @fecha2) ,0) " & _
              " + ISNULL((SELECT ROUND(ISNULL(SUM(VD.CANTIDADVENTA),0),2) FROM VENTAS V INNER JOIN  " & _
              " VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " & _
              " WHERE v.estado = 0 and VD.CODPRODUCTO = MAX(P.CODPRODUCTO) and " & _
              " V.FECHAVENTA >= @fecha1 AND V.FECHAVENTA <= @fecha2),0) AS NUMERIC),0),20,0)  " & _
              " AS SADLOINICIAL,    " & _
              " STR(ISNULL(CAST(LTRIM(RTRIM(SUM(PS.CANTIDAD))) AS NUMERIC),0),20,2) AS VLMONTHQUANTITY, " & _
              " STR(STR(ISNULL((SELECT SUM(CD.CANTIDADCOMPRA)FROM COMPRAS C INNER JOIN  " & _
              " COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " & _
              " WHERE CD.CODPRODUCTO = MAX(P.CODPRODUCTO) AND " & _
              " C.FECHACOMPRA >= @fecha1 AND C.FECHACOMPRA <= @fecha2),0),20,0) " & _
              " +ISNULL((SELECT SUM(CD.CANTIDADDEVUELTA)FROM DEVOLUCION C INNER JOIN  " & _
              " DEVOLUCIONDETALLE CD ON C.CODDEVOLUCION = CD.CODDEVOLUCION " & _
              " WHERE CD.CODPRODUCTO = MAX(P.CODPRODUCTO) AND " & _
              " C.FECHADEVOLUCION >= @fecha1 AND C.FECHADEVOLUCION <= @fecha2) ,0) " & _
              " +ISNULL((SELECT SUM(CD.CANTIDADAJUSTE)FROM AJUSTE C INNER JOIN  " & _
              " AJUSTEDETALLE CD ON C.CODAJUSTE = CD.CODAJUSTE " & _
              " WHERE CD.CODPRODUCTO = MAX(P.CODPRODUCTO) AND C.TIPOAJUSTE = 1 AND " & _
              " C.FECHAAJUSTE >= @fecha1 AND C.FECHAAJUSTE <= @fecha2) ,0),20,0) " & _
              " AS VLRECEIVEDQUANTITY,     " & _
              " STR(STR(ISNULL((SELECT SUM(VD.CANTIDADVENTA) FROM VENTAS V INNER JOIN  " & _
              " VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " & _
              " WHERE v.estado = 0 and VD.CODPRODUCTO = MAX(P.CODPRODUCTO) and " & _
              " V.FECHAVENTA >= @fecha1 AND V.FECHAVENTA <= @fecha2),0),20,0)" & _
              " + ISNULL((SELECT SUM(CD.CANTIDADAJUSTE)FROM AJUSTE C INNER JOIN  " & _
              " AJUSTEDETALLE CD ON C.CODAJUSTE = CD.CODAJUSTE " & _
              " WHERE CD.CODPRODUCTO = MAX(P.CODPRODUCTO) AND C.TIPOAJUSTE = 0 AND " & _
              " C.FECHAAJUSTE >= @fecha1 AND C.FECHAAJUSTE <= @fecha2) ,0),20,0)" & _
              "  AS VLDISPATCHEDQUANTITY,    " & _
              " LTRIM(Rtrim(STR(YEAR(MAX(PS.FECGRA)))))+'-'+LTRIM(RTRIM(STR(MONTH(MAX(PS.FECGRA)))))+'-'+LTRIM(Rtrim(STR(DAY(MAX(PS.FECGRA))))) AS DTSTOCK " & _
              " FROM PRODUCTOS P INNER JOIN PRODUCTOSUCURSAL PS " & _
              " ON P.CODPRODUCTO = PS.CODPRODUCTO " & _
              " INNER JOIN SUCURSAL SU ON PS.CODSUCURSAL = SU.CODSUCURSAL " & _
              " WHERE P.PRODUCTOACTIVO = 1 AND P.CODEMPRESA = " & codempresa & " " & _
              " AND P.CODIGOORIGINAL IS NOT NULL AND P.CODIGOORIGINAL> 9999 AND P.CODIGOORIGINAL< 100000000 " & condiciones & _
              " GROUP BY P.CODIGOORIGINAL " & _
              " ORDER BY P.CODIGOORIGINAL "

        ' VLMONTHAMOUNT is the highest unit cost among the product's purchase lines on its latest
        ' purchase date, rounded to two places. It is then cast to NUMERIC, whose default scale of
        ' 0 rounds it to a whole number. VLMONTHQUANTITY sums the quantity across all branches,
        ' whereas SADLOINICIAL starts from the single largest branch quantity. In the received and
        ' dispatched columns, the inner STR returns text that SQL Server converts back to a number
        ' before adding the remaining terms, and the outer STR formats the total.
        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@fecha1", If(fecha1, ""))
            cmd.Parameters.AddWithValue("@fecha2", If(fecha2, ""))
            cmd.CommandTimeout = 300000
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function


    ''' <summary>
    ''' Returns one row per budget and budget product, ordered by budget number, for budgets backed
    ''' by a sale whose product code lies strictly between 9999 and 100000000. condiciones sits
    ''' between the CODVENTAS test and the product filters, so it must begin with AND or be empty.
    ''' </summary>
    Public Function CARGAR_ImportOrderItemInvoice(ByVal codempresa As Int64, Optional ByVal condiciones As String = "") As DataTable
        dtDescripcion = New DataTable("DESCRIPCION")
        ser.Abrir(sqlc)
        sql = ""

        ' VENTASDETALLE is joined by sale only, not by product, so each budget line is paired with
        ' every line of its sale, and MAX and SUM over VD range across the whole sale. VLDISCOUNT
        ' applies the discount percentage to the gross price; for example, DESC 10 on a
        ' PRECIOVENTABRUTO of 2500 gives 250. VlSUBTOTALINVOICE is net price times quantity.
        ' STR(...,20,0) returns each value as right-aligned text rounded to whole units.
        sql = " SELECT ISNULL(MAX(PR.NUMPRESUPUESTO),0)AS CDORDER, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(MAX(P.CODIGOORIGINAL),1,20))),'') AS CDPRODUCT,  " & _
              " STR(ISNULL(LTRIM(RTRIM(MAX(VD.CANTIDADVENTA))),0),20,0) AS NRQUANTITY,  " & _
              " STR(ISNULL(LTRIM(RTRIM(MAX(((VD.[DESC]) * (VD.PRECIOVENTABRUTO)/100)))),0),20,0) AS VLDISCOUNT, " & _
              " STR(ISNULL(LTRIM(RTRIM(MAX(VD.PRECIOVENTANETO))),0),20,0) AS VlSUBTOTALORDER,  " & _
              " ISNULL(LTRIM(RTRIM(MAX(VEN.NUMVENTA))),0) AS CDINVOICE,  " & _
              " STR(ISNULL(LTRIM(RTRIM(SUM(VD.CANTIDADVENTA))),0),20,0) AS NRQUANTITYINVOICE,  " & _
              " STR(ISNULL(LTRIM(RTRIM(MAX((VD.PRECIOVENTANETO)*(VD.CANTIDADVENTA)))),0),20,0) AS VlSUBTOTALINVOICE,  " & _
              " MAX(PR.CODVENTAS) as CODVENTAS " & _
              " FROM PRESUPUESTOVENTAS PR  " & _
              " INNER JOIN PRESUPUESTOVENTASDETALLE PRD ON PR.CODPRESUPUESTO = PRD.CODPRESUPUESTO  " & _
              " INNER JOIN PRODUCTOS P ON PRD.CODPRODUCTO = P.CODPRODUCTO  " & _
              " INNER JOIN VENTAS VEN ON PR.CODVENTAS = VEN.CODVENTA  " & _
              " INNER JOIN VENTASDETALLE VD ON PR.CODVENTAS = VD.CODVENTA  " & _
              " INNER JOIN VENDEDOR V ON PR.CODVENDEDOR = V.CODVENDEDOR  " & _
              " INNER JOIN CLIENTES C ON PR.CODCLIENTE = C.CODCLIENTE  " & _
              " INNER JOIN RUTAS R ON VEN.CODRUTA = R.CODRUTA  " & _
              " WHERE PR.CODEMPRESA = " & codempresa & " AND PR.CODVENTAS IS NOT NULL  " & condiciones & _
              "  AND P.CODIGOORIGINAL IS NOT NULL AND P.CODIGOORIGINAL> 9999 AND P.CODIGOORIGINAL< 100000000 " & _
              " GROUP BY PR.NUMPRESUPUESTO, PRD.CODPRODUCTO " & _
              " ORDER BY PR.NUMPRESUPUESTO "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.CommandTimeout = 350000
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

    ''' <summary>
    ''' Returns the company's routes, one row per RUTAS record ordered by route number, with the
    ''' number and name cut to 50 characters and trimmed. condiciones follows the company test and
    ''' must start with AND or be empty.
    ''' </summary>
    Public Function CARGAR_DATOS(ByVal codempresa As Int64, Optional ByVal condiciones As String = "") As DataTable
        dtDescripcion = New DataTable("DESCRIPCION")
        ser.Abrir(sqlc)
        sql = ""

        sql = " SELECT ISNULL(LTRIM(RTRIM(SUBSTRING(RU.NUMRUTA,1,50))),'') AS CDROUTE, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(RU.DESRUTA,1,50))),'') AS NMROUTE, " & _
              " ISNULL(RU.ESTADO,'') AS CDSTATUS " & _
              " FROM RUTAS RU " & _
              " WHERE RU.CODEMPRESA = " & codempresa & " " & condiciones & _
              "  ORDER BY RU.NUMRUTA "
        Try

            ' This function leaves CommandTimeout unchanged, so it inherits the value set by an
            ' earlier call on this instance. On a fresh instance it gets the SqlCommand default of
            ' 30 seconds.
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function


    ''' <summary>
    ''' Returns the quotas of active sellers (VENDEDOR.ESTADO = 1), one row per seller number, quota
    ''' number and CUOTA1 value. condiciones follows the company test and precedes GROUP BY, so it
    ''' must start with AND or be empty.
    ''' </summary>
    Public Function CARGAR_ImportQuota(ByVal codempresa As Int64, Optional ByVal condiciones As String = "") As DataTable
        dtDescripcion = New DataTable("DESCRIPCION")
        ser.Abrir(sqlc)
        sql = ""

        ' Columns outside the GROUP BY are wrapped in MAX. If one group holds several METAS rows,
        ' its type, month, year, other quotas and status each come from their own highest value.
        ' CDQUOTADEF and CDORGUNIT both carry the quota type number. STR right-aligns CDREGION in
        ' 25 characters and VLQUOTA1 in 20, rounding to whole units. It writes AÑO in exactly 4
        ' characters, which a four-digit year fills with no padding.
        sql = "SELECT ISNULL(MAX(TM.NUMTIPOMETA),'') AS CDQUOTADEF, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(M.NUMMETA,1,50))),'') AS CDQUOTA,  " & _
              " ISNULL(MAX(TM.NUMTIPOMETA),'') AS CDORGUNIT,  " & _
              " STR(ISNULL(LTRIM(RTRIM(VEN.NUMVENDEDOR)),''),25,0) AS CDREGION,  " & _
              " STR(ISNULL(LTRIM(RTRIM(M.CUOTA1)),0),20,0) AS VLQUOTA1,  " & _
              " ISNULL(MAX(M.CUOTA2),0) AS VLQUOTA2, " & _
              " ISNULL(MAX(M.CUOTA3),0) as VLQUOTA3, " & _
              " ISNULL(LTRIM(RTRIM(MAX(M.MES))),'') AS MES,  " & _
              " STR(ISNULL(LTRIM(RTRIM(MAX(M.AÑO))),''),4,0) AS AÑO,  " & _
              " ISNULL(MAX(M.ESTADO),0) AS CDSTATUS " & _
              " FROM METAS M  " & _
              " INNER JOIN TIPOMETA TM ON M.CODTIPOMETA = TM.CODTIPOMETA  " & _
              " INNER JOIN VENDEDOR VEN ON M.CODVENDEDOR = VEN.CODVENDEDOR  " & _
              " WHERE VEN.ESTADO = 1 AND M.CODEMPRESA = " & codempresa & "  " & condiciones & _
              "   GROUP BY VEN.NUMVENDEDOR, M.NUMMETA, M.CUOTA1 " & _
              " ORDER BY VEN.NUMVENDEDOR, M.NUMMETA, M.CUOTA1 "

        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.CommandTimeout = 300000
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function


End Class
