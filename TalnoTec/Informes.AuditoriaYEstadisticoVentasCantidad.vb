Imports Funcion
Partial Public Class Informes
#Region "Variables Globales"
#End Region
#Region "Reportes"

    ' **************************************  Seguimiento Tablas  *****************************************
    Public Function infTablasActPorFecha(ByVal desdeUsuario As String, ByVal hastaUsuario As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet
        ' Empties the shared DataSet field before anything else. Every report method here fills
        ' and returns that same instance, so a caller still holding an earlier result will see it
        ' emptied and refilled.
        ds.Clear()
        ' The CASE checks the flags in a fixed order (insert, then modify, then delete), and ABM
        ' is NULL when none of them is 1. Style 103 renders the date as dd/mm/yyyy and style 108
        ' renders the time as hh:mi:ss, so one FECHA column yields both the date and the time
        ' fields. condiciones is appended as raw SQL right after the company filter, so it must be
        ' empty or start with a connector such as AND. Rows are ordered by date, then user, then
        ' table.
        sql = "" : sql = " SELECT A.CODIGO AS NUMEROABM, E.NOMFANTASIA AS EMPRESA, A.TABLA AS ARCHIVO, " _
            & " A.NUMCODIGO AS CODIGO, A.DESCRIPCION AS DESCRIPCION, " _
            & " A.USUARIO, A.NIVEL, " _
            & " CASE " _
            & " WHEN A.INSERTAR = 1 THEN 'Registro creado' " _
            & " WHEN A.MODIFICAR = 1 THEN 'Registro modificado' " _
            & " WHEN A.ELIMINAR = 1 THEN 'Registro eliminado' " _
            & " END AS ABM, " _
            & " CONVERT(VARCHAR(10), A.FECHA, 103) AS FECHAABM, " _
            & " CONVERT(VARCHAR(10), A.FECHA, 108) AS HORAABM " _
            & " FROM AUDITORIATABLAS A INNER JOIN EMPRESA E ON A.EMPRESA = E.CODEMPRESA " _
            & " WHERE CODEMPRESA = " & empCodigo & " " & condiciones & " ORDER BY A.FECHA, A.USUARIO, ARCHIVO "
        ' The XML file at direccion must define the Detalle and Cabecera tables. If it doesn't,
        ' the first access to them throws, and that ends up in the Catch below.
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            ' The reader goes into the shared dr field. Each result row is copied into the generic
            ' NumeroN/CampoN columns, and the report layout reads those by position, not by name.
            cmd.Connection = sqlc : cmd.CommandText = sql : dr = cmd.ExecuteReader
            While dr.Read
                ' Column mapping: Numero1 takes the audit number and Campo1 to Campo8 take code,
                ' description, user, level, date, time, table and action text. The two sibling
                ' methods below use the same mapping.
                row = ds.Tables("Detalle").NewRow()
                row("Numero1") = dr("NUMEROABM")
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                row("Campo3") = dr("USUARIO")
                row("Campo4") = dr("NIVEL")
                row("Campo5") = dr("FECHAABM")
                row("Campo6") = dr("HORAABM")
                row("Campo7") = dr("ARCHIVO")
                row("Campo8") = dr("ABM")
                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' After all detail rows, a single Cabecera row is added with the title code, the
            ' company description and the user and date ranges. These filter values appear in the
            ' heading only; the actual filtering comes solely from condiciones.
            row = ds.Tables("Cabecera").NewRow()
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = desdeUsuario
            row("Campo3") = hastaUsuario
            row("Campo4") = desdeFecha
            row("Campo5") = hastaFecha
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' The exception is shown to the user and not rethrown, so the caller still receives ds
            ' with whatever had been loaded before the failure.
            MsgBox(ex.ToString)
        Finally
            ' Runs whether or not the query failed, so the connection opened by ser.Abrir is
            ' always handed back to ser.Cerrar.
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Same query, mapping and heading as infTablasActPorFecha. Only the ORDER BY differs, so
    ''' changes to the columns must be made in all three methods.
    ''' </summary>
    Public Function infTablasActPorTabla(ByVal desdeUsuario As String, ByVal hastaUsuario As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet
        ds.Clear()
        ' Ordered by table first, then date, then user, so the report groups the changes per
        ' table.
        sql = "" : sql = " SELECT A.CODIGO AS NUMEROABM, E.NOMFANTASIA AS EMPRESA, A.TABLA AS ARCHIVO, " _
            & " A.NUMCODIGO AS CODIGO, A.DESCRIPCION AS DESCRIPCION, " _
            & " A.USUARIO, A.NIVEL, " _
            & " CASE " _
            & " WHEN A.INSERTAR = 1 THEN 'Registro creado' " _
            & " WHEN A.MODIFICAR = 1 THEN 'Registro modificado' " _
            & " WHEN A.ELIMINAR = 1 THEN 'Registro eliminado' " _
            & " END AS ABM, " _
            & " CONVERT(VARCHAR(10), A.FECHA, 103) AS FECHAABM, " _
            & " CONVERT(VARCHAR(10), A.FECHA, 108) AS HORAABM " _
            & " FROM AUDITORIATABLAS A INNER JOIN EMPRESA E ON A.EMPRESA = E.CODEMPRESA " _
            & " WHERE CODEMPRESA = " & empCodigo & " " & condiciones & " ORDER BY ARCHIVO, A.FECHA, A.USUARIO "
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc : cmd.CommandText = sql : dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow()
                row("Numero1") = dr("NUMEROABM")
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                row("Campo3") = dr("USUARIO")
                row("Campo4") = dr("NIVEL")
                row("Campo5") = dr("FECHAABM")
                row("Campo6") = dr("HORAABM")
                row("Campo7") = dr("ARCHIVO")
                row("Campo8") = dr("ABM")
                ds.Tables("Detalle").Rows.Add(row)
            End While
            row = ds.Tables("Cabecera").NewRow()
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = desdeUsuario
            row("Campo3") = hastaUsuario
            row("Campo4") = desdeFecha
            row("Campo5") = hastaFecha
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Third variant of the audit report, with the output grouped per user.
    ''' </summary>
    Public Function infTablasActPorUsuario(ByVal desdeUsuario As String, ByVal hastaUsuario As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet
        ds.Clear()
        ' Ordered by user, then date, then table.
        sql = "" : sql = " SELECT A.CODIGO AS NUMEROABM, E.NOMFANTASIA AS EMPRESA, A.TABLA AS ARCHIVO, " _
            & " A.NUMCODIGO AS CODIGO, A.DESCRIPCION AS DESCRIPCION, " _
            & " A.USUARIO, A.NIVEL, " _
            & " CASE " _
            & " WHEN A.INSERTAR = 1 THEN 'Registro creado' " _
            & " WHEN A.MODIFICAR = 1 THEN 'Registro modificado' " _
            & " WHEN A.ELIMINAR = 1 THEN 'Registro eliminado' " _
            & " END AS ABM, " _
            & " CONVERT(VARCHAR(10), A.FECHA, 103) AS FECHAABM, " _
            & " CONVERT(VARCHAR(10), A.FECHA, 108) AS HORAABM " _
            & " FROM AUDITORIATABLAS A INNER JOIN EMPRESA E ON A.EMPRESA = E.CODEMPRESA " _
            & " WHERE CODEMPRESA = " & empCodigo & " " & condiciones & " ORDER BY A.USUARIO, A.FECHA, ARCHIVO "
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc : cmd.CommandText = sql : dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow()
                row("Numero1") = dr("NUMEROABM")
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                row("Campo3") = dr("USUARIO")
                row("Campo4") = dr("NIVEL")
                row("Campo5") = dr("FECHAABM")
                row("Campo6") = dr("HORAABM")
                row("Campo7") = dr("ARCHIVO")
                row("Campo8") = dr("ABM")
                ds.Tables("Detalle").Rows.Add(row)
            End While
            row = ds.Tables("Cabecera").NewRow()
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = desdeUsuario
            row("Campo3") = hastaUsuario
            row("Campo4") = desdeFecha
            row("Campo5") = hastaFecha
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ' **************************************  Configuraciones de Ventas  *****************************************
    Public Function infVentasConfig() As DataSet
        ' Reads the sales settings of the current company into the same shared DataSet, one
        ' Detalle row per matching VENTASCONFIG row.
        ds.Clear()
        ' The LEFT OUTER JOIN keeps the settings row even when no client is set. In that case the
        ' ISNULLs give CODCLIENTE 0, an empty NUMCLIENTE and a single space as DESCRIPCIONCLIENTE,
        ' since the two empty names are joined with ' '. MODIFICAPRECIO maps 1, 2 and 0 to text,
        ' and any other value gives NULL. Each LINEA subquery returns NULL when no line matches
        ' and raises an error if more than one does.
        sql = "" : sql = " SELECT V.VENCIMIENTOFACTURA AS VENCIMIENTOFACTURA, " _
            & " V.PORCIENTODESCUENTO AS PORCIENTODESCUENTO, " _
            & " CASE " _
            & " WHEN V.CONTROLLIMITE = 1 THEN 'Si' " _
            & " WHEN V.CONTROLLIMITE = 0 THEN 'No' " _
            & " END AS CONTROLLIMITE, " _
            & " CASE " _
            & " WHEN V.MODIFICAPRECIO = 1 THEN 'Solo Aumentar Precio' " _
            & " WHEN V.MODIFICAPRECIO = 2 THEN 'Aumentar o disminuir precio' " _
            & " WHEN V.MODIFICAPRECIO = 0 THEN ' ' " _
            & " END AS MODIFICAPRECIO, " _
            & " CASE " _
            & " WHEN V.STOCKNEGATIVO = 1 THEN 'Si' " _
            & " WHEN V.STOCKNEGATIVO = 0 THEN 'No' " _
            & " END AS STOCKNEGATIVO, " _
            & " (SELECT DESLINEA FROM LINEA L WHERE SIMCARD = L.CODLINEA) AS SIMCARD, " _
            & " (SELECT DESLINEA FROM LINEA L WHERE TARJETAS = L.CODLINEA) AS TARJETAS, " _
            & " (SELECT DESLINEA FROM LINEA L WHERE ESN = L.CODLINEA) AS ESN, " _
            & " ISNULL(V.CLIENTE,0) AS CODCLIENTE, " _
            & " RTRIM(ISNULL(C.NUMCLIENTE, '')) AS NUMCLIENTE, " _
            & " RTRIM(ISNULL(C.NOMBRE, '')) + ' '+ RTRIM(ISNULL(C.APELLIDO,'')) AS DESCRIPCIONCLIENTE " _
            & " FROM VENTASCONFIG V  " _
            & " LEFT OUTER JOIN CLIENTES C ON V.CLIENTE = C.CODCLIENTE " _
            & " WHERE V.CODEMPRESA = " & empCodigo & " "
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc : cmd.CommandText = sql : dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow()
                ' The two numeric settings go to Numero1 and Numero2. The flag texts, the three
                ' line descriptions and the client number and name fill Campo1 to Campo8.
                row("Numero1") = dr("VENCIMIENTOFACTURA")
                row("Numero2") = dr("PORCIENTODESCUENTO")
                row("Campo1") = dr("CONTROLLIMITE")
                row("Campo2") = dr("MODIFICAPRECIO")
                row("Campo3") = dr("STOCKNEGATIVO")
                row("Campo4") = dr("SIMCARD")
                row("Campo5") = dr("TARJETAS")
                row("Campo6") = dr("ESN")
                row("Campo7") = dr("NUMCLIENTE")
                row("Campo8") = dr("DESCRIPCIONCLIENTE")
                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' The heading row carries only the company description, since this report takes no
            ' filter parameters.
            row = ds.Tables("Cabecera").NewRow()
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
    ''' Builds a month-by-month quantity table per branch, family, line, rubro and product. Of the
    ''' parameters, only condiciones, canDecimales and tipo affect the data; all the range and name
    ''' arguments are only copied into the heading row.
    ''' </summary>
    Public Function infEstadisticoVentasCantidad(ByVal desdesucursal As String, ByVal hastasucursal As String, _
                                ByVal familia As String, ByVal desdefamilia As String, ByVal hastafamilia As String, _
                                ByVal linea As String, ByVal desdelinea As String, ByVal hastalinea As String, _
                                ByVal rubro As String, ByVal desderubro As String, ByVal hastarubro As String, _
                                ByVal desdeproducto As String, ByVal hastaproducto As String, _
                                 ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal canDecimales As Integer, _
                                 ByVal condiciones As String, ByVal titulo As Byte, ByVal tipo As Byte) As DataSet
        ds.Clear()
        ' Grouping by branch, family, line, rubro, product and sale month gives one result row per
        ' product per month. A product sold in March and May therefore produces two Detalle rows.
        ' Only the month is grouped, not the year, so sales from the same month of different years
        ' are summed together. The *ORDEN columns left-pad the code with zeros to 5 characters (25
        ' for the barcode), so '12' becomes '00012'. A code longer than that makes REPLICATE get a
        ' negative count, which returns NULL. Only sales with ESTADO 0 are counted.
        sql = "" : sql = " SELECT REPLICATE('0',5-LEN(MAX(RTRIM(S.NUMSUCURSAL))))+LTRIM(MAX(RTRIM(S.NUMSUCURSAL))) AS SUCURSALORDEN, " _
            & " MAX(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSAL, MAX(RTRIM(S.DESSUCURSAL)) AS DESSUCURSAL, " _
            & " REPLICATE('0',5-LEN(MAX(RTRIM(F.NUMFAMILIA))))+LTRIM(MAX(RTRIM(F.NUMFAMILIA))) AS FAMILIAORDEN, " _
            & " MAX(RTRIM(F.NUMFAMILIA)) AS NUMFAMILIA, MAX(RTRIM(F.DESFAMILIA)) AS DESFAMILIA, " _
            & " REPLICATE('0',5-LEN(MAX(RTRIM(L.NUMLINEA))))+LTRIM(MAX(RTRIM(L.NUMLINEA))) AS LINEAORDEN, " _
            & " MAX(RTRIM(L.NUMLINEA)) AS NUMLINEA, MAX(RTRIM(L.DESLINEA)) AS DESLINEA, " _
            & " REPLICATE('0',5-LEN(MAX(RTRIM(R.NUMRUBRO))))+LTRIM(MAX(RTRIM(R.NUMRUBRO))) AS RUBROORDEN, " _
            & " MAX(RTRIM(R.NUMRUBRO)) AS NUMRUBRO, MAX(RTRIM(R.DESRUBRO)) AS DESRUBRO, " _
            & " REPLICATE('0',25-LEN(MAX(RTRIM(P.CODIGOBARRA))))+LTRIM(MAX(RTRIM(P.CODIGOBARRA))) AS CODIGOBARRAORDEN, " _
            & " MAX(RTRIM(P.CODIGOBARRA)) AS CODIGOBARRA, MAX(RTRIM(P.DESPRODUCTO))AS DESCRIPCION, " _
            & " MAX(MONTH(V.FECHAVENTA)) AS MESFECHAVENTA, " _
            & " SUM(VD.CANTIDADVENTA) AS CANTIDAD " _
            & " FROM VENTAS V INNER JOIN SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL " _
            & " INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " _
            & " INNER JOIN PRODUCTOS P ON VD.CODPRODUCTO = P.CODPRODUCTO " _
            & " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " _
            & " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " _
            & " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " _
            & " WHERE V.ESTADO = 0 " & condiciones & " GROUP BY V.CODSUCURSAL, P.CODFAMILIA, P.CODLINEA, P.CODRUBRO, P.CODPRODUCTO, MONTH(V.FECHAVENTA) "
        ' With tipo 0 the codes sort as plain text, so '10' comes before '9'. Any other tipo uses
        ' the padded columns, where '00009' comes before '00010' and the order is numeric.
        If tipo = 0 Then
            sql = sql & " ORDER BY NUMSUCURSAL, NUMFAMILIA, NUMLINEA, NUMRUBRO, CODIGOBARRA, MESFECHAVENTA "
        Else
            sql = sql & " ORDER BY SUCURSALORDEN, FAMILIAORDEN, LINEAORDEN, RUBROORDEN, CODIGOBARRAORDEN, MESFECHAVENTA "
        End If
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc : cmd.CommandText = sql : dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow()
                row("Campo1") = dr("NUMSUCURSAL")
                row("Campo2") = dr("DESSUCURSAL")
                row("Campo3") = dr("NUMFAMILIA")
                row("Campo4") = dr("DESFAMILIA")
                row("Campo5") = dr("NUMLINEA")
                row("Campo6") = dr("DESLINEA")
                row("Campo7") = dr("NUMRUBRO")
                row("Campo8") = dr("DESRUBRO")
                row("Campo9") = dr("CODIGOBARRA")
                row("Campo10") = dr("DESCRIPCION")
                ' subtotal restarts for each reader row. Since each row covers a single month,
                ' subtotal ends up equal to that one month's quantity.
                Dim subtotal As Decimal
                subtotal = 0
                'cargo el valor correspondiente a cada mes
                Dim mesFecha As Integer
                ' MONTH gives 1 to 12, and subtracting 1 selects Numero1 to Numero12. For example,
                ' a March sale gives 3, then 2, and the quantity goes into Numero3.
                mesFecha = CInt(dr("MESFECHAVENTA")) - 1
                Select Case mesFecha
                    Case 0
                        row("Numero1") = dr("CANTIDAD")
                        subtotal = subtotal + dr("CANTIDAD")
                    Case 1
                        row("Numero2") = dr("CANTIDAD")
                        subtotal = subtotal + dr("CANTIDAD")
                    Case 2
                        row("Numero3") = dr("CANTIDAD")
                        subtotal = subtotal + dr("CANTIDAD")
                    Case 3
                        row("Numero4") = dr("CANTIDAD")
                        subtotal = subtotal + dr("CANTIDAD")
                    Case 4
                        row("Numero5") = dr("CANTIDAD")
                        subtotal = subtotal + dr("CANTIDAD")
                    Case 5
                        row("Numero6") = dr("CANTIDAD")
                        subtotal = subtotal + dr("CANTIDAD")
                    Case 6
                        row("Numero7") = dr("CANTIDAD")
                        subtotal = subtotal + dr("CANTIDAD")
                    Case 7
                        row("Numero8") = dr("CANTIDAD")
                        subtotal = subtotal + dr("CANTIDAD")
                    Case 8
                        row("Numero9") = dr("CANTIDAD")
                        subtotal = subtotal + dr("CANTIDAD")
                    Case 9
                        row("Numero10") = dr("CANTIDAD")
                        subtotal = subtotal + dr("CANTIDAD")
                    Case 10
                        row("Numero11") = dr("CANTIDAD")
                        subtotal = subtotal + dr("CANTIDAD")
                    Case 11
                        row("Numero12") = dr("CANTIDAD")
                        subtotal = subtotal + dr("CANTIDAD")
                End Select
                'controlo que todas las columnas fechas tengan informacion para ser sumadas
                For n As Integer = 1 To 12
                    ' The eleven month columns not set above are still DBNull on the new row.
                    ' IsNumeric returns False for them, so they are set to 0, which lets the
                    ' report sum every month column.
                    If Not IsNumeric(row("Numero" & n)) Then
                        row("Numero" & n) = 0
                    End If
                Next
                'guardo el promedio y el monto total del producto
                row("Numero13") = Math.Round(subtotal / 12, canDecimales)
                ' Numero14 stores the subtotal. The average stored just above always divides by
                ' 12, whatever months actually had sales. With the default banker's rounding, 30
                ' units and canDecimales 0 give 30/12 = 2.5, which rounds to 2.
                row("Numero14") = subtotal
                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' The heading row carries the title code, the company and the family, line and rubro
            ' texts in Campo2 to Campo4. Campo5 to Campo16 hold the from/to pairs for branch,
            ' family, line, rubro, product and date.
            row = ds.Tables("Cabecera").NewRow()
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = familia
            row("Campo3") = linea
            row("Campo4") = rubro
            row("Campo5") = desdesucursal
            row("Campo6") = hastasucursal
            row("Campo7") = desdefamilia
            row("Campo8") = hastafamilia
            row("Campo9") = desdelinea
            row("Campo10") = hastalinea
            row("Campo11") = desderubro
            row("Campo12") = hastarubro
            row("Campo13") = desdeproducto
            row("Campo14") = hastaproducto
            row("Campo15") = desdeFecha
            row("Campo16") = hastaFecha
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' As in the other reports, the error is only displayed. The partially filled DataSet
            ' is still returned.
            MsgBox(ex.ToString)
        Finally
            ' Returns the connection through ser.Cerrar on both the success path and the error
            ' path.
            ser.Cerrar(sqlc)
        End Try
        ' Returns the shared field itself, so the next call to any report method here clears this
        ' result.
        Return ds
    End Function

#End Region
End Class
