Imports BD
Imports System.Data
Imports System.Data.SqlClient
Imports Funcion

Partial Public Class Informes

#Region " Variables Miembros "





#End Region

#Region " Funciones/Procedimientos "

    Public Function infOrdenTrabajoSolucion(ByVal desdeSucursal As String, ByVal hastaSucursal As String, ByVal desdeComprobante As String, ByVal hastaComprobante As String, ByVal desdeNumero As String, ByVal hastaNumero As String, ByVal desdeCliente As String, ByVal hastaCliente As String, ByVal desdeTecnico As String, ByVal hastaTecnico As String, ByVal condicion As String, ByVal titulo As Byte) As DataSet

        ' ds is not declared in this method, so each report reuses the same dataset; Clear empties
        ' its tables first so rows from an earlier report do not leak into this one.
        ds.Clear()
        sql = ""

        ' The REPLICATE expressions left-pad branch and voucher numbers with zeros to five
        ' characters so ORDER BY sorts them as numbers: "3" becomes "00003" and sorts before
        ' "00012". In SQL Server a value longer than five characters makes REPLICATE return NULL,
        ' so that sort key becomes NULL. Style 103 formats dates as dd/mm/yyyy. GARANTIA treats a
        ' NULL ESTADO like 0, giving "No". The inner join on OTPROBLEMASOLUCION drops orders that
        ' have no solution lines. condicion is appended verbatim after the company filter, so it
        ' must be empty or begin with a connector such as AND.
        sql = " SELECT S.CODSUCURSAL, " & _
              " REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSALORDEN, " & _
              " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
              " TC.CODCOMPROBANTE, " & _
              " REPLICATE('0',5-LEN(RTRIM(TC.NUMTIPOCOMPRO)))+LTRIM(RTRIM(TC.NUMTIPOCOMPRO)) AS NUMCOMPROBANTEORDEN, " & _
              " RTRIM(TC.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
              " OT.NUMOT, " & _
              " CONVERT(VARCHAR(10), OT.FECHAMOVIMIENTO, 103) AS FECMOVIMIENTO, " & _
              " CONVERT(VARCHAR(10), OT.FECHAPROCESO, 103) AS FECPROCESO, " & _
              " CL.CODCLIENTE, RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, LTRIM(RTRIM(CL.APELLIDO)+' '+RTRIM(CL.NOMBRE)) AS DESCLIENTE, " & _
              " T.CODTECNICO, RTRIM(T.NUMTECNICO) AS NUMTECNICO, RTRIM(T.DESTECNICO) AS DESTECNICO, " & _
              " OT.MARCA, OT.MODELO, OT.ESN, " & _
              " CASE ISNULL(OT.ESTADO, 0) WHEN 0 THEN 'No' ELSE 'Si' END AS GARANTIA, " & _
              " RTRIM(OT.OBSERVACION) AS OBSERVACION, " & _
              " RTRIM(OTS.DESCRIPCION) AS DESCRIPCION, OTS.CODDETALLE AS LINEA, " & _
              " OTS.PRECIO, OTS.PORCENTAJEIVA, " & _
              " M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA " & _
              " FROM OTCABECERA OT INNER JOIN SUCURSAL S ON OT.CODSUCURSAL = S.CODSUCURSAL " & _
              " INNER JOIN TIPOCOMPROBANTE TC ON OT.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
              " INNER JOIN CLIENTES CL ON OT.CODCLIENTE = CL.CODCLIENTE " & _
              " INNER JOIN OTTECNICO T ON OT.CODTECNICO = T.CODTECNICO " & _
              " INNER JOIN OTPROBLEMASOLUCION OTS ON OT.CODOT = OTS.CODOT " & _
              " INNER JOIN MONEDA M ON OTS.CODMONEDA = M.CODMONEDA " & _
              " WHERE OT.CODEMPRESA = " & empCodigo & " " & condicion & _
              " ORDER BY NUMSUCURSALORDEN, NUMCOMPROBANTEORDEN, NUMOT, LINEA "

        Try
            ' Loads the dataset layout from the file at direccion; the code below assumes it
            ' defines Detalle and Cabecera tables with the Campo and Numero columns it fills.
            ds.ReadXml(direccion)
            ' The connection is opened before the command is bound to it; the Finally block closes
            ' the same connection whether the query succeeds or fails.
            ser.Abrir(sqlc)

            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            While dr.Read

                ' Each reader row becomes its own Detalle row, so an order with three solution
                ' lines yields three rows that repeat the order's branch, voucher, customer and
                ' technician values.
                row = ds.Tables("Detalle").NewRow

                row!Campo1 = dr.Item("NUMSUCURSAL")
                row!Campo2 = dr.Item("DESSUCURSAL")
                row!Campo4 = dr.Item("NUMCOMPROBANTE")
                row!Campo5 = dr.Item("DESCOMPROBANTE")
                row!Campo6 = dr.Item("NUMOT")
                row!Campo7 = dr.Item("NUMCLIENTE")
                row!Campo8 = dr.Item("DESCLIENTE")
                row!Campo9 = dr.Item("NUMTECNICO")
                row!Campo10 = dr.Item("DESTECNICO")
                row!Campo11 = dr.Item("OBSERVACION")
                row!Campo12 = dr.Item("DESCRIPCION")
                row!Campo13 = dr.Item("MARCA")
                row!Campo14 = dr.Item("MODELO")
                row!Campo15 = dr.Item("ESN")
                row!Campo16 = dr.Item("GARANTIA")
                row!Campo17 = dr.Item("NUMMONEDA")
                ' Price and VAT rate are copied unconverted, and each line keeps its own currency
                ' in Campo17, so lines in different currencies can appear under one order.
                row!Numero2 = dr.Item("PORCENTAJEIVA")
                row!Numero3 = dr.Item("PRECIO")

                ds.Tables("Detalle").Rows.Add(row)

            End While

            ' The single Cabecera row holds the title code in Numero2, the company name, and the
            ' ten range labels in parameter order; these labels do not filter anything, since only
            ' condicion reaches the query.
            row = ds.Tables("Cabecera").NewRow

            row!Numero2 = titulo
            row!Campo1 = empDescripcion
            row!Campo2 = desdeSucursal
            row!Campo3 = hastaSucursal
            row!Campo4 = desdeComprobante
            row!Campo5 = hastaComprobante
            row!Campo6 = desdeNumero
            row!Campo7 = hastaNumero
            row!Campo8 = desdeCliente
            row!Campo9 = hastaCliente
            row!Campo10 = desdeTecnico
            row!Campo11 = hastaTecnico

            ds.Tables("Cabecera").Rows.Add(row)


        Catch ex As Exception
            ' A failure shows the full exception text and then falls through to Return, so the
            ' caller gets ds with whatever Detalle rows were added before the error and possibly
            ' no Cabecera row.
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return ds

    End Function

       ''' <summary>
       ''' Follows the same flow as infOrdenTrabajoSolucion, but the detail comes from labour
       ''' entries, and each row adds the entry's date, its own warranty flag and the technician who
       ''' did that work.
       ''' </summary>
       Public Function infOrdenTrabajoManoObra(ByVal desdeSucursal As String, ByVal hastaSucursal As String, ByVal desdeComprobante As String, ByVal hastaComprobante As String, ByVal desdeNumero As String, ByVal hastaNumero As String, ByVal desdeCliente As String, ByVal hastaCliente As String, ByVal desdeTecnico As String, ByVal hastaTecnico As String, ByVal condicion As String, ByVal titulo As Byte) As DataSet

        ds.Clear()
        sql = ""

        ' OTTECNICO is joined twice: T gives the technician on the order and TM the technician on
        ' each labour line, which can differ. GARANTIAMANOOBRA applies the same NULL-as-0 rule as
        ' GARANTIA, but to the labour line's ESTADO. Orders with no labour lines are excluded by
        ' the inner join.
        sql = " SELECT S.CODSUCURSAL, " & _
              " REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSALORDEN, " & _
              " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
              " TC.CODCOMPROBANTE, " & _
              " REPLICATE('0',5-LEN(RTRIM(TC.NUMTIPOCOMPRO)))+LTRIM(RTRIM(TC.NUMTIPOCOMPRO)) AS NUMCOMPROBANTEORDEN, " & _
              " RTRIM(TC.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
              " OT.NUMOT, " & _
              " CONVERT(VARCHAR(10), OT.FECHAMOVIMIENTO, 103) AS FECMOVIMIENTO, " & _
              " CONVERT(VARCHAR(10), OT.FECHAPROCESO, 103) AS FECPROCESO, " & _
              " CL.CODCLIENTE, RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, LTRIM(RTRIM(CL.APELLIDO)+' '+RTRIM(CL.NOMBRE)) AS DESCLIENTE, " & _
              " T.CODTECNICO, RTRIM(T.NUMTECNICO) AS NUMTECNICO, RTRIM(T.DESTECNICO) AS DESTECNICO, " & _
              " OT.MARCA, OT.MODELO, OT.ESN, " & _
              " CASE ISNULL(OT.ESTADO, 0) WHEN 0 THEN 'No' ELSE 'Si' END AS GARANTIA, " & _
              " RTRIM(OT.OBSERVACION) AS OBSERVACION, " & _
              " RTRIM(OTMO.DESCRIPCION) AS DESCRIPCION, OTMO.CODDETALLE AS LINEA, " & _
              " OTMO.HORASTRAB AS HORAS, OTMO.IMPORTE, " & _
              " CONVERT(VARCHAR(10), OTMO.FECHAMOV, 103) AS FECHAMOVIMIENTO, " & _
              " CASE ISNULL(OTMO.ESTADO, 0) WHEN 0 THEN 'No' ELSE 'Si' END AS GARANTIAMANOOBRA, " & _
              " RTRIM(TM.NUMTECNICO) AS NUMTECNICOMO, RTRIM(TM.DESTECNICO) AS DESTECNICOMO " & _
              " FROM OTCABECERA OT INNER JOIN SUCURSAL S ON OT.CODSUCURSAL = S.CODSUCURSAL " & _
              " INNER JOIN TIPOCOMPROBANTE TC ON OT.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
              " INNER JOIN CLIENTES CL ON OT.CODCLIENTE = CL.CODCLIENTE " & _
              " INNER JOIN OTTECNICO T ON OT.CODTECNICO = T.CODTECNICO " & _
              " INNER JOIN OTMANOOBRA OTMO ON OT.CODOT = OTMO.CODOT " & _
              " INNER JOIN OTTECNICO TM ON OTMO.CODTECNICO = TM.CODTECNICO " & _
              " WHERE OT.CODEMPRESA = " & empCodigo & " " & condicion & _
              " ORDER BY NUMSUCURSALORDEN, NUMCOMPROBANTEORDEN, NUMOT, LINEA "

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)

            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            While dr.Read

                row = ds.Tables("Detalle").NewRow

                row!Campo1 = dr.Item("NUMSUCURSAL")
                row!Campo2 = dr.Item("DESSUCURSAL")
                row!Campo4 = dr.Item("NUMCOMPROBANTE")
                row!Campo5 = dr.Item("DESCOMPROBANTE")
                row!Campo6 = dr.Item("NUMOT")
                row!Campo7 = dr.Item("NUMCLIENTE")
                row!Campo8 = dr.Item("DESCLIENTE")
                row!Campo9 = dr.Item("NUMTECNICO")
                row!Campo10 = dr.Item("DESTECNICO")
                row!Campo11 = dr.Item("OBSERVACION")
                row!Campo12 = dr.Item("DESCRIPCION")
                row!Campo13 = dr.Item("MARCA")
                row!Campo14 = dr.Item("MODELO")
                row!Campo15 = dr.Item("ESN")
                row!Campo16 = dr.Item("GARANTIA")
                ' Here Campo17 holds the labour date rather than a currency code, and Numero2 and
                ' Numero3 hold hours and amount, so the two work-order reports do not share a
                ' detail layout.
                row!Campo17 = dr.Item("FECHAMOVIMIENTO")
                row!Campo18 = dr.Item("DESTECNICOMO")
                row!Campo19 = dr.Item("GARANTIAMANOOBRA")
                row!Numero2 = dr.Item("HORAS")
                row!Numero3 = dr.Item("IMPORTE")

                ds.Tables("Detalle").Rows.Add(row)

            End While

            row = ds.Tables("Cabecera").NewRow

            row!Numero2 = titulo
            row!Campo1 = empDescripcion
            row!Campo2 = desdeSucursal
            row!Campo3 = hastaSucursal
            row!Campo4 = desdeComprobante
            row!Campo5 = hastaComprobante
            row!Campo6 = desdeNumero
            row!Campo7 = hastaNumero
            row!Campo8 = desdeCliente
            row!Campo9 = hastaCliente
            row!Campo10 = desdeTecnico
            row!Campo11 = hastaTecnico

            ds.Tables("Cabecera").Rows.Add(row)


        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return ds

    End Function

#End Region

    ''' <summary>
    ''' Lists stock adjustment lines and adds to each a total in the report currency codMoneda at
    ''' rate cotizacion, rounded to canDecimales. Only condiciones reaches the query, appended after
    ''' the company filter, so it must be empty or begin with AND; the range and description
    ''' arguments only label the header.
    ''' </summary>
    Public Function InfMovimientoAjustes(ByVal codMoneda As Long, ByVal moneda_informe As String, ByVal cotizacion As String, ByVal canDecimales As Integer, ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, ByVal producto_desde As String, ByVal producto_descripcion_desde As String, ByVal producto_hasta As String, ByVal producto_descripcion_hasta As String, ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet

        ds.Clear()
        sql = ""

        ' TOTAL is computed per line as quantity times last cost. TIPO maps TIPOAJUSTE 0 to "( -
        ' )" and 1 to "( + )", and any other value gives NULL. Unlike the work-order queries,
        ' NUMSUCURSAL is not zero-padded here, so branches sort as text, with "10" before "2".
        sql = "SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
              "CONVERT(VARCHAR(10),A.FECHAAJUSTE,103) AS FECHAAJUSTE, RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, " & _
              "RTRIM (A.NUMAJUSTE) AS NUMERO, M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, A.COTIZACION1 AS COTIZACION, " & _
              "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, AD.CANTIDADAJUSTE AS CANTIDAD, AD.COSTOULTIMO AS COSTOULTIMO, " & _
              "AD.CANTIDADAJUSTE * AD.COSTOULTIMO AS TOTAL,  A.TOTALCOSTOAJUSTE, " & _
              "CASE TIPOAJUSTE WHEN 0 THEN '( - )' WHEN 1 THEN '( + )' END AS TIPO " & _
              "FROM AJUSTE A INNER JOIN SUCURSAL S ON A.CODSUCURSAL = S.CODSUCURSAL " & _
              "INNER JOIN MONEDA M ON A.CODMONEDA = M.CODMONEDA " & _
              "INNER JOIN TIPOCOMPROBANTE T ON A.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
              "INNER JOIN AJUSTEDETALLE AD ON A.CODAJUSTE = AD.CODAJUSTE " & _
              "INNER JOIN PRODUCTOS P ON AD.CODPRODUCTO = P.CODPRODUCTO " & _
              "WHERE A.CODEMPRESA = " & empCodigo & " " & condiciones & _
              " ORDER BY NUMSUCURSAL, CODIGOBARRA, NUMMONEDA"

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)

            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            While dr.Read

                row = ds.Tables("Detalle").NewRow

                row!Campo1 = dr.Item("NUMSUCURSAL")

                row!Campo11 = dr.Item("SUCURSAL")

                row!Campo7 = dr.Item("CODIGOBARRA")
                row!Campo8 = dr.Item("DESCRIPCION")

                row!Campo9 = dr.Item("NUMMONEDA")
                row!Campo6 = dr.Item("MONEDA")


                row!Campo4 = dr.Item("NUMERO")
                row!Campo3 = dr.Item("TIPOCOMPROBANTE")
                row!Campo10 = dr.Item("TIPO")
                row!Campo2 = dr.Item("FECHAAJUSTE")

                row!Numero4 = dr.Item("COTIZACION")
                row!Numero5 = dr.Item("CANTIDAD") ' las cantidad quede intacto (para sumar)
                row!Numero6 = dr.Item("COSTOULTIMO")
                row!Numero7 = dr.Item("TOTAL")
                ' Lines already in the report currency keep TOTAL unchanged; others are scaled by
                ' the line's own rate and divided by the report rate. Example: TOTAL 100 at
                ' COTIZACION 40 with cotizacion "20" and two decimals gives 100 × 40 / 20 =
                ' 200.00. cotizacion is a String, so Visual Basic converts it to a number at run
                ' time using the current culture, and text that does not convert raises an error
                ' that reaches the Catch.
                If codMoneda = dr.Item("CODMONEDA") Then
                    row!Numero8 = dr.Item("TOTAL")
                Else
                    row!Numero8 = Math.Round(dr.Item("TOTAL") * dr.Item("COTIZACION") / cotizacion, canDecimales)
                End If
                ds.Tables("Detalle").Rows.Add(row)

            End While

            row = ds.Tables("Cabecera").NewRow

            ' The title code goes to Numero1 here, not Numero2 as in the work-order reports, and
            ' Numero2 receives the rate text.
            row!Numero1 = titulo
            row!Campo1 = empDescripcion
            row!Campo16 = suc_descripcion_desde
            row!Campo17 = suc_descripcion_hasta
            row!Campo18 = producto_descripcion_desde
            row!Campo19 = producto_descripcion_hasta
            row!Campo14 = fecha_desde
            row!Campo15 = fecha_hasta
            row!Campo28 = moneda_informe
            row!Numero2 = cotizacion

            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return ds

    End Function

End Class
