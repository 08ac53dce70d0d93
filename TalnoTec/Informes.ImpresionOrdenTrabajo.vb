Imports System
Imports Funcion
Imports BD
Imports System.Data
Imports System.Data.SqlClient
Partial Public Class Informes


#Region " Campos Publicos "
#End Region


#Region " Informes "

    ''' <summary>
    ''' Builds a supplier listing for the current company (empCodigo) and fills the shared ds. Zone
    ''' and chart of accounts are left joins, so a supplier with neither still appears: CODZONA
    ''' becomes 0 and the zone and account text become empty strings. condiciones is pasted right
    ''' after the company filter, so it must be empty or begin with " AND ". orden is pasted after
    ''' the sort column, such as "ASC" or "DESC". The supplier, zone and date range arguments are
    ''' not used in the query; they only reach the header row.
    ''' </summary>
    Public Function infRangoProveedores(ByVal desdeproveedor As String, ByVal hastaproveedor As String, _
   ByVal desdefecha As String, ByVal hastafecha As String, _
   ByVal desdezona As String, ByVal hastazona As String, _
   ByVal titulo As Byte, ByVal condiciones As String, ByVal orden As String, _
   ByVal tipo As Byte) As DataSet

        ' ds is a shared field, so Clear drops rows left by any earlier report before ReadXml
        ' loads the layout from direccion again.
        ds.Clear()
        sql = ""

        ' Each REPLICATE pads a code with leading zeros to a fixed width. For example,
        ' NUMPROVEEDOR '42' has length 2, gets 3 zeros and becomes '00042'. A code longer than the
        ' width gives a negative count, and SQL Server's REPLICATE then returns NULL for the whole
        ' expression. Of these padded columns, only ZONA is used, and only for sorting. The
        ' Detalle table receives the trimmed, unpadded columns.
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(P.NUMPROVEEDOR)))+LTRIM(RTRIM(P.NUMPROVEEDOR)) AS PROVEEDOR, " & _
        "REPLICATE('0',5-LEN(RTRIM(Z.NUMZONA)))+LTRIM(RTRIM(Z.NUMZONA)) AS ZONA," & _
        "REPLICATE('0',10-LEN(RTRIM(P.NUMCEDULA)))+LTRIM(RTRIM(P.NUMCEDULA)) AS DNI," & _
        "REPLICATE('0',10-LEN(RTRIM(P.RUC)))+LTRIM(RTRIM(P.RUC)) AS RUC,RTRIM(P.RUC) AS ORDENRUC, CONVERT(DATETIME, P.FECGRA) AS ORDENFECHA, P.CODPROVEEDOR AS CODPROVEEDOR, " & _
        "RTRIM(P.NUMPROVEEDOR) AS ORNUMPROVEEDOR, " & _
        "RTRIM(RTRIM(P.APELLIDO)+ ' '+RTRIM(P.NOMBRE)) AS DESPROVEEDOR, " & _
        "RTRIM(P.NUMCEDULA) AS NUMCEDULA, " & _
        "RTRIM(P.RUC) AS ORRUC, " & _
        "ISNULL(RTRIM(P.DIRECCION), ' ') AS DIRECCION, " & _
        "RTRIM(P.TELEFONO) AS TELEFONO, " & _
        "RTRIM(P.CELULAR) AS CELULAR, " & _
        "RTRIM(P.FAX) AS FAX, " & _
        "ISNULL(RTRIM(P.EMAIL), ' ') AS EMAIL, " & _
        "ISNULL(RTRIM(P.WEB), ' ') AS WEB, " & _
        "ISNULL(Z.CODZONA, 0) AS CODZONA, " & _
        "ISNULL(RTRIM(Z.NUMZONA), '') AS NUMZONA, " & _
        "ISNULL(RTRIM(Z.DESZONA), '') AS DESZONA, " & _
        "ISNULL(PC.CODPLANCUENTA, 0) AS CODPLANCUENTA, " & _
        "ISNULL(RTRIM(PC.NUMPLANCUENTA), ' ') AS NUMPLANCUENTA, " & _
        "ISNULL(RTRIM(PC.DESPLANCUENTA), ' ') AS DESPLANCUENTA, " & _
        "CONVERT(VARCHAR(10), P.FECGRA, 103) AS FECHAGRA, " & _
        "RTRIM(P.OBSERVACION) AS OBSERVACION " & _
        "FROM PROVEEDOR P LEFT OUTER JOIN ZONA Z ON P.CODZONA = Z.CODZONA " & _
        "LEFT OUTER JOIN PLANCUENTAS PC ON P.CODPLANCUENTA = PC.CODPLANCUENTA " & _
        "WHERE P.CODEMPRESA = " & empCodigo & " " _
        & condiciones & " ORDER BY "

        ' With tipo 1 the sort uses the zero-padded ZONA, so zone '9' ('00009') comes before '10'
        ' ('00010'). Any other tipo sorts the raw NUMZONA text, where '10' comes before '9'.
        If tipo = 1 Then
            sql = sql & " ZONA " & orden & " "
        Else
            sql = sql & " NUMZONA " & orden & " "
        End If

        ' Any failure, from loading the XML to reading rows, is shown in a message box and is not
        ' rethrown. The caller then gets ds with whatever rows were added before the error.
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            ' Adds one Detalle row per supplier, in the ORDER BY sequence. The fixed column names
            ' Campo1 to Campo16 are the slots the report layout reads. Campo16 holds the unpadded
            ' zone number.
            While dr.Read()

                row = ds.Tables("Detalle").NewRow()

                row("Campo1") = dr("ORNUMPROVEEDOR")
                row("Campo2") = dr("DESPROVEEDOR")
                row("Campo3") = dr("NUMCEDULA")
                row("Campo4") = dr("ORRUC")
                row("Campo5") = dr("DIRECCION")
                row("Campo6") = dr("DESZONA")
                row("Campo7") = dr("TELEFONO")
                row("Campo8") = dr("CELULAR")
                row("Campo9") = dr("FAX")
                row("Campo10") = dr("EMAIL")
                row("Campo11") = dr("WEB")
                row("Campo12") = dr("NUMPLANCUENTA")
                row("Campo13") = dr("DESPLANCUENTA")
                row("Campo14") = dr("OBSERVACION")
                row("Campo15") = dr("FECHAGRA")
                row("Campo16") = dr("NUMZONA")
                ds.Tables("Detalle").Rows.Add(row)

            End While

            ' Adds exactly one header row after the loop, even when no supplier matched. Numero1
            ' holds the title selector. The ranges are stored in pairs: supplier in Campo2 and
            ' Campo5, zone in Campo3 and Campo6, date in Campo4 and Campo7.
            row = ds.Tables("Cabecera").NewRow()

            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = desdeproveedor
            row("Campo5") = hastaproveedor
            row("Campo3") = desdezona
            row("Campo6") = hastazona
            row("Campo4") = desdefecha
            row("Campo7") = hastafecha
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' Cerrar runs after both success and failure, so the shared sqlc connection is
            ' released before ds is returned.
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function


    ''' <summary>
    ''' Reads one work order, chosen by codOrden within the current company, and fills Cabecera with
    ''' its header and Detalle with its problem lines. All joins are inner joins. If the order has
    ''' no OTPROBLEMADETALLE lines, or its branch, voucher type, client or technician is missing,
    ''' the query returns nothing, and no header row is added.
    ''' </summary>
    Public Function ImpOrdenTrabajo(ByVal codOrden As Long) As DataSet
        ds.Clear()
        sql = ""
        ' Sucursal y fecha
        sql = " SELECT S.CODSUCURSAL, " & _
        " REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSALORDEN, " & _
        " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
        " TC.CODCOMPROBANTE, " & _
        " REPLICATE('0',5-LEN(RTRIM(TC.NUMTIPOCOMPRO)))+LTRIM(RTRIM(TC.NUMTIPOCOMPRO)) AS NUMCOMPROBANTEORDEN, " & _
        " RTRIM(TC.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
        " OT.NUMOT, " & _
        " CONVERT(VARCHAR(10), OT.FECHAMOVIMIENTO, 103) AS FECMOVIMIENTO, " & _
        " CONVERT(VARCHAR(10), OT.FECHAPROCESO, 103) AS FECPROCESO, " & _
        " CL.CODCLIENTE, " & _
        " REPLICATE('0',10-LEN(RTRIM(CL.NUMCLIENTE)))+LTRIM(RTRIM(CL.NUMCLIENTE)) AS NUMCLIENTEORDEN, " & _
        " RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, LTRIM(RTRIM(CL.APELLIDO)+' '+RTRIM(CL.NOMBRE)) AS DESCLIENTE, " & _
        " RTRIM(CL.TELEFONO) AS TELEFONO, " & _
        " T.CODTECNICO, RTRIM(T.NUMTECNICO) AS NUMTECNICO, RTRIM(T.DESTECNICO) AS DESTECNICO, " & _
        " OT.MARCA, OT.MODELO, OT.ESN, " & _
        " CASE ISNULL(OT.ESTADO, 0) WHEN 0 THEN 'No' ELSE 'Si' END AS GARANTIA, " & _
        " RTRIM(OT.OBSERVACION) AS OBSERVACION, RTRIM(OTD.DESCRIPCION) AS DESCRIPCION, OTD.CODDETALLE AS LINEA " & _
        " FROM OTCABECERA OT INNER JOIN SUCURSAL S ON OT.CODSUCURSAL = S.CODSUCURSAL " & _
        " INNER JOIN TIPOCOMPROBANTE TC ON OT.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
        " INNER JOIN CLIENTES CL ON OT.CODCLIENTE = CL.CODCLIENTE " & _
        " INNER JOIN OTTECNICO T ON OT.CODTECNICO = T.CODTECNICO " & _
        " INNER JOIN OTPROBLEMADETALLE OTD ON OT.CODOT = OTD.CODOT " & _
        " WHERE OT.CODEMPRESA = " & empCodigo & " AND OT.CODOT = " & codOrden & _
        "  ORDER BY LINEA"

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Try
                ' i changes from 0 to 1 after the first row, so the repeated header values are
                ' written to Cabecera only once, taken from the first line.
                Dim i As Integer = 0
                While dr.Read()
                    If i = 0 Then

                        row = ds.Tables("Cabecera").NewRow
                        row("Campo1") = empDescripcion
                        row("Campo2") = dr("FECMOVIMIENTO")
                        row("Campo3") = dr("NUMSUCURSAL")
                        row("Campo4") = dr("DESSUCURSAL")
                        row("Campo5") = dr("NUMCLIENTE")
                        row("Campo6") = dr("DESCLIENTE")
                        row("Campo7") = dr("TELEFONO")
                        row("Campo8") = dr("MARCA")
                        row("Campo9") = dr("MODELO")
                        row("Campo10") = dr("ESN")
                        row("Campo11") = dr("GARANTIA")
                        row("Campo12") = dr("NUMCOMPROBANTE")
                        row("Campo13") = dr("DESCOMPROBANTE")
                        row("Campo14") = dr("OBSERVACION")
                        row("Campo15") = dr("DESTECNICO")
                        row("Numero1") = dr("NUMOT")
                        ds.Tables("Cabecera").Rows.Add(row)
                        i = 1
                    End If
                    ' Each problem line becomes a Detalle row holding its description, with
                    ' CODDETALLE in Numero1. Rows follow the LINEA order of the query.
                    row = ds.Tables("Detalle").NewRow
                    row("Campo1") = dr("DESCRIPCION")
                    row("Numero1") = dr("LINEA")
                    ds.Tables("Detalle").Rows.Add(row)

                End While


            Catch exsub As Exception
                ' An error while reading is reported here, so the rows already added stay in ds,
                ' and the inner Finally still closes the reader.
                MsgBox(exsub.ToString)
            Finally
                ' The reader is closed in the inner Finally, ahead of the outer Finally that
                ' closes sqlc through Cerrar.
                dr.Close()
            End Try

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function


    ''' <summary>
    ''' Uses the same header query as ImpOrdenTrabajo, but the detail lines come from
    ''' OTPROBLEMASOLUCION, each joined to its currency. Because MONEDA is an inner join, a solution
    ''' line without a matching currency is dropped. If every line is dropped, no header row is
    ''' written.
    ''' </summary>
    Public Function ImpOrdenTrabajoSolucion(ByVal codOrden As Long) As DataSet
        ds.Clear()
        sql = ""
        ' Sucursal y fecha
        sql = " SELECT S.CODSUCURSAL, " & _
        " REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSALORDEN, " & _
        " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
        " TC.CODCOMPROBANTE, " & _
        " REPLICATE('0',5-LEN(RTRIM(TC.NUMTIPOCOMPRO)))+LTRIM(RTRIM(TC.NUMTIPOCOMPRO)) AS NUMCOMPROBANTEORDEN, " & _
        " RTRIM(TC.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
        " OT.NUMOT, " & _
        " CONVERT(VARCHAR(10), OT.FECHAMOVIMIENTO, 103) AS FECMOVIMIENTO, " & _
        " CONVERT(VARCHAR(10), OT.FECHAPROCESO, 103) AS FECPROCESO, " & _
        " CL.CODCLIENTE, " & _
        " REPLICATE('0',10-LEN(RTRIM(CL.NUMCLIENTE)))+LTRIM(RTRIM(CL.NUMCLIENTE)) AS NUMCLIENTEORDEN, " & _
        " RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, LTRIM(RTRIM(CL.APELLIDO)+' '+RTRIM(CL.NOMBRE)) AS DESCLIENTE, " & _
        " RTRIM(CL.TELEFONO) AS TELEFONO, " & _
        " T.CODTECNICO, RTRIM(T.NUMTECNICO) AS NUMTECNICO, RTRIM(T.DESTECNICO) AS DESTECNICO, " & _
        " OT.MARCA, OT.MODELO, OT.ESN, " & _
        " CASE ISNULL(OT.ESTADO, 0) WHEN 0 THEN 'No' ELSE 'Si' END AS GARANTIA, " & _
        " RTRIM(OT.OBSERVACION) AS OBSERVACION, " & _
        " RTRIM(OTS.DESCRIPCION) AS DESCRIPCION, " & _
        " M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
        " OTS.PRECIO, OTS.PORCENTAJEIVA, " & _
        " OTS.CODDETALLE AS LINEA " & _
        " FROM OTCABECERA OT INNER JOIN SUCURSAL S ON OT.CODSUCURSAL = S.CODSUCURSAL " & _
        " INNER JOIN TIPOCOMPROBANTE TC ON OT.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
        " INNER JOIN CLIENTES CL ON OT.CODCLIENTE = CL.CODCLIENTE " & _
        " INNER JOIN OTTECNICO T ON OT.CODTECNICO = T.CODTECNICO " & _
        " INNER JOIN OTPROBLEMASOLUCION OTS ON OT.CODOT = OTS.CODOT " & _
        " INNER JOIN MONEDA M ON OTS.CODMONEDA = M.CODMONEDA " & _
        " WHERE OT.CODEMPRESA = " & empCodigo & " AND OT.CODOT = " & codOrden & _
        "  ORDER BY LINEA"

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Try
                Dim i As Integer = 0
                While dr.Read()
                    If i = 0 Then

                        ' This header leaves out the technician name. ImpOrdenTrabajo writes that
                        ' name to Campo15; here Campo15 is not set.
                        row = ds.Tables("Cabecera").NewRow
                        row("Campo1") = empDescripcion
                        row("Campo2") = dr("FECMOVIMIENTO")
                        row("Campo3") = dr("NUMSUCURSAL")
                        row("Campo4") = dr("DESSUCURSAL")
                        row("Campo5") = dr("NUMCLIENTE")
                        row("Campo6") = dr("DESCLIENTE")
                        row("Campo7") = dr("TELEFONO")
                        row("Campo8") = dr("MARCA")
                        row("Campo9") = dr("MODELO")
                        row("Campo10") = dr("ESN")
                        row("Campo11") = dr("GARANTIA")
                        row("Campo12") = dr("NUMCOMPROBANTE")
                        row("Campo13") = dr("DESCOMPROBANTE")
                        row("Campo14") = dr("OBSERVACION")
                        row("Numero1") = dr("NUMOT")
                        ds.Tables("Cabecera").Rows.Add(row)
                        i = 1
                    End If
                    ' Detalle receives the currency number in Campo2, the VAT percentage in
                    ' Numero2 and the price in Numero3. No tax or total is computed here, so any
                    ' arithmetic is left to the report.
                    row = ds.Tables("Detalle").NewRow
                    row("Campo1") = dr("DESCRIPCION")
                    row("Campo2") = dr("NUMMONEDA")
                    row("Numero1") = dr("LINEA")
                    row("Numero2") = dr("PORCENTAJEIVA")
                    row("Numero3") = dr("PRECIO")
                    ds.Tables("Detalle").Rows.Add(row)
                End While


            Catch exsub As Exception
                MsgBox(exsub.ToString)
            Finally
                dr.Close()
            End Try

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function




    ''' <summary>
    ''' Fills the same header as the other work-order reports, and one Detalle row per labour entry
    ''' in OTMANOOBRA. OTTECNICO is joined twice. T is the technician assigned to the order, used in
    ''' the header query. MT is the technician who did each labour entry, used for the detail rows.
    ''' </summary>
    Public Function ImpOrdenTrabajoManoObra(ByVal codOrden As Long) As DataSet
        ds.Clear()
        sql = ""
        ' Sucursal y fecha
        sql = " SELECT S.CODSUCURSAL, " & _
        " REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSALORDEN, " & _
        " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
        " TC.CODCOMPROBANTE, " & _
        " REPLICATE('0',5-LEN(RTRIM(TC.NUMTIPOCOMPRO)))+LTRIM(RTRIM(TC.NUMTIPOCOMPRO)) AS NUMCOMPROBANTEORDEN, " & _
        " RTRIM(TC.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
        " OT.NUMOT, " & _
        " CONVERT(VARCHAR(10), OT.FECHAMOVIMIENTO, 103) AS FECMOVIMIENTO, " & _
        " CONVERT(VARCHAR(10), OT.FECHAPROCESO, 103) AS FECPROCESO, " & _
        " CL.CODCLIENTE, " & _
        " REPLICATE('0',10-LEN(RTRIM(CL.NUMCLIENTE)))+LTRIM(RTRIM(CL.NUMCLIENTE)) AS NUMCLIENTEORDEN, " & _
        " RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, LTRIM(RTRIM(CL.APELLIDO)+' '+RTRIM(CL.NOMBRE)) AS DESCLIENTE, " & _
        " RTRIM(CL.TELEFONO) AS TELEFONO, " & _
        " T.CODTECNICO, RTRIM(T.NUMTECNICO) AS NUMTECNICO, RTRIM(T.DESTECNICO) AS DESTECNICO, " & _
        " OT.MARCA, OT.MODELO, OT.ESN, " & _
        " CASE ISNULL(OT.ESTADO, 0) WHEN 0 THEN 'No' ELSE 'Si' END AS GARANTIA, " & _
        " RTRIM(OT.OBSERVACION) AS OBSERVACION, " & _
        " MT.CODTECNICO AS CODTECNICOM, RTRIM(MT.NUMTECNICO) AS NUMTECNICOM, RTRIM(MT.DESTECNICO) AS DESTECNICOM, " & _
        " RTRIM(OTM.DESCRIPCION) AS DESCRIPCION, " & _
        " CONVERT(VARCHAR(10), OTM.FECHAMOV, 103) AS FECHAM, OTM.HORASTRAB AS HORAS, " & _
        " OTM.IMPORTE, CASE OTM.ESTADO WHEN 0 THEN 'No' ELSE 'Si' END AS GARANTIAM, " & _
        " OTM.CODDETALLE AS LINEA " & _
        " FROM OTCABECERA OT INNER JOIN SUCURSAL S ON OT.CODSUCURSAL = S.CODSUCURSAL " & _
        " INNER JOIN TIPOCOMPROBANTE TC ON OT.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
        " INNER JOIN CLIENTES CL ON OT.CODCLIENTE = CL.CODCLIENTE " & _
        " INNER JOIN OTTECNICO T ON OT.CODTECNICO = T.CODTECNICO " & _
        " INNER JOIN OTMANOOBRA OTM ON OT.CODOT = OTM.CODOT " & _
        " INNER JOIN OTTECNICO MT ON OTM.CODTECNICO = MT.CODTECNICO " & _
        " WHERE OT.CODEMPRESA = " & empCodigo & " AND OT.CODOT = " & codOrden & _
        "  ORDER BY NUMTECNICOM, LINEA"

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Try
                Dim i As Integer = 0
                While dr.Read()
                    ' The header comes from the first labour row. Every row carries the same order
                    ' columns, so any row would give the same values.
                    If i = 0 Then

                        row = ds.Tables("Cabecera").NewRow
                        row("Campo1") = empDescripcion
                        row("Campo2") = dr("FECMOVIMIENTO")
                        row("Campo3") = dr("NUMSUCURSAL")
                        row("Campo4") = dr("DESSUCURSAL")
                        row("Campo5") = dr("NUMCLIENTE")
                        row("Campo6") = dr("DESCLIENTE")
                        row("Campo7") = dr("TELEFONO")
                        row("Campo8") = dr("MARCA")
                        row("Campo9") = dr("MODELO")
                        row("Campo10") = dr("ESN")
                        row("Campo11") = dr("GARANTIA")
                        row("Campo12") = dr("NUMCOMPROBANTE")
                        row("Campo13") = dr("DESCOMPROBANTE")
                        row("Campo14") = dr("OBSERVACION")
                        row("Numero1") = dr("NUMOT")
                        ds.Tables("Cabecera").Rows.Add(row)
                        i = 1
                    End If
                    ' Campo2 and Campo3 identify the technician who did the entry. Campo4 holds
                    ' the entry date as dd/mm/yyyy (style 103). Numero2 holds the hours worked and
                    ' Numero3 the amount. Numero1 is CODDETALLE, used only as the line key.
                    row = ds.Tables("Detalle").NewRow
                    row("Campo1") = dr("DESCRIPCION")
                    row("Campo2") = dr("NUMTECNICOM")
                    row("Campo3") = dr("DESTECNICOM")
                    row("Campo4") = dr("FECHAM")
                    row("Campo5") = dr("GARANTIAM")
                    row("Numero1") = dr("LINEA")
                    row("Numero2") = dr("HORAS")
                    row("Numero3") = dr("IMPORTE")
                    ds.Tables("Detalle").Rows.Add(row)
                End While

            Catch exsub As Exception
                MsgBox(exsub.ToString)
            Finally
                dr.Close()
            End Try

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' Releases sqlc after success or failure. Errors were already shown by MsgBox, so ds
            ' is returned even when it is empty or partly filled.
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function



#End Region


End Class
