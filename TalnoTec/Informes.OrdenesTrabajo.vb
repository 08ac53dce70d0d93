Imports System.Data.SqlClient
Partial Public Class Informes

#Region "Informes Ordenes de Trabajo"

    ''' <summary>
    ''' Lists work orders with one Detalle row per problem detail line, grouped by branch and then
    ''' client. tipo 0 dates and sorts them by movement date and any other value by process date,
    ''' and the header records which date was used.
    ''' </summary>
    Public Function infOrdenTrabajoCliente(ByVal desdeSucursal As String, ByVal hastaSucursal As String, ByVal desdeComprobante As String, ByVal hastaComprobante As String, ByVal desdeNumero As String, ByVal hastaNumero As String, ByVal desdeCliente As String, ByVal hastaCliente As String, ByVal desdeTecnico As String, ByVal hastaTecnico As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal tipo As Byte, ByVal detalle As Byte, ByVal condicion As String, ByVal titulo As Byte) As DataSet
        ' ds, sql, cmd, dr and row are members shared by all report methods, so each call starts
        ' by clearing ds and rebuilding sql.
        ds.Clear()
        sql = ""
        ' Numbers are text, so they are left-padded with zeros for sorting: NUMSUCURSAL 7 becomes
        ' 00007 (REPLICATE adds 5 - 1 zeros) and sorts before 00012, whereas 7 would sort after 12
        ' as text. Branch and comprobante numbers are padded to 5 characters and client numbers to
        ' 10; a longer value gives a negative count, for which REPLICATE returns NULL. The inner
        ' join with OTPROBLEMADETALLE drops orders without problem lines, and GARANTIA is No when
        ' ESTADO is null or 0 and Si otherwise.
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
    " T.CODTECNICO, RTRIM(T.NUMTECNICO) AS NUMTECNICO, RTRIM(T.DESTECNICO) AS DESTECNICO, " & _
    " OT.MARCA, OT.MODELO, OT.ESN, " & _
    " CASE ISNULL(OT.ESTADO, 0) WHEN 0 THEN 'No' ELSE 'Si' END AS GARANTIA, " & _
    " RTRIM(OT.OBSERVACION) AS OBSERVACION, RTRIM(OTD.DESCRIPCION) AS DESCRIPCION, OTD.CODDETALLE AS LINEA " & _
    " FROM OTCABECERA OT INNER JOIN SUCURSAL S ON OT.CODSUCURSAL = S.CODSUCURSAL " & _
    " INNER JOIN TIPOCOMPROBANTE TC ON OT.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
    " INNER JOIN CLIENTES CL ON OT.CODCLIENTE = CL.CODCLIENTE " & _
    " INNER JOIN OTTECNICO T ON OT.CODTECNICO = T.CODTECNICO " & _
    " INNER JOIN OTPROBLEMADETALLE OTD ON OT.CODOT = OTD.CODOT " & _
    " WHERE OT.CODEMPRESA = " & empCodigo & " " & condicion & " ORDER BY NUMSUCURSALORDEN, "
        ' The statement so far ends with ORDER BY NUMSUCURSALORDEN and a comma, so one of these
        ' branches must always append the remaining keys. Both sort by client, then by the chosen
        ' raw date column rather than its dd/mm/yyyy text, then by comprobante, order number and
        ' line.
        If tipo = 0 Then
            sql &= "NUMCLIENTEORDEN, OT.FECHAMOVIMIENTO, NUMCOMPROBANTEORDEN, NUMOT, LINEA "
        Else
            sql &= "NUMCLIENTEORDEN, OT.FECHAPROCESO, NUMCOMPROBANTEORDEN, NUMOT, LINEA "
        End If
        ' Any exception from loading the XML layout to adding the header is shown in a message
        ' box. ds is returned with the rows added so far, and the Finally closes sqlc.
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' ExecuteReader runs the text built above, so a malformed condicion surfaces here as
            ' an exception handled by the Catch below.
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr.Item("NUMSUCURSAL")
                row.Item("Campo2") = dr.Item("DESSUCURSAL")
                ' Campo3 shows the same date that drove the sort, chosen by the same tipo test.
                If tipo = 0 Then
                    row.Item("Campo3") = dr.Item("FECMOVIMIENTO")
                Else
                    row.Item("Campo3") = dr.Item("FECPROCESO")
                End If
                row.Item("Campo4") = dr.Item("NUMCOMPROBANTE")
                row.Item("Campo5") = dr.Item("DESCOMPROBANTE")
                row.Item("Campo6") = dr.Item("NUMOT")
                row.Item("Campo7") = dr.Item("NUMCLIENTE")
                row.Item("Campo8") = dr.Item("DESCLIENTE")
                row.Item("Campo9") = dr.Item("NUMTECNICO")
                row.Item("Campo10") = dr.Item("DESTECNICO")
                row.Item("Campo11") = dr.Item("OBSERVACION")
                row.Item("Campo12") = dr.Item("DESCRIPCION")
                row.Item("Campo13") = dr.Item("MARCA")
                row.Item("Campo14") = dr.Item("MODELO")
                row.Item("Campo15") = dr.Item("ESN")
                row.Item("Campo16") = dr.Item("GARANTIA")
                ' LINEA is the problem line's CODDETALLE, the last sort key, so lines within one
                ' order arrive in ascending CODDETALLE.
                row.Item("Numero1") = dr.Item("LINEA")
                ds.Tables("Detalle").Rows.Add(row)
            End While
            row = ds.Tables("Cabecera").NewRow
            ' In these work order reports the title flag goes to Numero2 and the detail flag to
            ' Numero1, unlike the materials reports, where Numero1 holds the title.
            row.Item("Numero2") = titulo
            row.Item("Campo1") = empDescripcion
            row.Item("Campo2") = desdeSucursal
            row.Item("Campo3") = hastaSucursal
            row.Item("Campo4") = desdeComprobante
            row.Item("Campo5") = hastaComprobante
            row.Item("Campo6") = desdeNumero
            row.Item("Campo7") = hastaNumero
            row.Item("Campo8") = desdeCliente
            row.Item("Campo9") = hastaCliente
            row.Item("Campo10") = desdeTecnico
            row.Item("Campo11") = hastaTecnico
            row.Item("Campo12") = desdeFecha
            row.Item("Campo13") = hastaFecha
            ' Campo14 names the date basis: Movimiento for tipo 0 and Proceso otherwise, matching
            ' the sort and Campo3.
            If tipo = 0 Then
                row.Item("Campo14") = "Movimiento"
            Else
                row.Item("Campo14") = "Proceso"
            End If
            ' detalle is passed through to the header as received.
            row.Item("Numero1") = detalle
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' Cerrar runs on both success and failure.
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Lists only closed work orders, one Detalle row per problem line, grouped by branch and
    ''' sorted by closure date. Unlike infOrdenTrabajoCliente, it has no client grouping and no tipo
    ''' choice.
    ''' </summary>
    Public Function infOrdenTrabajoCerradaFecha(ByVal desdeSucursal As String, ByVal hastaSucursal As String, ByVal desdeComprobante As String, ByVal hastaComprobante As String, ByVal desdeNumero As String, ByVal hastaNumero As String, ByVal desdeCliente As String, ByVal hastaCliente As String, ByVal desdeTecnico As String, ByVal hastaTecnico As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal detalle As Byte, ByVal condicion As String, ByVal titulo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' FECHACIERRE IS NOT NULL is part of the fixed filter, so condicion can only narrow the
        ' closed orders further, and it must be empty or start with AND. The ORDER BY is complete
        ' here and sorts on the raw FECHACIERRE column, not the dd/mm/yyyy text FECCIERRE.
        sql = " SELECT S.CODSUCURSAL, " & _
    " REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSALORDEN, " & _
    " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
    " TC.CODCOMPROBANTE, " & _
    " REPLICATE('0',5-LEN(RTRIM(TC.NUMTIPOCOMPRO)))+LTRIM(RTRIM(TC.NUMTIPOCOMPRO)) AS NUMCOMPROBANTEORDEN, " & _
    " RTRIM(TC.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
    " OT.NUMOT, " & _
    " CONVERT(VARCHAR(10), OT.FECHAMOVIMIENTO, 103) AS FECMOVIMIENTO, " & _
    " CONVERT(VARCHAR(10), OT.FECHAPROCESO, 103) AS FECPROCESO, " & _
    " CONVERT(VARCHAR(10), OT.FECHACIERRE, 103) AS FECCIERRE, " & _
    " CL.CODCLIENTE, RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, LTRIM(RTRIM(CL.APELLIDO)+' '+RTRIM(CL.NOMBRE)) AS DESCLIENTE, " & _
    " T.CODTECNICO, RTRIM(T.NUMTECNICO) AS NUMTECNICO, RTRIM(T.DESTECNICO) AS DESTECNICO, " & _
    " OT.MARCA, OT.MODELO, OT.ESN, " & _
    " CASE ISNULL(OT.ESTADO, 0) WHEN 0 THEN 'No' ELSE 'Si' END AS GARANTIA, " & _
    " RTRIM(OT.OBSERVACION) AS OBSERVACION, RTRIM(OTD.DESCRIPCION) AS DESCRIPCION, OTD.CODDETALLE AS LINEA " & _
    " FROM OTCABECERA OT INNER JOIN SUCURSAL S ON OT.CODSUCURSAL = S.CODSUCURSAL " & _
    " INNER JOIN TIPOCOMPROBANTE TC ON OT.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
    " INNER JOIN CLIENTES CL ON OT.CODCLIENTE = CL.CODCLIENTE " & _
    " INNER JOIN OTTECNICO T ON OT.CODTECNICO = T.CODTECNICO " & _
    " INNER JOIN OTPROBLEMADETALLE OTD ON OT.CODOT = OTD.CODOT " & _
    " WHERE OT.CODEMPRESA = " & empCodigo & " AND OT.FECHACIERRE IS NOT NULL " & condicion & " ORDER BY NUMSUCURSALORDEN, OT.FECHACIERRE, NUMCOMPROBANTEORDEN, NUMOT, LINEA "
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr.Item("NUMSUCURSAL")
                row.Item("Campo2") = dr.Item("DESSUCURSAL")
                ' Campo3 carries the closure date. Campo5 and Campo9 receive the movement and
                ' process dates below, where the client report puts the comprobante description
                ' and technician number.
                row.Item("Campo3") = dr.Item("FECCIERRE")
                row.Item("Campo4") = dr.Item("NUMCOMPROBANTE")
                row.Item("Campo6") = dr.Item("NUMOT")
                row.Item("Campo7") = dr.Item("NUMCLIENTE")
                row.Item("Campo8") = dr.Item("DESCLIENTE")
                row.Item("Campo10") = dr.Item("DESTECNICO")
                row.Item("Campo11") = dr.Item("OBSERVACION")
                row.Item("Campo12") = dr.Item("DESCRIPCION")
                row.Item("Campo13") = dr.Item("MARCA")
                row.Item("Campo14") = dr.Item("MODELO")
                row.Item("Campo15") = dr.Item("ESN")
                row.Item("Campo16") = dr.Item("GARANTIA")
                row.Item("Numero1") = dr.Item("LINEA")
                row.Item("Campo5") = dr.Item("FECMOVIMIENTO")
                row.Item("Campo9") = dr.Item("FECPROCESO")
                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' The header has the same ranges as the client report but no Campo14 date label, since
            ' the date basis here is fixed.
            row = ds.Tables("Cabecera").NewRow
            row.Item("Numero2") = titulo
            row.Item("Campo1") = empDescripcion
            row.Item("Campo2") = desdeSucursal
            row.Item("Campo3") = hastaSucursal
            row.Item("Campo4") = desdeComprobante
            row.Item("Campo5") = hastaComprobante
            row.Item("Campo6") = desdeNumero
            row.Item("Campo7") = hastaNumero
            row.Item("Campo8") = desdeCliente
            row.Item("Campo9") = hastaCliente
            row.Item("Campo10") = desdeTecnico
            row.Item("Campo11") = hastaTecnico
            row.Item("Campo12") = desdeFecha
            row.Item("Campo13") = hastaFecha
            ' detalle goes to Numero1 and titulo to Numero2, as in the other work order reports.
            row.Item("Numero1") = detalle
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Same structure as infOrdenTrabajoCerradaFecha, keyed on FECHAAUTORI instead of FECHACIERRE.
    ''' </summary>
    Public Function infOrdenTrabajoAutorizadaFecha(ByVal desdeSucursal As String, ByVal hastaSucursal As String, ByVal desdeComprobante As String, ByVal hastaComprobante As String, ByVal desdeNumero As String, ByVal hastaNumero As String, ByVal desdeCliente As String, ByVal hastaCliente As String, ByVal desdeTecnico As String, ByVal hastaTecnico As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal detalle As Byte, ByVal condicion As String, ByVal titulo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' Only orders with a non-null FECHAAUTORI are listed, sorted by branch, then that raw
        ' date, then comprobante, order number and line; condicion must be empty or start with
        ' AND.
        sql = " SELECT S.CODSUCURSAL, " & _
    " REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSALORDEN, " & _
    " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
    " TC.CODCOMPROBANTE, " & _
    " REPLICATE('0',5-LEN(RTRIM(TC.NUMTIPOCOMPRO)))+LTRIM(RTRIM(TC.NUMTIPOCOMPRO)) AS NUMCOMPROBANTEORDEN, " & _
    " RTRIM(TC.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
    " OT.NUMOT, " & _
    " CONVERT(VARCHAR(10), OT.FECHAMOVIMIENTO, 103) AS FECMOVIMIENTO, " & _
    " CONVERT(VARCHAR(10), OT.FECHAPROCESO, 103) AS FECPROCESO, " & _
    " CONVERT(VARCHAR(10), OT.FECHACIERRE, 103) AS FECCIERRE, " & _
    " CONVERT(VARCHAR(10), OT.FECHAAUTORI, 103) AS FECAUTORI, " & _
    " CL.CODCLIENTE, RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, LTRIM(RTRIM(CL.APELLIDO)+' '+RTRIM(CL.NOMBRE)) AS DESCLIENTE, " & _
    " T.CODTECNICO, RTRIM(T.NUMTECNICO) AS NUMTECNICO, RTRIM(T.DESTECNICO) AS DESTECNICO, " & _
    " OT.MARCA, OT.MODELO, OT.ESN, " & _
    " CASE ISNULL(OT.ESTADO, 0) WHEN 0 THEN 'No' ELSE 'Si' END AS GARANTIA, " & _
    " RTRIM(OT.OBSERVACION) AS OBSERVACION, RTRIM(OTD.DESCRIPCION) AS DESCRIPCION, OTD.CODDETALLE AS LINEA " & _
    " FROM OTCABECERA OT INNER JOIN SUCURSAL S ON OT.CODSUCURSAL = S.CODSUCURSAL " & _
    " INNER JOIN TIPOCOMPROBANTE TC ON OT.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
    " INNER JOIN CLIENTES CL ON OT.CODCLIENTE = CL.CODCLIENTE " & _
    " INNER JOIN OTTECNICO T ON OT.CODTECNICO = T.CODTECNICO " & _
    " INNER JOIN OTPROBLEMADETALLE OTD ON OT.CODOT = OTD.CODOT " & _
    " WHERE OT.CODEMPRESA = " & empCodigo & " AND OT.FECHAAUTORI IS NOT NULL " & condicion & " ORDER BY NUMSUCURSALORDEN, OT.FECHAAUTORI, NUMCOMPROBANTEORDEN, NUMOT, LINEA "
        ' Error handling matches the other report methods: a message box, a partially filled ds
        ' returned, and the connection closed in Finally.
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr.Item("NUMSUCURSAL")
                row.Item("Campo2") = dr.Item("DESSUCURSAL")
                ' Campo3 shows FECHAAUTORI as dd/mm/yyyy text.
                row.Item("Campo3") = dr.Item("FECAUTORI")
                row.Item("Campo4") = dr.Item("NUMCOMPROBANTE")
                row.Item("Campo6") = dr.Item("NUMOT")
                row.Item("Campo7") = dr.Item("NUMCLIENTE")
                row.Item("Campo8") = dr.Item("DESCLIENTE")
                row.Item("Campo10") = dr.Item("DESTECNICO")
                row.Item("Campo11") = dr.Item("OBSERVACION")
                row.Item("Campo12") = dr.Item("DESCRIPCION")
                row.Item("Campo13") = dr.Item("MARCA")
                row.Item("Campo14") = dr.Item("MODELO")
                row.Item("Campo15") = dr.Item("ESN")
                row.Item("Campo16") = dr.Item("GARANTIA")
                row.Item("Numero1") = dr.Item("LINEA")
                ' Campo5 and Campo9 take the movement and process dates, replacing the comprobante
                ' description and technician number used by the client report.
                row.Item("Campo5") = dr.Item("FECMOVIMIENTO")
                row.Item("Campo9") = dr.Item("FECPROCESO")
                ds.Tables("Detalle").Rows.Add(row)
            End While
            row = ds.Tables("Cabecera").NewRow
            row.Item("Numero2") = titulo
            row.Item("Campo1") = empDescripcion
            row.Item("Campo2") = desdeSucursal
            row.Item("Campo3") = hastaSucursal
            row.Item("Campo4") = desdeComprobante
            row.Item("Campo5") = hastaComprobante
            row.Item("Campo6") = desdeNumero
            row.Item("Campo7") = hastaNumero
            row.Item("Campo8") = desdeCliente
            row.Item("Campo9") = hastaCliente
            row.Item("Campo10") = desdeTecnico
            row.Item("Campo11") = hastaTecnico
            row.Item("Campo12") = desdeFecha
            row.Item("Campo13") = hastaFecha
            row.Item("Numero1") = detalle
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Builds the same query and Detalle rows as infOrdenTrabajoCliente but takes no titulo, so the
    ''' header's Numero2 is never set.
    ''' </summary>
    Public Function infOrdenTrabajoConsulta(ByVal desdeSucursal As String, ByVal hastaSucursal As String, ByVal desdeComprobante As String, ByVal hastaComprobante As String, ByVal desdeNumero As String, ByVal hastaNumero As String, ByVal desdeCliente As String, ByVal hastaCliente As String, ByVal desdeTecnico As String, ByVal hastaTecnico As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal tipo As Byte, ByVal detalle As Byte, ByVal condicion As String) As DataSet
        ds.Clear()
        sql = ""
        ' Same padding and join rules as infOrdenTrabajoCliente: sort keys are zero-padded text,
        ' orders without problem lines are dropped, and condicion must be empty or begin with AND.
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
    " T.CODTECNICO, RTRIM(T.NUMTECNICO) AS NUMTECNICO, RTRIM(T.DESTECNICO) AS DESTECNICO, " & _
    " OT.MARCA, OT.MODELO, OT.ESN, " & _
    " CASE ISNULL(OT.ESTADO, 0) WHEN 0 THEN 'No' ELSE 'Si' END AS GARANTIA, " & _
    " RTRIM(OT.OBSERVACION) AS OBSERVACION, RTRIM(OTD.DESCRIPCION) AS DESCRIPCION, OTD.CODDETALLE AS LINEA " & _
    " FROM OTCABECERA OT INNER JOIN SUCURSAL S ON OT.CODSUCURSAL = S.CODSUCURSAL " & _
    " INNER JOIN TIPOCOMPROBANTE TC ON OT.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
    " INNER JOIN CLIENTES CL ON OT.CODCLIENTE = CL.CODCLIENTE " & _
    " INNER JOIN OTTECNICO T ON OT.CODTECNICO = T.CODTECNICO " & _
    " INNER JOIN OTPROBLEMADETALLE OTD ON OT.CODOT = OTD.CODOT " & _
    " WHERE OT.CODEMPRESA = " & empCodigo & " " & condicion & " ORDER BY NUMSUCURSALORDEN, "
        ' One of these branches must complete the ORDER BY, which otherwise ends with a trailing
        ' comma. tipo 0 sorts by movement date and any other value by process date.
        If tipo = 0 Then
            sql &= "NUMCLIENTEORDEN, OT.FECHAMOVIMIENTO, NUMCOMPROBANTEORDEN, NUMOT, LINEA "
        Else
            sql &= "NUMCLIENTEORDEN, OT.FECHAPROCESO, NUMCOMPROBANTEORDEN, NUMOT, LINEA "
        End If
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            ' One Detalle row per order and problem line, mapped exactly as in
            ' infOrdenTrabajoCliente.
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr.Item("NUMSUCURSAL")
                row.Item("Campo2") = dr.Item("DESSUCURSAL")
                ' Campo3 follows the same tipo choice as the sort.
                If tipo = 0 Then
                    row.Item("Campo3") = dr.Item("FECMOVIMIENTO")
                Else
                    row.Item("Campo3") = dr.Item("FECPROCESO")
                End If
                row.Item("Campo4") = dr.Item("NUMCOMPROBANTE")
                row.Item("Campo5") = dr.Item("DESCOMPROBANTE")
                row.Item("Campo6") = dr.Item("NUMOT")
                row.Item("Campo7") = dr.Item("NUMCLIENTE")
                row.Item("Campo8") = dr.Item("DESCLIENTE")
                row.Item("Campo9") = dr.Item("NUMTECNICO")
                row.Item("Campo10") = dr.Item("DESTECNICO")
                row.Item("Campo11") = dr.Item("OBSERVACION")
                row.Item("Campo12") = dr.Item("DESCRIPCION")
                row.Item("Campo13") = dr.Item("MARCA")
                row.Item("Campo14") = dr.Item("MODELO")
                row.Item("Campo15") = dr.Item("ESN")
                row.Item("Campo16") = dr.Item("GARANTIA")
                row.Item("Numero1") = dr.Item("LINEA")
                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' The header is filled as in infOrdenTrabajoCliente apart from Numero2.
            row = ds.Tables("Cabecera").NewRow
            row.Item("Campo1") = empDescripcion
            row.Item("Campo2") = desdeSucursal
            row.Item("Campo3") = hastaSucursal
            row.Item("Campo4") = desdeComprobante
            row.Item("Campo5") = hastaComprobante
            row.Item("Campo6") = desdeNumero
            row.Item("Campo7") = hastaNumero
            row.Item("Campo8") = desdeCliente
            row.Item("Campo9") = hastaCliente
            row.Item("Campo10") = desdeTecnico
            row.Item("Campo11") = hastaTecnico
            row.Item("Campo12") = desdeFecha
            row.Item("Campo13") = hastaFecha
            ' The Campo14 label tells which date Campo3 and the sort used.
            If tipo = 0 Then
                row.Item("Campo14") = "Movimiento"
            Else
                row.Item("Campo14") = "Proceso"
            End If
            ' detalle goes to Numero1, as in the other work order headers.
            row.Item("Numero1") = detalle
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        ' Returns the shared ds, which the next report call clears.
        Return ds
    End Function

#End Region

End Class
