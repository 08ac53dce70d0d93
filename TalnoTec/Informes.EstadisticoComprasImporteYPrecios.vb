Imports System.Data.SqlClient
Imports Funcion
Partial Public Class Informes

    ''' <summary>
    ''' Builds a purchases report with one Detalle row for each branch, family, line, rubro, product
    ''' and calendar month, plus one Cabecera row that echoes the filters. The grouping takes only
    ''' MONTH of FECHACOMPRA, so purchases from the same month of different years inside the filter
    ''' are summed into one value. The class-level ds, sql, cmd, dr, row, sqlc and ser are reused by
    ''' every report method here, so these methods must not run at the same time.
    ''' </summary>
    Public Function infEstadisticoComprasImporte(ByVal desdesucursal As String, ByVal hastasucursal As String, ByVal familia As String, ByVal desdefamilia As String, ByVal hastafamilia As String,
                                                 ByVal linea As String, ByVal desdelinea As String, ByVal hastalinea As String, ByVal rubro As String, ByVal desderubro As String,
                                                 ByVal hastarubro As String, ByVal desdeproducto As String, ByVal hastaproducto As String, ByVal desdeFecha As String,
                                                 ByVal hastaFecha As String, ByVal moneda As String, ByVal cotizacion As String, ByVal canDecimales As Integer,
                                                 ByVal condiciones As String, ByVal titulo As Byte, ByVal tipo As Byte, ByVal tipoImporte As Byte) As DataSet

        ' Clearing the shared DataSet drops the rows left by the previous report before ReadXml at
        ' direccion reloads the Detalle and Cabecera tables. That XML must define the Campo and
        ' Numero columns filled below.
        ds.Clear()
        sql = ""
        ' Each *ORDEN column left-pads the code with zeros to a fixed width so that text order
        ' matches numeric order. For example, NUMSUCURSAL '12' gives REPLICATE('0',3)+'12' =
        ' '00012'. A code longer than the width makes REPLICATE get a negative count, and SQL
        ' Server then returns NULL for the key. MAX only makes the descriptive columns legal next
        ' to GROUP BY: each joined table is keyed by a grouped code, so every group has one value
        ' per column. The amounts are quantity times unit cost (net) or gross cost, times the
        ' purchase's COTIZACION1. condiciones is appended right after ESTADO IS NULL, so it must
        ' start with AND or be empty.
        sql = " SELECT REPLICATE('0',5-LEN(MAX(RTRIM(S.NUMSUCURSAL))))+LTRIM(MAX(RTRIM(S.NUMSUCURSAL))) AS SUCURSALORDEN, " _
            & " MAX(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSAL, MAX(RTRIM(S.DESSUCURSAL)) AS DESSUCURSAL, " _
            & " REPLICATE('0',5-LEN(MAX(RTRIM(F.NUMFAMILIA))))+LTRIM(MAX(RTRIM(F.NUMFAMILIA))) AS FAMILIAORDEN, " _
            & " MAX(RTRIM(F.NUMFAMILIA)) AS NUMFAMILIA, MAX(RTRIM(F.DESFAMILIA)) AS DESFAMILIA, " _
            & " REPLICATE('0',5-LEN(MAX(RTRIM(L.NUMLINEA))))+LTRIM(MAX(RTRIM(L.NUMLINEA))) AS LINEAORDEN, " _
            & " MAX(RTRIM(L.NUMLINEA)) AS NUMLINEA, MAX(RTRIM(L.DESLINEA)) AS DESLINEA, " _
            & " REPLICATE('0',5-LEN(MAX(RTRIM(R.NUMRUBRO))))+LTRIM(MAX(RTRIM(R.NUMRUBRO))) AS RUBROORDEN, " _
            & " MAX(RTRIM(R.NUMRUBRO)) AS NUMRUBRO, MAX(RTRIM(R.DESRUBRO)) AS DESRUBRO, " _
            & " REPLICATE('0',25-LEN(MAX(RTRIM(P.CODIGOBARRA))))+LTRIM(MAX(RTRIM(P.CODIGOBARRA))) AS CODIGOBARRAORDEN, " _
            & " MAX(RTRIM(P.CODIGOBARRA)) AS CODIGOBARRA, MAX(RTRIM(P.DESPRODUCTO))AS DESCRIPCION, " _
            & " MAX(MONTH(C.FECHACOMPRA)) AS MESFECHACOMPRA, " _
            & " SUM(CD.CANTIDADCOMPRA * CD.COSTOUNITARIO * C.COTIZACION1) AS IMPORTENETO, " _
            & " SUM(CD.CANTIDADCOMPRA * CD.COSTOBRUTO * C.COTIZACION1) AS IMPORTEBRUTO " _
            & " FROM COMPRAS C INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL " _
            & " INNER JOIN COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " _
            & " INNER JOIN PRODUCTOS P ON CD.CODPRODUCTO = P.CODPRODUCTO " _
            & " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " _
            & " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " _
            & " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " _
            & " WHERE C.ESTADO IS NULL " & condiciones _
            & " GROUP BY C.CODSUCURSAL, P.CODFAMILIA, P.CODLINEA, P.CODRUBRO, P.CODPRODUCTO, MONTH(C.FECHACOMPRA) "

        ' When tipo is 0, rows sort by the trimmed text codes, so '10' comes before '9'. Any other
        ' value sorts by the zero-padded keys, giving '00009' before '00010'. In both cases
        ' MESFECHACOMPRA is the last key, so the months of one product come out consecutively.
        If tipo = 0 Then
            sql = sql & " ORDER BY NUMSUCURSAL, NUMFAMILIA, NUMLINEA, NUMRUBRO, CODIGOBARRA, MESFECHACOMPRA "
        Else
            sql = sql & " ORDER BY SUCURSALORDEN, FAMILIAORDEN, LINEAORDEN, RUBROORDEN, CODIGOBARRAORDEN, MESFECHACOMPRA "
        End If

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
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

                ' Both accumulators restart for each reader row. Because each row covers a single
                ' month, Numero14 ends up equal to that one month's converted amount.
                Dim acumMesProd As Decimal
                acumMesProd = 0
                Dim importeMes As Decimal
                importeMes = 0

                ' tipoImporte chooses net or gross cost. The same flag sets the ' Neto' / ' Bruto'
                ' label written to the header at the end.
                If tipoImporte = 0 Then
                    importeMes = dr("IMPORTENETO")
                Else
                    importeMes = dr("IMPORTEBRUTO")
                End If

                ' MONTH() yields 1 to 12, so exactly one case matches and fills the Numero column
                ' of that month. The amount is divided by cotizacion, a string converted
                ' implicitly, to express it in the chosen currency, then rounded. For example,
                ' 1000 with cotizacion "4" and canDecimales 2 gives 250.00.
                Select Case dr("MESFECHACOMPRA")
                    Case Is = 1
                        row("Numero1") = Math.Round(importeMes / cotizacion, canDecimales)
                        acumMesProd = acumMesProd + Math.Round(importeMes / cotizacion, canDecimales)
                    Case Is = 2
                        row("Numero2") = Math.Round(importeMes / cotizacion, canDecimales)
                        acumMesProd = acumMesProd + Math.Round(importeMes / cotizacion, canDecimales)
                    Case Is = 3
                        row("Numero3") = Math.Round(importeMes / cotizacion, canDecimales)
                        acumMesProd = acumMesProd + Math.Round(importeMes / cotizacion, canDecimales)
                    Case Is = 4
                        row("Numero4") = Math.Round(importeMes / cotizacion, canDecimales)
                        acumMesProd = acumMesProd + Math.Round(importeMes / cotizacion, canDecimales)
                    Case Is = 5
                        row("Numero5") = Math.Round(importeMes / cotizacion, canDecimales)
                        acumMesProd = acumMesProd + Math.Round(importeMes / cotizacion, canDecimales)
                    Case Is = 6
                        row("Numero6") = Math.Round(importeMes / cotizacion, canDecimales)
                        acumMesProd = acumMesProd + Math.Round(importeMes / cotizacion, canDecimales)
                    Case Is = 7
                        row("Numero7") = Math.Round(importeMes / cotizacion, canDecimales)
                        acumMesProd = acumMesProd + Math.Round(importeMes / cotizacion, canDecimales)
                    Case Is = 8
                        row("Numero8") = Math.Round(importeMes / cotizacion, canDecimales)
                        acumMesProd = acumMesProd + Math.Round(importeMes / cotizacion, canDecimales)
                    Case Is = 9
                        row("Numero9") = Math.Round(importeMes / cotizacion, canDecimales)
                        acumMesProd = acumMesProd + Math.Round(importeMes / cotizacion, canDecimales)
                    Case Is = 10
                        row("Numero10") = Math.Round(importeMes / cotizacion, canDecimales)
                        acumMesProd = acumMesProd + Math.Round(importeMes / cotizacion, canDecimales)
                    Case Is = 11
                        row("Numero11") = Math.Round(importeMes / cotizacion, canDecimales)
                        acumMesProd = acumMesProd + Math.Round(importeMes / cotizacion, canDecimales)
                    Case Is = 12
                        row("Numero12") = Math.Round(importeMes / cotizacion, canDecimales)
                        acumMesProd = acumMesProd + Math.Round(importeMes / cotizacion, canDecimales)
                End Select

                ' The eleven months not set above are still DBNull, and IsNumeric is False for
                ' them. Writing 0 lets the report show zero instead of blank.
                For i As Integer = 1 To 12
                    If Not (IsNumeric(row("Numero" & i))) Then
                        row("Numero" & i) = 0
                    End If
                Next

                ' The average always divides by 12, whatever the number of months with purchases.
                ' For example, 250 gives 20.83 with 2 decimals.
                row("Numero13") = Math.Round((acumMesProd / 12), canDecimales)
                row("Numero14") = acumMesProd

                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' A single header row carries the report title code, the company name and every filter
            ' range exactly as the caller passed them.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Campo1") = empDescripcion 'Empresa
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
            row("Campo17") = moneda
            row("Campo18") = cotizacion
            If tipoImporte = 0 Then
                row("Campo19") = " Neto"
            Else
                row("Campo19") = " Bruto"
            End If

            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' The connection is closed on both the success and the error path, so the next report
            ' method can open sqlc again.
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Maps a month number to its Spanish name through a 1-based array. vector(12) declares slots 0
    ''' to 12, so 0 returns Nothing and any value outside 0 to 12 raises IndexOutOfRangeException.
    ''' mes is passed ByRef but is never changed.
    ''' </summary>
    Public Function textomes(ByRef mes As Integer) As String
        Dim vector(12) As String
        vector(1) = "Enero"
        vector(2) = "Febrero"
        vector(3) = "Marzo"
        vector(4) = "Abril"
        vector(5) = "Mayo"
        vector(6) = "Junio"
        vector(7) = "Julio"
        vector(8) = "Agosto"
        vector(9) = "Setiembre"
        vector(10) = "Octubre"
        vector(11) = "Noviembre"
        vector(12) = "Diciembre"

        Dim i As String
        i = vector(mes)

        Return i
    End Function

    ''' <summary>
    ''' Lists each client–product discount of the current company (empCodigo, applied to the
    ''' product). orden is pasted verbatim after ORDER BY, so the caller must pass column text such
    ''' as ORDENCLIENTE or ORDENPRODUCTO.
    ''' </summary>
    Public Function infDescuentoClienteProducto(ByVal orden As String) As DataSet
        ds.Clear()
        sql = ""
        ' The client key is padded to 10, the product key to 25 and the discount key to 5. This
        ' makes the ORDEN* aliases sort numerically; for example, client '7' becomes '0000000007'.
        sql = " SELECT REPLICATE('0',10-LEN(RTRIM(C.NUMCLIENTE)))+LTRIM(RTRIM(C.NUMCLIENTE)) AS ORDENCLIENTE, " _
            & " REPLICATE('0',25-LEN(RTRIM(P.CODIGOBARRA)))+LTRIM(RTRIM(P.CODIGOBARRA)) AS ORDENPRODUCTO, " _
            & " REPLICATE('0',5-LEN(RTRIM(D.CODDESCUENTO)))+LTRIM(RTRIM(D.CODDESCUENTO)) AS ORDENDESCUENTO, " _
            & " RTRIM(C.NUMCLIENTE) AS NUMCLIENTE, RTRIM(C.APELLIDO)+ ' ' + " _
            & " RTRIM(C.NOMBRE) AS DESCLIENTE, " _
            & " RTRIM(P.CODIGOBARRA) AS NUMPRODUCTO, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, RTRIM(D.NUMDESCUENTO) AS NUMDESCUENTO, " _
            & " D.PORCENTAJEDESCUENTO AS PORCENTAJEDESCUENTO FROM DESCUENTOCLIENTEPRODUCTO DCP " _
            & " INNER JOIN CLIENTES C ON C.CODCLIENTE = DCP.CODCLIENTE " _
            & " INNER JOIN PRODUCTOS  P ON P.CODPRODUCTO = DCP.CODPRODUCTO " _
            & " INNER JOIN DESCUENTOPRODUCTO D ON D.CODDESCUENTO  = DCP.CODDESCUENTO " _
            & " WHERE P.CODEMPRESA = " & empCodigo & "  ORDER BY " & orden & ""
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("NUMCLIENTE")
                row("Campo2") = dr("DESCLIENTE")
                row("Campo3") = dr("NUMPRODUCTO")
                row("Campo4") = dr("DESPRODUCTO")
                row("Campo5") = dr("NUMDESCUENTO")
                row("Numero1") = dr("PORCENTAJEDESCUENTO")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' The header of this report holds only the company name.
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion 'Empresa
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Lists the company's price priorities. When tipo is 1, rows sort by the zero-padded
    ''' ORDENPRIORIDAD ('2' → '00002', placed before '00010'). Otherwise they sort by the plain text
    ''' NUMPRIORIDAD, where '10' comes before '2'.
    ''' </summary>
    Public Function infPrecioPrioridad(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        sql = " SELECT REPLICATE('0',5-LEN(RTRIM(NUMPRIORIDAD)))+LTRIM(RTRIM(NUMPRIORIDAD)) AS ORDENPRIORIDAD, " _
            & " RTRIM(NUMPRIORIDAD) NUMPRIORIDAD, RTRIM(DESPRIORIDAD) AS DESPRIORIDAD, " _
            & " ORDEN FROM PRECIOPRIORIDAD " _
            & " WHERE CODEMPRESA = " & empCodigo & "  ORDER BY "
        If tipo = 1 Then
            sql = sql & " ORDENPRIORIDAD"
        Else
            sql = sql & " NUMPRIORIDAD"
        End If
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("NUMPRIORIDAD")
                row("Campo2") = dr("DESPRIORIDAD")
                ' ORDEN is copied unchanged into the numeric column. It is the stored ordering
                ' value, not the padded sort key.
                row("Numero1") = dr("ORDEN")
                ds.Tables("Detalle").Rows.Add(row)
            End While
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion 'Empresa
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Lists the maximum quantity allowed for each branch and product of the current company. orden
    ''' is placed verbatim after ORDER BY; the padded ORDENSUCURSAL (width 5) and ORDENPRODUCTO
    ''' (width 25) aliases give numeric order.
    ''' </summary>
    Public Function infSucursalLimiteProd(ByVal orden As String) As DataSet
        ds.Clear()
        sql = ""
        sql = " SELECT REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS ORDENSUCURSAL, " _
            & " REPLICATE('0',25-LEN(RTRIM(P.CODIGOBARRA)))+LTRIM(RTRIM(P.CODIGOBARRA)) AS ORDENPRODUCTO, " _
            & " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " _
            & " RTRIM(P.CODIGOBARRA) AS NUMPRODUCTO, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " _
            & " SL.CANTIDADMAXIMA AS CANTIDADMAXIMA FROM SUCURSALLIMITEPROD SL " _
            & " INNER JOIN SUCURSAL S ON S.CODSUCURSAL = SL.CODSUCURSAL " _
            & " INNER JOIN PRODUCTOS  P ON P.CODPRODUCTO = SL.CODPRODUCTO " _
            & " WHERE P.CODEMPRESA = " & empCodigo & "  ORDER BY  " & orden & " "
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("NUMSUCURSAL")
                row("Campo2") = dr("DESSUCURSAL")
                row("Campo3") = dr("NUMPRODUCTO")
                row("Campo4") = dr("DESPRODUCTO")
                row("Numero1") = dr("CANTIDADMAXIMA")
                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' As in the other listings, the header row holds only the company name, and the
            ' connection is closed in Finally whatever the outcome.
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion 'Empresa
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

End Class
