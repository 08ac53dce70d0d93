' Copies product data from a source database into a target database, once for each company/branch
' pair listed in a caller's table. For each pair, one query on sqlc1 fills dtDatos with one row
' per product, price list and stock location. Each row is then turned into text SQL literals and
' written through cmd2 on sqlc2: an insert-if-missing into ARTICULO, an insert-or-update of stock
' in AGENCIADEPOSITOARTICULO, and an insert-or-update of price in DETALLELISTAPRECIO. Statements
' are sent only when the target company code is 6. The connections, commands, adapter, SQL strings
' and data tables are members shared with the rest of the partial class; AbrirConexiones must open
' both connections before the loop, and the Finally block closes them.
Imports System.Data.SqlClient
Imports System.Text
Imports BD

Partial Public Class Exportar

#Region "Declaraciones"

#End Region

#Region "Articulos"

#Region "Exportar_Articulo"

    ''' <summary>
    ''' codEmpresa filters the source products, while each row of dtCodigos (columns CODEMPRESA and
    ''' CODSUCURSAL) drives one full pass. Returns False on an empty dtCodigos or on any exception
    ''' outside the per-row Try. Otherwise it returns True, even when individual rows failed and
    ''' were only logged to files.
    ''' </summary>
    Public Function Exportar_Articulo(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable) As Boolean

        ' The check runs before AbrirConexiones, so returning here leaves nothing open to close.
        If dtCodigos.Rows.Count = 0 Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        End If

        ' Called outside the Try, so the Finally that closes both connections covers only work
        ' done after the connections are open.
        AbrirConexiones()

        Try

            ' codEmpresaAJ is the company code written into the target tables and chooses which
            ' branch of statements runs; it can differ from the codEmpresa parameter used to
            ' filter the source.
            Dim codEmpresaAJ As Long
            Dim codSucursal As Long

            For j As Integer = 0 To dtCodigos.Rows.Count - 1

                ' Fill appends to an existing table, so rows from the previous pair must be
                ' cleared or they would be exported again.
                dtDatos.Rows.Clear()
                dtDetalle.Rows.Clear()
                dtDescripcion.Rows.Clear()

                ' A DBNull or non-numeric code makes CLng throw here, outside the per-row Try,
                ' which ends the whole export with False.
                codEmpresaAJ = CLng(dtCodigos.Rows(j).Item("CODEMPRESA"))
                codSucursal = CLng(dtCodigos.Rows(j).Item("CODSUCURSAL"))

                sql1 = ""
                ' Rows come from the given branch plus every branch whose CODSUCURSALPERTENECE
                ' points to it, and NUMAGENCIA is taken from that parent branch. EXISTENCIATOTAL
                ' sums PRODUCTOSUCURSAL over all branches, not just the filtered ones. Because the
                ' result repeats a product for every price list and location, the ARTICULO insert
                ' below runs many times per product, and its existence check turns the repeats
                ' into no-ops. The inner joins use the raw P columns, so a product is returned
                ' only when every lookup row exists.
                sql1 = _
                    " select P.CODPRODUCTO, " & vbCrLf & _
                    " rtrim(P.CODIGOORIGINAL) as CODIGOORIGINAL, " & vbCrLf & _
                    " substring(P.DESPRODUCTO, 1, 50) as DESPRODUCTO, " & vbCrLf & _
                    " isnull(P.CODFAMILIA, 1) as CODFAMILIA, " & vbCrLf & _
                    " cast(F.NUMFAMILIA as integer) as NUMFAMILIA, " & vbCrLf & _
                    " isnull(P.CODMARCA, 1) as CODMARCA, " & vbCrLf & _
                    " cast(M.NUMMARCA as integer) as NUMMARCA, " & vbCrLf & _
                    " isnull(P.CODLINEA, 1) as CODLINEA, " & vbCrLf & _
                    " cast(L.NUMLINEA as integer) as NUMLINEA, " & vbCrLf & _
                    " isnull(P.CODRUBRO, 1) as CODRUBRO, " & vbCrLf & _
                    " cast(R.NUMRUBRO as integer) as NUMRUBRO, " & vbCrLf & _
                    " isnull(P.CODPROVEEDOR, 1) as CODPROVEEDOR, " & vbCrLf & _
                    " isnull(P.CODIVA, 1) as CODIVA, " & vbCrLf & _
                    " cast(I.NUMIVA as integer) as NUMIVA, " & vbCrLf & _
                    " cast(isnull((select sum(CANTIDAD) from PRODUCTOSUCURSAL where " & vbCrLf & _
                    " CODPRODUCTO = P.CODPRODUCTO), 0) as numeric(18,5)) as EXISTENCIATOTAL, " & vbCrLf & _
                    " case isnull(P.PRODUCTOACTIVO, 0) when 1 then 'A' else 'I' end as PRODUCTOACTIVO, " & vbCrLf & _
                    " isnull(P.CODCATEGORIA, 0) as CODCATEGORIA, " & vbCrLf & _
                    " cast(CP.NUMCATEGORIA as integer) as NUMCATEGORIA, " & vbCrLf & _
                    " isnull(P.CODMEDIDA, 0) as CODMEDIDA, " & vbCrLf & _
                    " cast(UM.NUMMEDIDA as integer) as NUMMEDIDA, " & vbCrLf & _
                    " isnull(cast(P.UNIDADESTADISTICA as numeric(18,5)), 0) as UNIDADESTADISTICA, " & vbCrLf & _
                    " isnull(cast(P.PESOMAXIMO as numeric(18,5)), 0) as PESOMAXIMO, " & vbCrLf & _
                    " isnull(substring(P.CODIGOBARRA, 1, 15), '') as CODIGOBARRA, " & vbCrLf & _
                    " isnull(cast(P.ULTIMOCOSTO as numeric(18,5)), 0) as ULTIMOCOSTO, " & vbCrLf & _
                    " isnull(cast(P.COSTOPP as numeric(18,5)), 0) as COSTOPP, " & vbCrLf & _
                    " isnull(cast(PS.CANTIDAD as numeric(18,5)), 0) as CANTIDAD, " & vbCrLf & _
                    " isnull(S.CODSUCURSALPERTENECE, 0) as CODAGENCIA, " & vbCrLf & _
                    " isnull(cast(SS.NUMSUCURSAL as integer), 0) as NUMAGENCIA, " & vbCrLf & _
                    " PS.CODSUCURSAL as CODDEPOSITO, " & vbCrLf & _
                    " cast(S.NUMSUCURSAL as integer) as NUMDEPOSITO, " & vbCrLf & _
                    " PR.CODLISTA, rtrim(TL.NUMLISTA) as NUMLISTA, " & vbCrLf & _
                    " isnull(cast(PR.PRECIOVENTA as numeric(18,5)), 0) as PRECIOVENTA " & vbCrLf & _
                    " from PRODUCTOS P " & vbCrLf & _
                    " inner join PRECIO PR on P.CODPRODUCTO = PR.CODPRODUCTO " & vbCrLf & _
                    " inner join TIPOLISTA TL on PR.CODLISTA = TL.CODLISTA " & vbCrLf & _
                    " inner join PRODUCTOSUCURSAL PS on P.CODPRODUCTO = PS.CODPRODUCTO " & vbCrLf & _
                    " inner join SUCURSAL S on PS.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf & _
                    " inner join SUCURSAL SS on S.CODSUCURSALPERTENECE = SS.CODSUCURSAL " & vbCrLf & _
                    " inner join FAMILIA F on P.CODFAMILIA = F.CODFAMILIA " & vbCrLf & _
                    " inner join MARCA M on P.CODMARCA = M.CODMARCA " & vbCrLf & _
                    " inner join LINEA L on P.CODLINEA = L.CODLINEA " & vbCrLf & _
                    " inner join RUBRO R on P.CODRUBRO = R.CODRUBRO " & vbCrLf & _
                    " inner join IVA I on P.CODIVA = I.CODIVA " & vbCrLf & _
                    " inner join CATEGORIAPRODUCTO CP on P.CODCATEGORIA = CP.CODCATEGORIA " & vbCrLf & _
                    " inner join UNIDADMEDIDA UM on P.CODEMBALAJE = UM.CODMEDIDA " & vbCrLf & _
                    " where P.CODEMPRESA = " & codEmpresa & vbCrLf & _
                    " and P.CODPROVEEDOR in(select CODPROVEEDOR from PROVEEDOR where NUMPROVEEDOR = '80009641-0') " & vbCrLf & _
                    " and (PS.CODSUCURSAL = " & codSucursal & " or PS.CODSUCURSAL in(select CODSUCURSAL from SUCURSAL " & _
                    "where CODSUCURSALPERTENECE = " & codSucursal & ")) " & vbCrLf

                cmd1.Connection = sqlc1
                cmd1.CommandText = sql1
                ' CommandTimeout is in seconds, so 5 * 60000 allows 300000 seconds.
                cmd1.CommandTimeout = 5 * 60000
                da1 = New SqlDataAdapter(cmd1)
                ' The first Fill creates dtDatos's columns from the query's aliases, which the
                ' Item names below depend on.
                da1.Fill(dtDatos)

                If dtDatos.Rows.Count > 0 Then

                    ' The values are kept as strings because most of them are spliced into the SQL
                    ' text as literals. They are declared outside the row loop so the Catch can
                    ' report the values of the row that failed.
                    Dim NUMEROARTICULO As String
                    Dim DESCRIPCION As String
                    Dim NUMFAMILIA As Long
                    Dim NUMMARCA As Long
                    Dim NUMLINEA As Long
                    Dim NUMRUBRO As Long
                    Dim CODDIVISION As Long
                    Dim NUMIVA As Long
                    Dim EXISTENCIATOTAL As String
                    Dim ESTADO As String
                    Dim NUMCLASIFICACION As String
                    Dim NUMUNIDADMEDIDA As String
                    Dim UNIDADESTADISTICA As String
                    Dim PESO As String
                    Dim CODIGOBARRA As String
                    Dim COSTOULTIMO As String
                    Dim COSTOPROMEDIO As String
                    Dim AGENCIA As String
                    Dim DEPOSITO As String
                    Dim EXISTENCIADEPOSITO As String
                    Dim NUMLISTA As String
                    Dim PRECIOVENTA As String

                    NUMEROARTICULO = ""
                    DESCRIPCION = ""
                    NUMFAMILIA = 0
                    NUMMARCA = 0
                    NUMLINEA = 0
                    NUMRUBRO = 0
                    CODDIVISION = 0
                    NUMIVA = 0
                    EXISTENCIATOTAL = ""
                    ESTADO = ""
                    NUMCLASIFICACION = ""
                    NUMUNIDADMEDIDA = ""
                    UNIDADESTADISTICA = ""
                    PESO = ""
                    CODIGOBARRA = ""
                    COSTOULTIMO = ""
                    COSTOPROMEDIO = ""
                    AGENCIA = ""
                    DEPOSITO = ""
                    EXISTENCIADEPOSITO = ""
                    NUMLISTA = ""
                    PRECIOVENTA = ""

                    For i As Integer = 0 To dtDatos.Rows.Count - 1

                        ' The assignments rely on implicit conversion, and they run outside the
                        ' per-row Try, so a conversion failure here aborts the whole export
                        ' instead of being logged.
                        NUMEROARTICULO = dtDatos.Rows(i).Item("CODIGOORIGINAL")
                        DESCRIPCION = dtDatos.Rows(i).Item("DESPRODUCTO").ToString()
                        NUMFAMILIA = dtDatos.Rows(i).Item("NUMFAMILIA")
                        NUMMARCA = dtDatos.Rows(i).Item("NUMMARCA")
                        NUMLINEA = dtDatos.Rows(i).Item("NUMLINEA")
                        NUMRUBRO = dtDatos.Rows(i).Item("NUMRUBRO")
                        ' In the ARTICULO insert the values are positional: NUMFAMILIA fills
                        ' CODDIVISION, NUMMARCA fills CODMARCA, NUMLINEA fills CODLINEA, NUMRUBRO
                        ' fills CODTIPO, this fixed 1 fills CODPROVEEDOR, and NUMIVA fills
                        ' CODREGIMEN.
                        CODDIVISION = 1
                        NUMIVA = dtDatos.Rows(i).Item("NUMIVA")
                        EXISTENCIATOTAL = dtDatos.Rows(i).Item("EXISTENCIATOTAL")
                        ' The decimal is first turned into text by the current culture, so this
                        ' expects a comma as the decimal mark. For example, "1234,50000" loses no
                        ' dots and becomes "1234.50000", which SQL accepts as a numeric literal.
                        EXISTENCIATOTAL = EXISTENCIATOTAL.Replace(".", "").Replace(",", ".")
                        ESTADO = dtDatos.Rows(i).Item("PRODUCTOACTIVO")
                        NUMCLASIFICACION = dtDatos.Rows(i).Item("NUMCATEGORIA")
                        ' A zero category is written as the bare word NULL, so the insert stores a
                        ' database null instead of code 0.
                        If NUMCLASIFICACION = "0" Then NUMCLASIFICACION = "NULL"
                        NUMUNIDADMEDIDA = dtDatos.Rows(i).Item("NUMMEDIDA")
                        If NUMUNIDADMEDIDA = "0" Then NUMUNIDADMEDIDA = "NULL"
                        UNIDADESTADISTICA = dtDatos.Rows(i).Item("UNIDADESTADISTICA")
                        ' The zero test uses the original decimal rather than the reformatted
                        ' text. The resulting "NULL" contains neither a dot nor a comma, so the
                        ' Replace on the next line leaves it unchanged.
                        If CDec(dtDatos.Rows(i).Item("UNIDADESTADISTICA")) = 0 Then UNIDADESTADISTICA = "NULL"
                        UNIDADESTADISTICA = UNIDADESTADISTICA.Replace(".", "").Replace(",", ".")
                        PESO = dtDatos.Rows(i).Item("PESOMAXIMO")
                        PESO = PESO.Replace(".", "").Replace(",", ".")
                        ' The barcode, article number and description are sent as command
                        ' parameters rather than spliced into the SQL text.
                        CODIGOBARRA = dtDatos.Rows(i).Item("CODIGOBARRA")
                        COSTOULTIMO = dtDatos.Rows(i).Item("ULTIMOCOSTO")
                        COSTOULTIMO = COSTOULTIMO.Replace(".", "").Replace(",", ".")
                        COSTOPROMEDIO = dtDatos.Rows(i).Item("COSTOPP")
                        COSTOPROMEDIO = COSTOPROMEDIO.Replace(".", "").Replace(",", ".")
                        AGENCIA = dtDatos.Rows(i).Item("NUMAGENCIA")
                        DEPOSITO = dtDatos.Rows(i).Item("NUMDEPOSITO")
                        EXISTENCIADEPOSITO = dtDatos.Rows(i).Item("CANTIDAD")
                        EXISTENCIADEPOSITO = EXISTENCIADEPOSITO.Replace(".", "").Replace(",", ".")
                        NUMLISTA = dtDatos.Rows(i).Item("NUMLISTA")
                        PRECIOVENTA = dtDatos.Rows(i).Item("PRECIOVENTA")
                        PRECIOVENTA = PRECIOVENTA.Replace(".", "").Replace(",", ".")

                        ' Any failure while writing this row is caught below, written to a log
                        ' file, and followed by the next row.
                        Try

                            'INICO BEGIN.........................................................

                            If codEmpresaAJ = 6 Then

                                '-----Insertar Articulos
                                sql2 = ""
                                ' The statement only inserts. When the company already has a row
                                ' with this article number, its description, costs and stock total
                                ' are left as they were. @CODIGO is an int, so SQL Server converts
                                ' the parameter text, and a non-numeric code fails and gets
                                ' logged. ESTADO is quoted as 'A' or 'I', while UNIDAD and VOLUMEN
                                ' are fixed at 1.
                                sql2 = _
                                        " declare @CODEMPRESA as smallint, @CODIGO as int " & vbCrLf & _
                                        " declare @CODEXISTE as numeric(18,0), @DESCRIPCION as char(50) " & vbCrLf & _
                                        " set @CODEMPRESA = " & codEmpresaAJ & " " & vbCrLf & _
                                        " set @CODIGO = @NUMEROARTICULO " & vbCrLf & _
                                        " set @DESCRIPCION = @DESCRIPCIONARTICULO " & vbCrLf & _
                                        " select @CODEXISTE = " & "isnull((select max(CODEMPRESA) from ARTICULO " & vbCrLf & _
                                        " where CODEMPRESA = @CODEMPRESA and NROARTICULO = @CODIGO), 0) " & vbCrLf & _
                                        " if @CODEXISTE = 0 " & vbCrLf & _
                                        "	begin " & vbCrLf & _
                                        "		insert into ARTICULO (CODEMPRESA, NROARTICULO, DESCRIPCIONARTICULO, " & vbCrLf & _
                                        "       CODDIVISION, CODMARCA, CODLINEA, CODTIPO, " & vbCrLf & _
                                        "       CODPROVEEDOR, CODREGIMEN, UNIDAD, TOTALEXISTENCIA, " & vbCrLf & _
                                        "       ESTADO, CODCLASIFICACION, CODUNIDADMEDIDA, UNIDADESTADISTICA, " & vbCrLf & _
                                        "       VOLUMEN, PESO, CODIGOBARRA, COSTOULTIMO, COSTOPROMEDIO) " & vbCrLf & _
                                        " 		values(@CODEMPRESA, @CODIGO, @DESCRIPCION, " & vbCrLf & _
                                        "       " & NUMFAMILIA & ", " & NUMMARCA & ", " & NUMLINEA & ", " & NUMRUBRO & ", " & vbCrLf & _
                                        "       " & CODDIVISION & ", " & NUMIVA & ", 1, " & EXISTENCIATOTAL & ", " & vbCrLf & _
                                        "       '" & ESTADO & "', " & NUMCLASIFICACION & ", " & NUMUNIDADMEDIDA & ", " & UNIDADESTADISTICA & ", " & vbCrLf & _
                                        "       1, " & PESO & ", @CODIGOBARRA, " & COSTOULTIMO & ", " & COSTOPROMEDIO & ") " & vbCrLf & _
                                        "   end " & vbCrLf
                                ' cmd2 is reused for every statement and row. Without clearing, a
                                ' second AddWithValue with the same name would leave the command
                                ' with duplicate parameters.
                                cmd2.Parameters.Clear()
                                cmd2.Parameters.AddWithValue("@NUMEROARTICULO", NUMEROARTICULO)
                                cmd2.Parameters.AddWithValue("@DESCRIPCIONARTICULO", DESCRIPCION)
                                cmd2.Parameters.AddWithValue("@CODIGOBARRA", CODIGOBARRA)
                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 5 * 60000
                                ' No transaction wraps the three statements, so an ARTICULO row
                                ' inserted here stays even if the stock or price statement for the
                                ' same row then fails.
                                cmd2.ExecuteNonQuery()


                                ' Val reads the leading number of NUMDEPOSITO. Rows from deposits
                                ' 5 and 14801 both write into the same fixed target agency 10 and
                                ' deposit 5. So if a product has stock in both, whichever row is
                                ' processed later sets the final EXISTENCIA.
                                If Val(DEPOSITO) = 5 Or Val(DEPOSITO) = 14801 Then

                                    '-----Insertar Articulo Agencia Deposito
                                    sql2 = ""
                                    ' This statement does both jobs: it inserts the stock row when
                                    ' it is missing and otherwise overwrites EXISTENCIA. Because a
                                    ' product repeats once per price list, the same value may be
                                    ' written several times.
                                    sql2 = _
                                            " declare @CODEMPRESA as smallint, @CODAGENCIA as smallint, @CODDEPOSITO as smallint " & vbCrLf & _
                                            " declare @NROARTICULO as int, @CODEXISTE as numeric(18,5) " & vbCrLf & _
                                            " set @CODEMPRESA = " & codEmpresaAJ & " " & vbCrLf & _
                                            " set @CODAGENCIA = " & 10 & " " & vbCrLf & _
                                            " set @CODDEPOSITO = " & 5 & " " & vbCrLf & _
                                            " set @NROARTICULO = @NUMEROARTICULO " & vbCrLf & _
                                            " select @CODEXISTE = isnull((select max(CODEMPRESA) from AGENCIADEPOSITOARTICULO " & vbCrLf & _
                                            " where CODEMPRESA = @CODEMPRESA and CODAGENCIA = @CODAGENCIA " & vbCrLf & _
                                            " and CODDEPOSITO = @CODDEPOSITO and NROARTICULO = @NROARTICULO), 0) " & vbCrLf & _
                                            " if @CODEXISTE = 0 " & vbCrLf & _
                                            "	begin " & vbCrLf & _
                                            "		insert into AGENCIADEPOSITOARTICULO (CODEMPRESA, CODAGENCIA, CODDEPOSITO, " & vbCrLf & _
                                            "       NROARTICULO, EXISTENCIA) " & vbCrLf & _
                                            " 		values(@CODEMPRESA, @CODAGENCIA, @CODDEPOSITO, " & vbCrLf & _
                                            "       @NROARTICULO, " & EXISTENCIADEPOSITO & ") " & vbCrLf & _
                                            "   end " & vbCrLf & _
                                            " else " & vbCrLf & _
                                            "   begin " & vbCrLf & _
                                            "       update AGENCIADEPOSITOARTICULO set EXISTENCIA = " & EXISTENCIADEPOSITO & " " & vbCrLf & _
                                            "       where CODEMPRESA = @CODEMPRESA and CODAGENCIA = @CODAGENCIA " & vbCrLf & _
                                            "       and CODDEPOSITO = @CODDEPOSITO and NROARTICULO = @NROARTICULO " & vbCrLf & _
                                            "   end " & vbCrLf
                                    cmd2.Parameters.Clear()
                                    cmd2.Parameters.AddWithValue("@NUMEROARTICULO", NUMEROARTICULO)
                                    cmd2.Connection = sqlc2
                                    cmd2.CommandText = sql2
                                    cmd2.CommandTimeout = 5 * 60000
                                    cmd2.ExecuteNonQuery()

                                End If

                                ' Val always reads a dot as the decimal mark, so the reformatted
                                ' "1234.50000" gives 1234.5. A zero or negative price skips the
                                ' price statement.
                                If Val(PRECIOVENTA) > 0 Then

                                    '-----Insertar Detalle Precio Articulo
                                    sql2 = ""
                                    ' The row is keyed by company, list number and article. An
                                    ' existing price is overwritten with PRECIOVENTA, otherwise a
                                    ' new one is inserted; @NROLISTAPRECIO is a smallint converted
                                    ' from the trimmed NUMLISTA parameter.
                                    sql2 = _
                                            " declare @CODEMPRESA as smallint, @NROLISTAPRECIO as smallint " & vbCrLf & _
                                            " declare @NROARTICULO as int, @CODEXISTE as numeric(18,5) " & vbCrLf & _
                                            " set @CODEMPRESA = " & codEmpresaAJ & " " & vbCrLf & _
                                            " set @NROLISTAPRECIO = @NUMLISTA " & vbCrLf & _
                                            " set @NROARTICULO = @NUMEROARTICULO " & vbCrLf & _
                                            " select @CODEXISTE = isnull((select max(CODEMPRESA) from DETALLELISTAPRECIO " & vbCrLf & _
                                            " where CODEMPRESA = @CODEMPRESA and NROLISTAPRECIO = @NROLISTAPRECIO " & vbCrLf & _
                                            " and NROARTICULO = @NROARTICULO), 0) " & vbCrLf & _
                                            " if @CODEXISTE = 0 " & vbCrLf & _
                                            "	begin " & vbCrLf & _
                                            "		insert into DETALLELISTAPRECIO (CODEMPRESA, NROLISTAPRECIO, " & vbCrLf & _
                                            "       NROARTICULO, PRECIO) " & vbCrLf & _
                                            " 		values(@CODEMPRESA, @NROLISTAPRECIO, @NROARTICULO, " & PRECIOVENTA & ") " & vbCrLf & _
                                            "   end " & vbCrLf & _
                                            " else " & vbCrLf & _
                                            "   begin " & vbCrLf & _
                                            "       update DETALLELISTAPRECIO set PRECIO = " & PRECIOVENTA & " " & vbCrLf & _
                                            "       where CODEMPRESA = @CODEMPRESA and NROLISTAPRECIO = @NROLISTAPRECIO " & vbCrLf & _
                                            "       and NROARTICULO = @NROARTICULO " & vbCrLf & _
                                            "   end " & vbCrLf
                                    cmd2.Parameters.Clear()
                                    cmd2.Parameters.AddWithValue("@NUMLISTA", NUMLISTA)
                                    cmd2.Parameters.AddWithValue("@NUMEROARTICULO", NUMEROARTICULO)
                                    cmd2.Connection = sqlc2
                                    cmd2.CommandText = sql2
                                    cmd2.CommandTimeout = 5 * 60000
                                    cmd2.ExecuteNonQuery()

                                End If

                            End If

                            If codEmpresaAJ = 7 Then

                                If Val(DEPOSITO) = 4 Then

                                End If

                                If Val(PRECIOVENTA) > 0 Then

                                End If

                            End If

                        Catch ex As Exception
                            ' The log path is built from the application path. When that path ends
                            ' in "bin", the last four characters are removed, so "...\App\bin"
                            ' becomes "...\App" and logs go beside the bin folder.
                            Dim fs As System.IO.FileStream
                            Dim lineas As String
                            Dim ss As New Funcion.Sistema
                            lineas = ss.AppPath(False)
                            Try
                                Dim ultCarpeta As String = lineas.Substring(lineas.Length - 3, 3)
                                If ultCarpeta = "bin" Then
                                    lineas = lineas.Substring(0, lineas.Length - 4)
                                End If
                            Finally
                            End Try
                            ' The date and time are zero-padded: 5 March 2026 at 14:07, branch 0,
                            ' row 12 gives "..._20260305_1407_0_12.txt". File.Create truncates an
                            ' existing file of the same name.
                            lineas = lineas & "\Reg_Error\ErrorInsercionArticulo_" & Now.ToString("yyyyMMdd_HHmm") & "_" & j.ToString & "_" & i.ToString & ".txt"
                            ' File.Create needs the Reg_Error folder to exist. If it throws, the
                            ' exception leaves this Catch and reaches the outer one, which ends
                            ' the export.
                            fs = System.IO.File.Create(lineas)
                            If codEmpresaAJ = 6 Then
                                Dim info As Byte()
                                ' GetBytes does not emit the byte-order mark even though the
                                ' encoding is built with it enabled, so only the text is written.
                                Dim Encoding As New UTF8Encoding(True)
                                ' sql2 is assigned just before each execute, so the "Sentencia"
                                ' part holds the statement that failed. Its @ placeholders are not
                                ' filled in; the parameter values appear in the Numero and Nro
                                ' Lista lines. The fields are separated by semicolons and line
                                ' breaks.
                                info = Encoding.GetBytes("ARTICULO;" & ControlChars.NewLine & "codEmpresaAJ: " & codEmpresaAJ.ToString & ";" & ControlChars.NewLine & _
                                                         "Numero: " & NUMEROARTICULO.Trim & ";" & ControlChars.NewLine & "Articulo: " & DESCRIPCION.Trim & ";" & ControlChars.NewLine & _
                                                         "Agencia: " & AGENCIA.Trim & ";" & ControlChars.NewLine & "Deposito: " & DEPOSITO.Trim & ";" & ControlChars.NewLine & _
                                                         "Nro Lista: " & NUMLISTA.Trim & ";" & ControlChars.NewLine & "Error: " & ex.Message & ";" & ControlChars.NewLine & "Sentencia: " & sql2.ToString)
                                fs.Write(info, 0, info.Length)
                                fs.Close()
                            End If
                            If codEmpresaAJ = 7 Then
                            End If
                        End Try

                        'FINAL END.................................................................

                    Next i

                End If

            Next j


        Catch ex As Exception
            ' Statements already executed on sqlc2 remain in the target database when the export
            ' stops here.
            MsgBox(ex.ToString)
            Return False
        Finally
            ' These calls run on every path after the connections were opened, including the
            ' Return False just above.
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)
        End Try

        ' Reaching this point means every pair was processed; row-level errors appear only in the
        ' Reg_Error files.
        Return True

    End Function

#End Region


#End Region

End Class
