Imports BD.ABD
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Funcion.Funcion
Imports System.math
Partial Public Class Informes

    ''' <summary>
    ''' Builds the permissions report: one Detalle row per module-user permission of the current
    ''' company, plus one Cabecera row with the title code and the system and user range labels. The
    ''' four range strings are only printed in the header; the rows returned are limited solely by
    ''' empCodigo and the filter text in condiciones.
    ''' </summary>
    Public Function infRangoPermisos(ByVal desdesistema As String, ByVal hastasistema As String, ByVal desdeUsuario As String, ByVal hastaUsuario As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet
        ' ds is shared by the reports in this class, so its rows are cleared before reloading;
        ' otherwise the previous report's detail lines would remain in the result.
        ds.Clear()
        sql = ""

        ' Each permission flag becomes 'No' when it equals 0 and 'Si' otherwise; a NULL flag fails
        ' the = 0 test and so also prints 'Si'. CODIGOORDEN left-pads the system number with zeros
        ' to five characters, so '42' becomes '00042'. condiciones is spliced after the company
        ' filter, so it must be empty or begin with AND.
        sql = " SELECT MU.CODMODULO AS CODMODULO, " & _
                " REPLICATE('0',5-LEN(RTRIM(S.NUMSISTEMAS)))+LTRIM(RTRIM(S.NUMSISTEMAS)) AS CODIGOORDEN, " & _
                " CASE " & _
                " WHEN  MU.[SELECT] = 0 THEN 'No' ELSE 'Si' END AS SELECTS, " & _
                " CASE WHEN MU.[INSERT] = 0 THEN 'No' ELSE 'Si'  END AS INSERTS, " & _
                " CASE WHEN  MU.[UPDATE] = 0 THEN 'No' ELSE 'Si' END AS UPDATES, " & _
                " CASE WHEN MU.[DELETE] = 0 THEN 'No' ELSE 'Si' END  AS DELETES, " & _
                " CASE WHEN MU.[PRINT] = 0 THEN 'No' ELSE 'Si'  END AS PRINTS, " & _
                " CASE WHEN MU.[LIMITECREDITO] = 0 THEN 'No' ELSE 'Si'END AS LIMITECREDITO, " & _
                " CASE WHEN MU.[DESC] = 0 THEN 'No'ELSE 'Si' END AS DESCUENTOS, " & _
                " CASE WHEN MU.VENCIDAS = 0 THEN 'No' ELSE 'Si' END AS VENCIDAS, " & _
                " CASE WHEN  MU.ANULAR = 0 THEN 'No' ELSE 'Si' END AS ANULAR, " & _
                " RTRIM(M.DESMODULO) AS DESMODULO, RTRIM(U.DESUSUARIO) AS DESUSUARIO, " & _
                " RTRIM(S.DESSISTEMAS) AS DESSISTEMA, RTRIM(S.NUMSISTEMAS) AS NUMSISTEMA " & _
                " FROM MODULOUSUARIO MU " & _
                " INNER JOIN USUARIO U ON MU.CODUSUARIO = U.CODUSUARIO " & _
                " INNER JOIN MODULOS M ON MU.CODMODULO = M.CODMODULO " & _
                " INNER JOIN SISTEMAS S ON M.CODSISTEMAS = S.CODSISTEMAS " & _
                " WHERE MU.CODEMPRESA  = " & Me.empCodigo & "  " & condiciones & "  ORDER BY DESSISTEMA, DESMODULO "

        Try
            ' Loading the XML at direccion supplies the Detalle and Cabecera tables with their
            ' generic Campo/Numero columns; if either table is missing, the table lookups below
            ' throw and control drops to the Catch.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' Rows are read one at a time and appended to Detalle in the order the query sorted
            ' them, by system and then by module description, so the report's grouping comes from
            ' that ORDER BY.
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                ' The report columns are generic, so the meaning of each CampoN is fixed only by
                ' this mapping; the report layout must read the same slots, for example Campo5 for
                ' insert rights and Campo8 for select rights.
                row.Item("Campo1") = dr.Item("NUMSISTEMA")
                row.Item("Campo2") = dr.Item("DESSISTEMA")
                row.Item("Campo3") = dr.Item("DESMODULO")
                row.Item("Campo4") = dr.Item("DESUSUARIO")
                row.Item("Campo5") = dr.Item("INSERTS")
                row.Item("Campo6") = dr.Item("UPDATES")
                row.Item("Campo7") = dr.Item("DELETES")
                row.Item("Campo8") = dr.Item("SELECTS")
                row.Item("Campo9") = dr.Item("PRINTS")
                row.Item("Campo10") = dr.Item("LIMITECREDITO")
                row.Item("Campo11") = dr.Item("DESCUENTOS")
                row.Item("Campo12") = dr.Item("VENCIDAS")
                row.Item("Campo13") = dr.Item("ANULAR")

                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' The header row is added only after every detail row has been read, so an exception
            ' earlier leaves Detalle partly filled and Cabecera empty.
            row = ds.Tables("Cabecera").NewRow
            row.Item("Numero1") = titulo
            row.Item("Campo1") = Me.empDescripcion
            row.Item("Campo2") = desdesistema
            row.Item("Campo3") = hastasistema
            row.Item("Campo4") = desdeUsuario
            row.Item("Campo5") = hastaUsuario
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            ' Errors are shown to the user instead of being propagated, so callers get ds back
            ' either way and cannot tell a failed query from an empty one.
            MsgBox(ex.ToString)
        Finally
            ' Runs on success and failure alike, so the connection opened by ser.Abrir is released
            ' even when ReadXml or the reader throws.
            ser.Cerrar(sqlc)

        End Try

        Return ds

    End Function


    ''' <summary>
    ''' Audit-trail report sorted by date: one Detalle row per AUDITORIAMOVIMIENTOS entry of the
    ''' current company, plus a header row echoing the user and date ranges. Apart from the ORDER
    ''' BY, it builds the same query and column mapping as infMovimientosActPorMov and
    ''' infMovimientosActPorUsuario, so a change to one of the three usually has to be repeated in
    ''' the other two.
    ''' </summary>
    Public Function infMovimientosActPorFecha(ByVal desdeUsuario As String, ByVal hastaUsuario As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet
        ds.Clear()
        sql = ""

        ' The CASE tests INSERTAR, then MODIFICAR, then ELIMINAR, so the first flag equal to 1
        ' decides the text, and an entry with none set gets a NULL ABM. Style 103 renders FECHA as
        ' dd/mm/yyyy and style 108 as hh:mi:ss, which fits in VARCHAR(10). Sorting uses
        ' ORDENFECHA, the DATETIME value, because ordering by the dd/mm/yyyy text would sort by
        ' day of month before month and year.
        sql = " SELECT A.CODIGO AS NUMEROABM, E.NOMFANTASIA AS EMPRESA, A.MOVIMIENTO AS MOVIMIENTO, " & _
        " A.SUCURSAL AS SUCURSAL, A.COMPROBANTE AS COMPROBANTE, " & _
        " A.IMPORTE, " & _
        " A.NUMERO AS NUMERO, A.MONEDA AS MONEDA, A.COTIZACION1, A.COTIZACION2, " & _
        " A.FECHAMOVIMIENTO, A.FECHAPROCESO,A.DETALLE AS LINEASDETALLE, " & _
        " A.USUARIO, A.NIVEL, " & _
        " CASE " & _
        " WHEN A.INSERTAR = 1 THEN 'Registro creado' " & _
        " WHEN A.MODIFICAR = 1 THEN 'Registro modificado' " & _
        " WHEN A.ELIMINAR = 1 THEN 'Registro eliminado' " & _
        " END AS ABM, " & _
        " CONVERT(DATETIME, A.FECHA) AS ORDENFECHA, " & _
        " CONVERT(VARCHAR(10), A.FECHA, 103) AS FECHAABM, " & _
        " CONVERT(VARCHAR(10), A.FECHA, 108) AS HORAABM " & _
        " FROM AUDITORIAMOVIMIENTOS A INNER JOIN EMPRESA E ON A.EMPRESA = E.CODEMPRESA " & _
        " WHERE E.CODEMPRESA = " & Me.empCodigo & " " & condiciones & " ORDER BY ORDENFECHA, A.USUARIO, MOVIMIENTO "
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                ' Numero1 holds the audit entry's CODIGO, and Campo5 and Campo6 get the separate
                ' date and time strings; ORDENFECHA serves only for ordering and is not copied.
                row.Item("Numero1") = dr.Item("NUMEROABM")
                row.Item("Campo1") = dr.Item("SUCURSAL")
                row.Item("Campo2") = dr.Item("COMPROBANTE")
                row.Item("Campo3") = dr.Item("USUARIO")
                row.Item("Campo4") = dr.Item("NIVEL")
                row.Item("Campo5") = dr.Item("FECHAABM")
                row.Item("Campo6") = dr.Item("HORAABM")
                row.Item("Campo7") = dr.Item("MOVIMIENTO")
                ' A NULL ABM from the query is written into Campo8 as DBNull.
                row.Item("Campo8") = dr.Item("ABM")
                row.Item("Campo9") = dr.Item("MONEDA")
                row.Item("Campo10") = dr.Item("FECHAMOVIMIENTO")
                row.Item("Campo11") = dr.Item("FECHAPROCESO")
                row.Item("Campo12") = dr.Item("LINEASDETALLE")
                row.Item("Campo13") = dr.Item("NUMERO")
                row.Item("Campo14") = dr.Item("IMPORTE")
                row.Item("Campo15") = dr.Item("COTIZACION1")
                row.Item("Campo16") = dr.Item("COTIZACION2")

                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' The user range goes to Campo2 and Campo3 and the date range to Campo4 and Campo5;
            ' they are labels only, since the actual filtering is in condiciones.
            row = ds.Tables("Cabecera").NewRow
            row.Item("Numero1") = titulo
            row.Item("Campo1") = Me.empDescripcion
            row.Item("Campo2") = desdeUsuario
            row.Item("Campo3") = hastaUsuario
            row.Item("Campo4") = desdeFecha
            row.Item("Campo5") = hastaFecha
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)

        End Try

        Return ds

    End Function

    ''' <summary>
    ''' Same audit report, ordered by movement type first, then chronologically and by user, so
    ''' entries of one kind of movement are grouped together.
    ''' </summary>
    Public Function infMovimientosActPorMov(ByVal desdeUsuario As String, ByVal hastaUsuario As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet
        ds.Clear()
        sql = ""

        ' Only the final ORDER BY differs from infMovimientosActPorFecha; ORDENFECHA still gives
        ' true chronological order inside each movement.
        sql = " SELECT A.CODIGO AS NUMEROABM, E.NOMFANTASIA AS EMPRESA, A.MOVIMIENTO AS MOVIMIENTO, " & _
        " A.SUCURSAL AS SUCURSAL, A.COMPROBANTE AS COMPROBANTE, " & _
        " A.IMPORTE, " & _
        " A.NUMERO AS NUMERO, A.MONEDA AS MONEDA, A.COTIZACION1, A.COTIZACION2, " & _
        " A.FECHAMOVIMIENTO, A.FECHAPROCESO,A.DETALLE AS LINEASDETALLE, " & _
        " A.USUARIO, A.NIVEL, " & _
        " CASE " & _
        " WHEN A.INSERTAR = 1 THEN 'Registro creado' " & _
        " WHEN A.MODIFICAR = 1 THEN 'Registro modificado' " & _
        " WHEN A.ELIMINAR = 1 THEN 'Registro eliminado' " & _
        " END AS ABM, " & _
        " CONVERT(DATETIME, A.FECHA) AS ORDENFECHA, " & _
        " CONVERT(VARCHAR(10), A.FECHA, 103) AS FECHAABM, " & _
        " CONVERT(VARCHAR(10), A.FECHA, 108) AS HORAABM " & _
        " FROM AUDITORIAMOVIMIENTOS A INNER JOIN EMPRESA E ON A.EMPRESA = E.CODEMPRESA " & _
        " WHERE E.CODEMPRESA = " & Me.empCodigo & " " & condiciones & " ORDER BY MOVIMIENTO, ORDENFECHA, A.USUARIO "

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Numero1") = dr.Item("NUMEROABM")
                row.Item("Campo1") = dr.Item("SUCURSAL")
                row.Item("Campo2") = dr.Item("COMPROBANTE")
                row.Item("Campo3") = dr.Item("USUARIO")
                row.Item("Campo4") = dr.Item("NIVEL")
                row.Item("Campo5") = dr.Item("FECHAABM")
                row.Item("Campo6") = dr.Item("HORAABM")
                row.Item("Campo7") = dr.Item("MOVIMIENTO")
                row.Item("Campo8") = dr.Item("ABM")
                row.Item("Campo9") = dr.Item("MONEDA")
                row.Item("Campo10") = dr.Item("FECHAMOVIMIENTO")
                row.Item("Campo11") = dr.Item("FECHAPROCESO")
                row.Item("Campo12") = dr.Item("LINEASDETALLE")
                row.Item("Campo13") = dr.Item("NUMERO")
                row.Item("Campo14") = dr.Item("IMPORTE")
                row.Item("Campo15") = dr.Item("COTIZACION1")
                row.Item("Campo16") = dr.Item("COTIZACION2")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            row = ds.Tables("Cabecera").NewRow
            row.Item("Numero1") = titulo
            row.Item("Campo1") = Me.empDescripcion
            row.Item("Campo2") = desdeUsuario
            row.Item("Campo3") = hastaUsuario
            row.Item("Campo4") = desdeFecha
            row.Item("Campo5") = hastaFecha
            ds.Tables("Cabecera").Rows.Add(row)
            
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Same audit report, grouped by user, then in chronological order, then by movement.
    ''' </summary>
    Public Function infMovimientosActPorUsuario(ByVal desdeUsuario As String, ByVal hastaUsuario As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet
        ds.Clear()
        sql = ""

        sql = " SELECT A.CODIGO AS NUMEROABM, E.NOMFANTASIA AS EMPRESA, A.MOVIMIENTO AS MOVIMIENTO, " & _
        " A.SUCURSAL AS SUCURSAL, A.COMPROBANTE AS COMPROBANTE, " & _
        " A.IMPORTE, " & _
        " A.NUMERO AS NUMERO, A.MONEDA AS MONEDA, A.COTIZACION1, A.COTIZACION2, " & _
        " A.FECHAMOVIMIENTO, A.FECHAPROCESO,A.DETALLE AS LINEASDETALLE, " & _
        " A.USUARIO, A.NIVEL, " & _
        " CASE " & _
        " WHEN A.INSERTAR = 1 THEN 'Registro creado' " & _
        " WHEN A.MODIFICAR = 1 THEN 'Registro modificado' " & _
        " WHEN A.ELIMINAR = 1 THEN 'Registro eliminado' " & _
        " END AS ABM, " & _
        " CONVERT(DATETIME, A.FECHA) AS ORDENFECHA, " & _
        " CONVERT(VARCHAR(10), A.FECHA, 103) AS FECHAABM, " & _
        " CONVERT(VARCHAR(10), A.FECHA, 108) AS HORAABM " & _
        " FROM AUDITORIAMOVIMIENTOS A INNER JOIN EMPRESA E ON A.EMPRESA = E.CODEMPRESA " & _
        " WHERE E.CODEMPRESA = " & Me.empCodigo & " " & condiciones & " ORDER BY  A.USUARIO, ORDENFECHA, MOVIMIENTO "
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            ' Rows are appended in reader order, so the per-user grouping seen in the report comes
            ' entirely from the ORDER BY on A.USUARIO.
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Numero1") = dr.Item("NUMEROABM")
                row.Item("Campo1") = dr.Item("SUCURSAL")
                row.Item("Campo2") = dr.Item("COMPROBANTE")
                row.Item("Campo3") = dr.Item("USUARIO")
                row.Item("Campo4") = dr.Item("NIVEL")
                row.Item("Campo5") = dr.Item("FECHAABM")
                row.Item("Campo6") = dr.Item("HORAABM")
                row.Item("Campo7") = dr.Item("MOVIMIENTO")
                row.Item("Campo8") = dr.Item("ABM")
                row.Item("Campo9") = dr.Item("MONEDA")
                row.Item("Campo10") = dr.Item("FECHAMOVIMIENTO")
                row.Item("Campo11") = dr.Item("FECHAPROCESO")
                row.Item("Campo12") = dr.Item("LINEASDETALLE")
                row.Item("Campo13") = dr.Item("NUMERO")
                row.Item("Campo14") = dr.Item("IMPORTE")
                row.Item("Campo15") = dr.Item("COTIZACION1")
                row.Item("Campo16") = dr.Item("COTIZACION2")

                ds.Tables("Detalle").Rows.Add(row)
            End While

            row = ds.Tables("Cabecera").NewRow
            row.Item("Numero1") = titulo
            row.Item("Campo1") = Me.empDescripcion
            row.Item("Campo2") = desdeUsuario
            row.Item("Campo3") = hastaUsuario
            row.Item("Campo4") = desdeFecha
            row.Item("Campo5") = hastaFecha
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)

        End Try

        Return ds

    End Function

    ''' <summary>
    ''' Transfer report: one Detalle row per product line of each branch-to-branch transfer, with
    ''' quantity, last cost and the line total both in the transfer's own currency and converted to
    ''' the report currency given by codMoneda and cotizacion. The descriptive range arguments only
    ''' fill the header, and canDecimales sets the rounding both in SQL and in the conversion.
    ''' </summary>
    Public Function InfMovimientoTransferencias(ByVal codMoneda As Long, ByVal moneda_informe As String, ByVal cotizacion As String, ByVal canDecimales As Integer, ByVal sucursal_desde_origen As String, ByVal suc_descripcion_desde_origen As String, ByVal sucursal_hasta_origen As String, ByVal suc_descripcion_hasta_origen As String, ByVal sucursal_desde_destino As String, ByVal suc_descripcion_desde_destino As String, ByVal sucursal_hasta_destino As String, ByVal suc_descripcion_hasta_destino As String, ByVal producto_desde As String, ByVal producto_descripcion_desde As String, ByVal producto_hasta As String, ByVal producto_descripcion_hasta As String, ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet
        ds.Clear()
        sql = ""


        ' The line total is quantity times last cost, rounded in SQL to canDecimales places; for
        ' example, 3 × 0.333 with 2 decimals gives 1.00. SUCURSAL is joined twice, as SO for the
        ' origin and SD for the destination. Because condiciones is followed directly by ORDER BY
        ' with no space, a non-empty filter must start with AND and end with a space.
        sql = "SELECT RTRIM(SO.NUMSUCURSAL) AS NUMSUCURSALORIGEN, RTRIM(SO.DESSUCURSAL) AS SUCURSALORIGEN, " & _
            "RTRIM(SD.NUMSUCURSAL) AS NUMSUCURSALDESTINO, RTRIM(SD.DESSUCURSAL) AS SUCURSALDESTINO, CONVERT(VARCHAR(10),T.FECHATRANSFERENCIA,103) AS FECHATRANSFERENCIA, " & _
            "RTRIM(TC.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(TC.DESCOMPROBANTE) AS TIPOCOMPROBANTE, " & _
            "RTRIM (T.NUMTRANSFERENCIA) AS NUMERO, M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, T.COTIZACION1 AS COTIZACION, " & _
            "RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, TD.CANTIDADTRANFERENCIA AS CANTIDAD, TD.COSTOULTIMO AS COSTOULTIMO, " & _
            "ROUND(TD.CANTIDADTRANFERENCIA * TD.COSTOULTIMO, " & canDecimales & ") AS TOTALTRANSFERENCIA " & _
            "FROM TRANFERENCIA T INNER JOIN SUCURSAL SO ON T.CODSUCURSAL = SO.CODSUCURSAL " & _
            "INNER JOIN SUCURSAL SD ON T.SUCURSALDESTINO = SD.CODSUCURSAL " & _
            "INNER JOIN TIPOCOMPROBANTE TC ON T.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
            "INNER JOIN MONEDA M ON T.CODMONEDA = M.CODMONEDA " & _
            "INNER JOIN TRANSFERENCIASDETALLE TD ON T.CODTRANSFERENCIA = TD.CODTRANSFERENCIA " & _
            "INNER JOIN PRODUCTOS P ON TD.CODPRODUCTO = P.CODPRODUCTO " & _
            "WHERE T.CODEMPRESA = " & empCodigo & " " & condiciones & "ORDER BY NUMSUCURSALORIGEN, NUMSUCURSALDESTINO, P.CODIGOBARRA, M.NUMMONEDA, NUMCOMPROBANTE, NUMERO "

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                ' Detalle slots are not in numeric order: the origin branch goes in Campo1 and
                ' Campo15, the destination in Campo14 and Campo16, and the amounts in Numero4 to
                ' Numero8, so the layout must follow this mapping rather than the column numbers.
                row.Item("Campo1") = dr.Item("NUMSUCURSALORIGEN")
                row.Item("Campo15") = dr.Item("SUCURSALORIGEN")
                row.Item("Campo14") = dr.Item("NUMSUCURSALDESTINO")
                row.Item("Campo16") = dr.Item("SUCURSALDESTINO")
                row.Item("Campo2") = dr.Item("FECHATRANSFERENCIA")
                row.Item("Campo3") = dr.Item("NUMCOMPROBANTE")
                row.Item("Campo4") = dr.Item("NUMERO")
                row.Item("Campo6") = dr.Item("MONEDA")
                row.Item("Campo9") = dr.Item("NUMMONEDA")
                row.Item("Numero4") = dr.Item("COTIZACION")
                row.Item("Campo7") = dr.Item("CODIGO")
                row.Item("Campo8") = dr.Item("DESCRIPCION")
                row.Item("Numero5") = dr.Item("CANTIDAD")
                row.Item("Numero6") = dr.Item("COSTOULTIMO")
                row.Item("Numero7") = dr.Item("TOTALTRANSFERENCIA")
                ' When the transfer already uses the report currency, its total is copied
                ' unchanged; otherwise it is converted as total × transfer rate ÷ report rate and
                ' rounded to canDecimales. For example, a total of 100 at rate 40 with cotizacion
                ' "20" gives 200. cotizacion is text and is converted to a number at run time by
                ' the division.
                If codMoneda = dr.Item("CODMONEDA") Then
                    row.Item("Numero8") = dr.Item("TOTALTRANSFERENCIA")
                Else
                    row.Item("Numero8") = Math.Round((dr.Item("TOTALTRANSFERENCIA") * dr.Item("COTIZACION")) / cotizacion, canDecimales)
                End If

                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' In Cabecera the same slot numbers mean different things than in Detalle; for
            ' example, Campo14 and Campo15 here hold the date range. "campo13" resolves to Campo13
            ' because DataColumnCollection lookup falls back to a case-insensitive match.
            row = ds.Tables("Cabecera").NewRow
            row.Item("Numero1") = titulo
            row.Item("Campo1") = Me.empDescripcion
            row.Item("Campo2") = sucursal_desde_origen
            row.Item("Campo16") = suc_descripcion_desde_origen
            row.Item("Campo3") = sucursal_hasta_origen
            row.Item("Campo10") = sucursal_desde_destino
            row.Item("Campo11") = suc_descripcion_desde_destino
            row.Item("Campo12") = sucursal_hasta_destino
            row.Item("Campo17") = suc_descripcion_hasta_origen
            row.Item("campo13") = suc_descripcion_hasta_destino
            row.Item("Campo4") = producto_desde
            row.Item("Campo18") = producto_descripcion_desde
            row.Item("Campo5") = producto_hasta
            row.Item("Campo19") = producto_descripcion_hasta
            row.Item("Campo14") = fecha_desde
            row.Item("Campo15") = fecha_hasta
            ' The report currency name and its rate text are stored so the header can show which
            ' currency Numero8 was converted into.
            row.Item("Campo28") = moneda_informe
            row.Item("Campo29") = cotizacion
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds


    End Function
End Class
