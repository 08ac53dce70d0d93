' Builds report DataSets that each list one catalogue table, filtered to the company in empCodigo.
' Every method follows the same path: clear the shared ds, build a SELECT with empCodigo and an
' ORDER BY chosen by tipo, read the file at direccion into ds, open sqlc through ser, copy each
' reader row into the Detalle table, add one Cabecera row, and call ser.Cerrar in Finally. ds,
' sql, cmd, dr, row and sqlc are class fields shared by all methods, so calls must not overlap,
' and every call returns the same DataSet object, emptied and refilled. Errors are shown in a
' message box and ds is still returned with whatever rows were already added.
Imports System.Data
Imports System.Data.SqlClient
Imports Funcion.Funcion
Partial Public Class Informes
    ''' <summary>
    ''' Lists the company's collectors; tipo 1 sorts by the zero-padded number, and any other value
    ''' sorts by the trimmed code text.
    ''' </summary>
    Public Function infCobrador(ByVal tipo As Byte) As DataSet
        ' Clear empties the shared ds, and every method returns that same object, so a DataSet a
        ' caller kept from an earlier call is emptied here too.
        ds.Clear()
        sql = ""
        ' NUMERO left-pads the code with zeros to five characters, so '42' becomes '00042';
        ' sorting that text gives numeric order for codes of up to five characters, while sorting
        ' CODIGO puts '10' before '9'. In SQL Server, REPLICATE with a negative count returns
        ' NULL, so a code longer than five characters gets a NULL NUMERO. The LEFT JOIN with
        ' ISNULL keeps collectors that have no matching user, with an empty DESUSUARIO.
        sql = " SELECT REPLICATE('0',5-LEN(RTRIM(C.NUMCOBRADOR)))+LTRIM(RTRIM(NUMCOBRADOR)) AS NUMERO, " _
        & " RTRIM(C.NUMCOBRADOR) AS CODIGO, RTRIM(C.DESCOBRADOR) AS DESCRIPCION, " _
        & " ISNULL(RTRIM(U.DESUSUARIO), '') AS DESUSUARIO " _
        & " FROM COBRADOR C " _
        & " LEFT OUTER JOIN USUARIO U ON " _
        & " C.USUARIO = U.CODUSUARIO " _
        & " WHERE C.CODEMPRESA = " & empCodigo & " " _
        & " ORDER BY "
        ' Only 1 selects NUMERO; 0, 2 or any other byte falls through to CODIGO.
        If (tipo = 1) Then
            sql = sql & " NUMERO"
        Else
            sql = sql & " CODIGO"
        End If
        Try
            ' ReadXml reads the file at direccion into ds. The Detalle and Cabecera tables used
            ' below must exist in ds by then, or looking them up by name returns Nothing and the
            ' NewRow call fails.
            ds.ReadXml(direccion)
            ' Opening sqlc inside the Try means a connection failure is reported by the Catch, and
            ' the Finally still passes sqlc to ser.Cerrar.
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                ' Each reader row becomes one Detalle row: code in Campo1, name in Campo2 and user
                ' name in Campo3.
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                row("Campo3") = dr("DESUSUARIO")
                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' One Cabecera row is added after all detail rows, carrying the company description in
            ' Campo1; it is never added if the query or the read fails first.
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' The exception text is shown instead of being rethrown, so the caller cannot tell a
            ' failed listing from an empty one except by the missing Cabecera row.
            MsgBox(ex.ToString)
        Finally
            ' Runs on both success and error, so sqlc goes back to ser.Cerrar in every case.
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Lists client types with only a code and a description, with no join; the flow and sorting
    ''' match infCobrador.
    ''' </summary>
    Public Function infTipoCliente(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMTIPOCLIENTE)))+" _
        & "LTRIM(RTRIM(NUMTIPOCLIENTE)) AS NUMERO, RTRIM(NUMTIPOCLIENTE) AS CODIGO, RTRIM(DESTIPOCLIENTE) " _
        & "AS DESCRIPCION FROM TIPOCLIENTE WHERE CODEMPRESA = " & empCodigo _
        & " ORDER BY "
        If (tipo = 1) Then
            sql = sql & " NUMERO"
        Else
            sql = sql & " CODIGO"
        End If
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' ExecuteReader uses the shared cmd, whose Connection and CommandText are reset on
            ' every call, so no setting carries over from the previous listing.
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            End While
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

    Public Function infEjecutivoCta(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' LEN is used here without RTRIM, but SQL Server's LEN already ignores trailing spaces, so
        ' the padding gives the same five-character result as the other listings.
        sql = "SELECT REPLICATE('0',5-LEN(NUMEJECUTIVO))+" _
        & "LTRIM(RTRIM(NUMEJECUTIVO)) AS NUMERO,RTRIM(NUMEJECUTIVO) AS CODIGO, RTRIM(DESEJECUTIVO) " _
        & "AS DESCRIPCION FROM EJECUTIVOCTA WHERE CODEMPRESA = " & empCodigo _
        & " ORDER BY "
        If (tipo = 1) Then
            sql = sql & " NUMERO"
        Else
            sql = sql & " CODIGO"
        End If
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            End While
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

    Public Function infConcepto(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' Unlike the other listings, CODIGO and DESCRIPCION are not trimmed, so Campo1 and Campo2
        ' keep any trailing spaces stored in CONCEPTO.
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMCONCEPTO)))+" _
        & "LTRIM(RTRIM(NUMCONCEPTO)) AS NUMERO, NUMCONCEPTO AS CODIGO, DESCONCEPTO " _
        & "AS DESCRIPCION FROM CONCEPTO WHERE CODEMPRESA = " & empCodigo _
        & " ORDER BY "
        If (tipo = 1) Then
            sql = sql & " NUMERO"
        Else
            sql = sql & " CODIGO"
        End If
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            End While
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

    Public Function infIVA(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' PRIORIDAD maps 1 to 'SI' and 0 to 'NO'; any other value, or NULL, matches no CASE branch
        ' and yields NULL. PLANCUENTAS is joined twice, as PD for the debit account and PH for the
        ' credit account. The LEFT JOINs keep rates that have no accounts, and ISNULL then fills
        ' those four columns with a single space.
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(I.NUMIVA)))+" _
        & "LTRIM(RTRIM(I.NUMIVA)) AS NUMERO, RTRIM(I.NUMIVA) AS CODIGO, RTRIM(I.DESIVA) " _
        & "AS DESCRIPCION, 'PRIORIDAD' = CASE WHEN I.PRIORIDAD = 1 THEN 'SI' WHEN I.PRIORIDAD = 0 THEN " _
        & "'NO' END, I.PORCENTAJEIVA AS PORCENTAJEIVA, I.COHEFICIENTE AS COHEFICIENTE, ISNULL(RTRIM(PD.NUMPLANCUENTA), ' ') AS NUMCUENTADEBE, ISNULL(RTRIM(PD.DESPLANCUENTA), ' ') AS DESCUENTADEBE, " _
        & "ISNULL(RTRIM(PH.NUMPLANCUENTA), ' ') AS NUMCUENTAHABER, ISNULL(RTRIM(PH.DESPLANCUENTA),' ') AS DESCUENTAHABER " _
        & "FROM IVA I LEFT OUTER JOIN PLANCUENTAS PD ON I.CUENTADEBE = PD.CODPLANCUENTA " _
        & "LEFT OUTER JOIN PLANCUENTAS PH ON I.CUENTAHABER = PH.CODPLANCUENTA " _
        & "WHERE I.CODEMPRESA = " & empCodigo _
        & " ORDER BY "
        If (tipo = 1) Then
            sql = sql & " NUMERO"
        Else
            sql = sql & " CODIGO"
        End If
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                ' The percentage and coefficient go to the numeric columns Numero1 and Numero2 as
                ' returned; the priority flag and both accounts go to Campo3 through Campo7.
                row("Numero1") = dr("PORCENTAJEIVA")
                row("Numero2") = dr("COHEFICIENTE")
                row("Campo3") = dr("PRIORIDAD")
                row("Campo4") = dr("NUMCUENTADEBE")
                row("Campo5") = dr("DESCUENTADEBE")
                row("Campo6") = dr("NUMCUENTAHABER")
                row("Campo7") = dr("DESCUENTAHABER")
                ds.Tables("Detalle").Rows.Add(row)
            End While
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
    ''' titulo only feeds the Cabecera subtitle and defaults to an empty string.
    ''' </summary>
    Public Function infColor(ByVal tipo As Byte, Optional ByVal titulo As String = "") As DataSet
        ds.Clear()
        sql = ""
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMCOLOR)))+" _
        & "LTRIM(RTRIM(NUMCOLOR)) AS NUMERO, RTRIM(NUMCOLOR) AS CODIGO, RTRIM(DESCOLOR) " _
        & "AS DESCRIPCION FROM COLOR WHERE CODEMPRESA = " & empCodigo _
        & " ORDER BY "
        If (tipo = 1) Then
            sql = sql & " NUMERO"
        Else
            sql = sql & " CODIGO"
        End If
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            End While
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
            ' The subtitle is made plural by appending 's', so titulo 'Color' gives 'Listado de
            ' Colors', and the default empty titulo gives 'Listado de s'.
            row("Campo2") = "Listado de " & titulo & "s"
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Works like infColor but reads the TALLE table, and builds the same pluralised subtitle from
    ''' titulo.
    ''' </summary>
    Public Function infTalle(ByVal tipo As Byte, Optional ByVal titulo As String = "") As DataSet
        ds.Clear()
        sql = ""
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMTALLE)))+" _
        & "LTRIM(RTRIM(NUMTALLE)) AS NUMERO, RTRIM(NUMTALLE) AS CODIGO, RTRIM(DESTALLE) " _
        & "AS DESCRIPCION FROM TALLE WHERE CODEMPRESA = " & empCodigo _
        & " ORDER BY "
        If (tipo = 1) Then
            sql = sql & " NUMERO"
        Else
            sql = sql & " CODIGO"
        End If
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            End While
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
            row("Campo2") = "Listado de " & titulo & "s"
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Lists RESPONSABLE rows with the code in Campo1 and the description in Campo2, sorted as in
    ''' the other single-table listings.
    ''' </summary>
    Public Function infResponsableCompra(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMRESPONSABLE)))+" _
        & "LTRIM(RTRIM(NUMRESPONSABLE)) AS NUMERO, RTRIM(NUMRESPONSABLE) AS CODIGO, RTRIM(DESRESPONSABLE) " _
        & "AS DESCRIPCION FROM RESPONSABLE WHERE CODEMPRESA = " & empCodigo _
        & " ORDER BY  "
        If (tipo = 1) Then
            sql = sql & " NUMERO"
        Else
            sql = sql & " CODIGO"
        End If
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            End While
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
    ''' Lists the company's PAIS rows with code and description; the Cabecera row gets only the
    ''' company description.
    ''' </summary>
    Public Function infPais(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMPAIS)))+" _
        & "LTRIM(RTRIM(NUMPAIS)) AS NUMERO, RTRIM(NUMPAIS) AS CODIGO, RTRIM(DESPAIS) " _
        & "AS DESCRIPCION FROM PAIS WHERE CODEMPRESA = " & empCodigo _
        & " ORDER BY "
        If (tipo = 1) Then
            sql = sql & " NUMERO"
        Else
            sql = sql & " CODIGO"
        End If
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            End While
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

    Public Function infDepartamento(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' The INNER JOIN drops any department whose CODPAIS has no PAIS row. PAIS pads the country
        ' number exactly as NUMERO pads the department number.
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(D.NUMDEPARTAMENTO)))+" _
        & "LTRIM(RTRIM(D.NUMDEPARTAMENTO)) AS NUMERO, RTRIM(D.NUMDEPARTAMENTO) AS CODIGO, " _
        & "RTRIM(D.DESDEPARTAMENTO) AS DESCRIPCION, REPLICATE('0',5-LEN(RTRIM(P.NUMPAIS)))+" _
        & "LTRIM(RTRIM(P.NUMPAIS)) AS PAIS, RTRIM(P.NUMPAIS) AS CODIGOPAIS, RTRIM(P.DESPAIS) AS DESPAIS " _
        & "FROM DEPARTAMENTO D INNER JOIN PAIS P ON " _
        & "D.CODPAIS = P.CODPAIS WHERE D.CODEMPRESA = " & empCodigo _
        & " ORDER BY "
        ' Departments are grouped by country first, using padded numbers for tipo 1 and trimmed
        ' codes otherwise; for example, tipo 1 puts country '00002' before '00010'.
        If (tipo = 1) Then
            sql = sql & " PAIS, NUMERO"
        Else
            sql = sql & " CODIGOPAIS, CODIGO"
        End If
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                ' Campo3 carries the country name next to each department; PAIS and CODIGOPAIS are
                ' selected only for ordering.
                row("Campo1") = dr("CODIGO")
                row("Campo3") = dr("DESPAIS")
                row("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            End While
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

    Public Function infCiudad(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' Cities are joined to their department with an INNER JOIN, so a city with no matching
        ' department is left out. The company filter is on D.CODEMPRESA, the department's company,
        ' not on the city row.
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(C.NUMCIUDAD)))+" _
        & "LTRIM(RTRIM(C.NUMCIUDAD)) AS NUMERO, RTRIM(C.NUMCIUDAD) AS CODIGO, " _
        & "RTRIM(C.DESCIUDAD) AS DESCRIPCION, REPLICATE('0',5-LEN(RTRIM(D.NUMDEPARTAMENTO)))+" _
        & "LTRIM(RTRIM(D.NUMDEPARTAMENTO)) AS DEPARTAMENTO, RTRIM(D.NUMDEPARTAMENTO) AS " _
        & "CODIGODEPARTAMENTO, RTRIM(D.DESDEPARTAMENTO) AS DESDEPARTAMENTO " _
        & "FROM CIUDAD C INNER JOIN DEPARTAMENTO D ON " _
        & "C.CODDEPARTAMENTO = D.CODDEPARTAMENTO WHERE D.CODEMPRESA = " & empCodigo _
        & " ORDER BY "
        ' Rows are ordered by department, then by city, using the padded numbers when tipo is 1.
        If (tipo = 1) Then
            sql = sql & " DEPARTAMENTO, NUMERO"
        Else
            sql = sql & " CODIGODEPARTAMENTO, CODIGO"
        End If
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODIGO")
                ' Campo3 holds the department name, so each city row shows its parent department.
                row("Campo3") = dr("DESDEPARTAMENTO")
                row("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            End While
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

    Public Function infZona(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' Zones are joined to their city with an INNER JOIN and filtered on the zone's own
        ' CODEMPRESA; a zone whose CODCIUDAD has no CIUDAD row is omitted.
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(Z.NUMZONA)))+" _
        & "LTRIM(RTRIM(Z.NUMZONA)) AS NUMERO, RTRIM(Z.NUMZONA) AS CODIGO, " _
        & "RTRIM(Z.DESZONA) AS DESCRIPCION, REPLICATE('0',5-LEN(RTRIM(C.NUMCIUDAD)))+" _
        & "LTRIM(RTRIM(C.NUMCIUDAD)) AS CIUDAD, RTRIM(C.NUMCIUDAD) AS " _
        & "CODIGOCIUDAD, RTRIM(C.DESCIUDAD) AS DESCIUDAD " _
        & "FROM ZONA Z INNER JOIN CIUDAD C ON " _
        & "Z.CODCIUDAD = C.CODCIUDAD WHERE Z.CODEMPRESA = " & empCodigo _
        & " ORDER BY "
        ' tipo 1 orders by the padded city number and then the zone number; any other value orders
        ' by the trimmed city code and then the zone code.
        If (tipo = 1) Then
            sql = sql & " CIUDAD, NUMERO"
        Else
            sql = sql & " CODIGOCIUDAD, CODIGO"
        End If
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODIGO")
                ' Campo3 holds the city name; CIUDAD and CODIGOCIUDAD are selected only to sort
                ' the rows by city first.
                row("Campo3") = dr("DESCIUDAD")
                row("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            End While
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

End Class
