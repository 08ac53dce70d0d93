Imports BD.ABD
Imports Funcion
Imports System.Data
Imports System.Data.SqlClient

Partial Public Class Informes

#Region "ARMA DATASET"


#End Region

#Region "Funciones para el Reporte del INFORMES"

    ''' <summary>
    ''' Builds report datasets for a price list, users, system modules and systems by running one
    ''' SQL query each, limited to the company in empCodigo, and copying the results into generic
    ''' Detalle and Cabecera tables. Each function clears the class-level ds, reloads its layout
    ''' from the XML at direccion, opens sqlc through ser, reads rows through dr, adds one header
    ''' row and closes the connection in Finally. Since ds, sql, cmd, dr and row are shared members,
    ''' the dataset returned by one call is the same object the next call clears and refills. Errors
    ''' show in a message box and the partly filled ds is still returned.
    ''' </summary>
    Public Function InfListaPrecio(ByVal sucursal_desde As String, _
                                    ByVal sucursal_hasta As String, _
                                    ByVal codigo_desde As String, _
                                    ByVal codigo_hasta As String, _
                                    ByVal familia_desde As String, _
                                    ByVal familia_hasta As String, _
                                    ByVal linea_desde As String, _
                                    ByVal linea_hasta As String, _
                                    ByVal rubro_desde As String, _
                                    ByVal rubro_hasta As String, _
                                    ByVal tipocliente_desde As String, _
                                    ByVal tipocliente_hasta As String, _
                                    ByVal moneda_desde As String, _
                                    ByVal moneda_hasta As String, _
                                    ByVal familia As String, _
                                    ByVal linea As String, _
                                    ByVal rubro As String, _
                                    ByVal titulo As Byte, _
                                    ByVal tipo As Byte, _
                                    Optional ByVal condiciones As String = "", _
                                    Optional ByVal orden As String = "") As DataSet

        ' Clearing first drops the rows left by whichever report function last used the shared
        ' dataset.
        ds.Clear()
        sql = ""
        ' Each ORDEN column left-pads a trimmed code with zeros so text sorting follows numeric
        ' order, e.g. NUMSUCURSAL '12' becomes REPLICATE('0',3)+'12' = '00012', which sorts after
        ' '00009'. PRECIOVENTA is the stored price times the coefficient of the product's IVA row,
        ' e.g. 100 * 1.5 = 150. PRECIOVENTAINFORME also multiplies by FACTORVENTA from the latest
        ' COTIZACION row of the price's currency. Because condiciones is pasted right after
        ' PRODUCTOACTIVO = 1, any filter it holds must begin with AND.
        sql = " SELECT REPLICATE('0',25-LEN(RTRIM(P.CODIGOBARRA)))+LTRIM(RTRIM(P.CODIGOBARRA)) AS ORDENCODIGO, " & _
                " REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS ORDENSUCURSAL, " & _
                " REPLICATE('0',5-LEN(RTRIM(F.NUMFAMILIA)))+LTRIM(RTRIM(F.NUMFAMILIA)) AS ORDENFAMILIA, " & _
                " REPLICATE('0',5-LEN(RTRIM(L.NUMLINEA)))+LTRIM(RTRIM(L.NUMLINEA)) AS ORDENLINEA, " & _
                " REPLICATE('0',5-LEN(RTRIM(R.NUMRUBRO)))+LTRIM(RTRIM(R.NUMRUBRO)) AS ORDENRUBRO, " & _
                " REPLICATE('0',5-LEN(RTRIM(T.NUMTIPOCLIENTE)))+LTRIM(RTRIM(T.NUMTIPOCLIENTE)) AS ORDENTIPOCLIENTE, " & _
                " REPLICATE('0',5-LEN(RTRIM(M.NUMMONEDA)))+LTRIM(RTRIM(M.NUMMONEDA)) AS ORDENMONEDA, " & _
                " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
                " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
                " RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, RTRIM(F.DESFAMILIA) AS FAMILIA, " & _
                " RTRIM(L.NUMLINEA) AS NUMLINEA, RTRIM(L.DESLINEA) AS LINEA, " & _
                " RTRIM(R.NUMRUBRO) AS NUMRUBRO, RTRIM(R.DESRUBRO) AS RUBRO, " & _
                " ((PR.PRECIOVENTA*I.COHEFICIENTE)) AS PRECIOVENTA, " & _
                " RTRIM(I.CODIVA) AS CODIGOIVA, " & _
                " I.COHEFICIENTE AS COHEFICIENTE, " & _
                " RTRIM(T.CODTIPOCLIENTE) AS CODIGOTIPOCLIENTE,RTRIM(T.NUMTIPOCLIENTE) AS NUMTIPOCLIENTE, " & _
                " RTRIM(T.DESTIPOCLIENTE) AS TIPOCLIENTE, " & _
                " (PR.PRECIOVENTA*I.COHEFICIENTE*(SELECT FACTORVENTA FROM COTIZACION WHERE CODMONEDA = M.CODMONEDA " & _
                " AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODMONEDA = M.CODMONEDA))) AS PRECIOVENTAINFORME, " & _
                " RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, M.CODMONEDA, " & _
                " RTRIM(PP.DESPRIORIDAD) AS PRIORIDAD " & _
                " FROM PRODUCTOS P " & _
                " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
                " INNER JOIN  LINEA L ON P.CODLINEA = L.CODLINEA " & _
                " INNER JOIN RUBRO R ON  P.CODRUBRO = R.CODRUBRO " & _
                " INNER JOIN  ESTADOPRODUCTO E ON P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO " & _
                " INNER JOIN  IVA I ON P.CODIVA = I.CODIVA " & _
                " INNER JOIN PRECIO PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
                " INNER JOIN PRECIOPRIORIDAD PP ON PR.CODPRIORIDAD = PP.CODPRIORIDAD " & _
                " INNER JOIN TIPOCLIENTE T ON PR.CODTIPOCLIENTE = T.CODTIPOCLIENTE " & _
                " INNER JOIN  SUCURSAL S ON PR.CODSUCURSAL = S.CODSUCURSAL " & _
                " INNER JOIN  MONEDA M ON  " & _
                " PR.CODMONEDA = M.CODMONEDA " & _
                " WHERE P.CODEMPRESA = " & empCodigo & " " & _
                " AND P.PRODUCTOACTIVO = 1 " & condiciones & " " & _
                " ORDER BY   "
        ' With tipo 1 the grouping columns sort by their zero-padded forms. Any other tipo sorts
        ' by the raw trimmed text, where '10' comes before '9'. orden is appended after the last
        ' sort column, so it must start with a comma to add more keys.
        If tipo = 1 Then
            sql &= " ORDENSUCURSAL, ORDENFAMILIA, ORDENLINEA, ORDENRUBRO, ORDENTIPOCLIENTE, ORDENMONEDA  " & orden & " "
        Else
            sql &= " NUMSUCURSAL, NUMFAMILIA, NUMLINEA, NUMRUBRO, NUMTIPOCLIENTE, NUMMONEDA " & orden & " "
        End If
        Try
            ' The XML at direccion must define the Detalle and Cabecera tables with the CampoN and
            ' Numero1 columns used below. Otherwise NewRow or a column assignment throws and
            ' control jumps to the Catch.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            ' One Detalle row per price row from the query, already in the ORDER BY sequence, so
            ' the report can group by sucursal, familia, linea, rubro, tipo de cliente and moneda
            ' in that order.
            Do While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("NUMSUCURSAL")
                row("Campo2") = dr("SUCURSAL")
                row("Campo3") = dr("NUMFAMILIA")
                row("Campo4") = dr("FAMILIA")
                row("Campo5") = dr("NUMLINEA")
                row("Campo6") = dr("LINEA")
                row("Campo7") = dr("NUMRUBRO")
                row("Campo8") = dr("RUBRO")
                row("Campo9") = dr("NUMTIPOCLIENTE")
                row("Campo10") = dr("TIPOCLIENTE")
                row("Campo11") = dr("NUMMONEDA")
                row("Campo12") = dr("MONEDA")
                row("Campo13") = dr("CODIGO")
                row("Campo14") = dr("DESCRIPCION")
                row("Campo15") = dr("PRIORIDAD")
                ' Numero1 takes PRECIOVENTA, the price times the coefficient, not the
                ' currency-multiplied PRECIOVENTAINFORME.
                row("Numero1") = dr("PRECIOVENTA")
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            ' A single Cabecera row carries the title flag, the company description and the
            ' familia, linea and rubro labels passed in by the caller.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = familia
            row("Campo3") = linea
            row("Campo4") = rubro

            ' The desde/hasta range labels are written only when a filter string was given. An
            ' unfiltered report leaves those header fields unset.
            If condiciones <> "" Then
                row("Campo5") = codigo_desde
                row("Campo6") = codigo_hasta
                row("Campo7") = familia_desde
                row("Campo8") = familia_hasta
                row("Campo9") = linea_desde
                row("Campo10") = linea_hasta
                row("Campo11") = rubro_desde
                row("Campo12") = rubro_hasta
                row("Campo13") = tipocliente_desde
                row("Campo14") = tipocliente_hasta
                row("Campo15") = moneda_desde
                row("Campo16") = moneda_hasta
                row("Campo17") = sucursal_desde
                row("Campo18") = sucursal_hasta
            End If
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' The exception text is shown to the user instead of being raised, so callers cannot
            ' tell a failed query from an empty result except by the message.
            MsgBox(ex.ToString)
        Finally
            ' Runs on success or failure, so the connection opened by ser.Abrir is handed back to
            ' ser.Cerrar on every path through the Try.
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    'USUARIOS
    Public Function infUsuarios() As DataSet
        ' Same clear, load layout, read, add header sequence as the price list, with no caller
        ' filters.
        ds.Clear()
        sql = ""

        ' NIVELCUENTA values other than 1, 2 or 3 fall through the CASE and yield NULL. Style 103
        ' formats FECGRA as dd/mm/yyyy. The correlated subquery looks up the name of the user in
        ' USUGRA within the same USUARIO table, giving NULL when no row matches.
        sql = " SELECT S.CODUSUARIO, RTRIM(S.DESUSUARIO) AS DESUSUARIO, " & _
                " CASE " & _
                " WHEN S.NIVELCUENTA = 1 THEN 'ADMINISTRADOR' " & _
                " WHEN S.NIVELCUENTA = 2 THEN 'SUPERVISOR' " & _
                " WHEN S.NIVELCUENTA = 3 THEN 'OPERADOR' " & _
                " END AS NIVELCUENTA, " & _
                " CONVERT(VARCHAR(10),S.FECGRA,103) AS FECHA , " & _
                " (SELECT DESUSUARIO FROM USUARIO U " & _
                " WHERE S.USUGRA = U.CODUSUARIO) AS USUARIOGRA " & _
                " FROM USUARIO S " & _
                " WHERE S.CODEMPRESA =  " & empCodigo & " " & _
                " ORDER BY  S.DESUSUARIO "
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            Do While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODUSUARIO")
                row("Campo2") = dr("DESUSUARIO")
                row("Campo3") = dr("NIVELCUENTA")
                row("Campo4") = dr("FECHA")
                row("Campo5") = dr("USUARIOGRA")
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            ' The header here holds only the company description.
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' desdesistema and hastasistema only label the header; the rows are actually limited by
    ''' condiciones, which must begin with AND.
    ''' </summary>
    Public Function infRangoModulos(ByVal desdesistema As String, ByVal hastasistema As String, ByVal condiciones As String) As DataSet
        ds.Clear()
        sql = ""

        ' The comma join with S.CODSISTEMAS = M.CODSISTEMAS behaves as an inner join, so modules
        ' without a matching system are left out. Rows sort by the zero-padded system number, e.g.
        ' '7' as '00007', then by module code.
        sql = " SELECT M.CODMODULO, RTRIM(M.DESMODULO) AS DESMODULOS, " & _
             " REPLICATE('0',5-LEN(RTRIM(S.NUMSISTEMAS)))+LTRIM(RTRIM(S.NUMSISTEMAS)) AS CODIGOORDEN, " & _
             " RTRIM(S.NUMSISTEMAS)  AS CODSISTEMAS, " & _
             " RTRIM(S.DESSISTEMAS) AS DESSISTEMAS" & _
             " FROM MODULOS M, SISTEMAS S " & _
             " WHERE  S.CODSISTEMAS = M.CODSISTEMAS" & _
             " AND M.CODEMPRESA = " & empCodigo & " " & condiciones & " " & _
             " ORDER BY  CODIGOORDEN, M.CODMODULO "

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            Do While dr.Read
                row = ds.Tables("Detalle").NewRow
                ' CODSISTEMAS here is the trimmed NUMSISTEMAS alias, not the join key of the same
                ' name.
                row("Campo1") = dr("CODSISTEMAS")
                row("Campo2") = dr("DESSISTEMAS")
                row("Campo3") = dr("DESMODULOS")
                ds.Tables("Detalle").Rows.Add(row)
            Loop

            ' The header repeats the requested system range next to the company description.
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
            row("Campo2") = desdesistema
            row("Campo3") = hastasistema
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Lists the company's systems in numeric order of their number, with the header holding only
    ''' the company description.
    ''' </summary>
    Public Function infSistemas() As DataSet

        ds.Clear()
        sql = ""

        ' CODIGOORDEN pads NUMSISTEMAS to five characters with leading zeros so that '2' sorts
        ' before '10'. The padded column is used only for ordering and is not copied into Detalle.
        sql = " SELECT REPLICATE('0',5-LEN(RTRIM(NUMSISTEMAS)))+LTRIM(RTRIM(NUMSISTEMAS)) AS CODIGOORDEN, " & _
             " RTRIM(NUMSISTEMAS)  AS CODIGO, " & _
             " RTRIM(DESSISTEMAS) AS DESCRIPCION" & _
             " FROM SISTEMAS " & _
             " WHERE CODEMPRESA =  " & empCodigo & " " & _
             " ORDER BY  CODIGOORDEN "

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            ' Each system becomes one Detalle row holding its trimmed number and description.
            Do While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            Loop

            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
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
