' Copies sellers and price lists from a source database into a target database, making one pass
' for each company and branch row in dtCodigos. Each function opens both connections and reads
' source rows through cmd1 on sqlc1 into the class-level dtDatos. For every row it then runs an
' insert-if-missing batch through cmd2 on sqlc2. When a single row fails, the error goes to a text
' file under Reg_Error and the loop continues. Any other failure shows a message box and returns
' False, and both connections are closed in every case.
Imports BD.ABD
Imports BD.ABD_AJ
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Partial Public Class Exportar
    'conexiones
    'comandos
    'sql(s)

    Public Function Exportar_Vendedor(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable) As Boolean
        ' An empty code table is treated as a caller error: the user sees a message and nothing is
        ' opened or read.
        If (dtCodigos.Rows.Count = 0) Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        Else
            ' Both connections are opened once here and shared by every branch pass below; the
            ' Finally block closes them.
            AbrirConexiones()
            Dim codEmpresaAJ As Long
            Dim codSucursal As Long
            Try
                For j As Integer = 0 To dtCodigos.Rows.Count - 1
                    ' Fill appends to whatever dtDatos already holds, so clearing it keeps the
                    ' previous branch's sellers from being exported again.
                    dtDatos.Rows.Clear()
                    codEmpresaAJ = dtCodigos.Rows(j).Item("CODEMPRESA")
                    codSucursal = dtCodigos.Rows(j).Item("CODSUCURSAL")
                    sql1 = ""
                    ' Source values are shaped to fit the target. Names are cut to 50 characters
                    ' and users to 20, and a missing user becomes 'S/U'. ESTADO null or 0 becomes
                    ' 'I'; any other value becomes 'A'. Every row gets the family with the
                    ' smallest CODFAMILIA. Only sellers of this company and branch whose scale has
                    ' NUMESCALA '1' are selected.
                    sql1 = " select V.CODVENDEDOR as CODVENDEDOR, " & vbCrLf &
                       " substring(V.DESVENDEDOR, 1, 50) as DESVENDEDOR, " & vbCrLf &
                       " cast(V.NUMVENDEDOR as integer) as NUMVENDEDOR, " &
                       " ISNULL(CAST(RTRIM(V.PUNTOEXPEDISION) AS INTEGER),0) AS CODIGOAJ, " & vbCrLf &
                       " isnull(V.CODSUCURSALPERTENECE, 1) as CODSUCURSALPERTENECE, " & vbCrLf &
                       " cast(S1.NUMSUCURSAL as integer) as NUMSUCURSALPERTENECE, " & vbCrLf &
                       " isnull(V.CODSUCURSALPRODUCTO, 1) as CODSUCURSALPRODUCTO, " & vbCrLf &
                       " cast(S2.NUMSUCURSAL as integer) as NUMSUCURSALPRODUCTO, " & vbCrLf &
                       " (select min(CODFAMILIA) from FAMILIA) as CODFAMILIA,  " & vbCrLf &
                       " (select cast(NUMFAMILIA as integer) from FAMILIA where " & vbCrLf &
                       " CODFAMILIA in(select min(CODFAMILIA) from FAMILIA)) as NUMFAMILIA,  " & vbCrLf &
                       " isnull(substring(U.DESUSUARIO, 1, 20), 'S/U') as USUARIO, " & vbCrLf &
                       " case isnull(V.ESTADO, 0) when 0 then 'I' else 'A' end as ESTADO " & vbCrLf &
                       " from VENDEDOR V " & vbCrLf &
                       " left outer join USUARIO U on V.USUARIO = U.CODUSUARIO " & vbCrLf &
                       " left outer join SUCURSAL S1 on V.CODSUCURSALPERTENECE = S1.CODSUCURSAL " & vbCrLf &
                       " left outer join SUCURSAL S2 on V.CODSUCURSALPRODUCTO = S2.CODSUCURSAL " & vbCrLf &
                       " where V.CODEMPRESA = " & codEmpresa & vbCrLf &
                       " and V.CODSUCURSALPERTENECE = " & codSucursal & vbCrLf &
                         " and V.CODESCALA in(select CODESCALA from ESCALATARJETAS where NUMESCALA = '1') " & vbCrLf

                    cmd1.Connection = sqlc1
                    cmd1.CommandText = sql1
                    ' CommandTimeout is in seconds, so long reads are effectively never cut off.
                    cmd1.CommandTimeout = 300000

                    da1 = New SqlClient.SqlDataAdapter(cmd1)
                    da1.Fill(dtDatos)
                    If (dtDatos.Rows.Count > 0) Then
                        Dim codigoAJ As Long = 0
                        Dim vendedor As String = ""
                        Dim codSucPertenece As Long = 0
                        Dim codPuntoVenta As Long = 0
                        Dim codDivision As Long = 0
                        Dim usuario As String = ""
                        Dim estado As String = ""
                        For k As Integer = 0 To dtDatos.Rows.Count - 1
                            ' CODIGOAJ is the trimmed PUNTOEXPEDISION cast to integer, or 0 when
                            ' null. Example: a PUNTOEXPEDISION of null gives 0, so a seller with
                            ' NUMVENDEDOR 37 is exported with code 37; a PUNTOEXPEDISION of '12'
                            ' gives code 12.
                            If (dtDatos.Rows(k).Item("CODIGOAJ") > 0) Then
                                codigoAJ = dtDatos.Rows(k).Item("CODIGOAJ")
                            Else
                                codigoAJ = dtDatos.Rows(k).Item("NUMVENDEDOR")
                            End If
                            vendedor = dtDatos.Rows(k).Item("DESVENDEDOR").ToString()
                            codSucPertenece = dtDatos.Rows(k).Item("NUMSUCURSALPERTENECE")
                            ' The string cases are compared after conversion to Long. A source
                            ' branch number of 148 is sent as agency 10 with deposit 5. Branch 4
                            ' keeps agency 4 and gets deposit 4. Any other branch number goes out
                            ' unchanged as the agency.
                            Select Case codSucPertenece
                                Case "148"
                                    codSucPertenece = "10"
                                    codPuntoVenta = "5"
                                Case "4"
                                    codPuntoVenta = "4"
                            End Select

                            codDivision = dtDatos.Rows(k).Item("NUMFAMILIA")

                            usuario = dtDatos.Rows(k).Item("USUARIO")
                            estado = dtDatos.Rows(k).Item("ESTADO")
                            ' This Try covers one seller only, so a failed insert is logged and
                            ' the loop moves on to the next row.
                            Try
                                ' Only rows whose mapped company is 6 are written to the target.
                                If codEmpresaAJ = 6 Then
                                    sql2 = ""

                                    ' The batch inserts only when no VENDEDOR row has this company
                                    ' and code. max(CODEMPRESA) is null when nothing matches, and
                                    ' isnull turns that into 0. Example: company 6 and code 37
                                    ' with no existing row gives 0, so the row is inserted. If the
                                    ' row exists, the result is 6 and nothing changes, because
                                    ' existing sellers are never updated. Numeric values are
                                    ' concatenated in, while the three text values travel as
                                    ' parameters.
                                    sql2 = " declare @CODEMPRESA as smallint, @CODIGO as smallint " & vbCrLf &
                                   " declare @DESCRIPCION as char(50), @CODEXISTE as numeric(18,0) " & vbCrLf &
                                   " declare @CODAGENCIA as smallint, @CODDEPOSITO as smallint " & vbCrLf &
                                   " declare @CODDIVISION as smallint, @USUARIO as char(20) " & vbCrLf &
                                   " declare @ESTADO as char(1) " & vbCrLf &
                                   " set @CODEMPRESA = " & codEmpresaAJ & " " & vbCrLf &
                                   " set @CODIGO = " & codigoAJ & " " & vbCrLf &
                                   " set @DESCRIPCION = @pDESCRIPCION " & vbCrLf &
                                   " set @CODAGENCIA = " & codSucPertenece & " " & vbCrLf &
                                   " set @CODDEPOSITO = " & codPuntoVenta & " " & vbCrLf &
                                   " set @CODDIVISION = " & codDivision & " " & vbCrLf &
                                   " set @USUARIO = @pUSUARIO " & vbCrLf &
                                   " set @ESTADO = @pESTADO " & vbCrLf &
                                   " select @CODEXISTE = isnull((select max(CODEMPRESA) from VENDEDOR " & vbCrLf &
                                   " where CODEMPRESA = @CODEMPRESA and CODVENDEDOR = @CODIGO), 0) " & vbCrLf &
                                   " if @CODEXISTE = 0 " & vbCrLf &
                                   vbTab & "begin " & vbCrLf &
                                   vbTab & vbTab & "insert into VENDEDOR (CODEMPRESA, CODVENDEDOR, NOMBREVENDEDOR, CODAGENCIA, CODDEPOSITO, " & vbCrLf &
                                   "       CODDIVISION, USUARIO, ESTADO) " & vbCrLf &
                                   " " & vbTab & vbTab & "values(@CODEMPRESA, @CODIGO, @DESCRIPCION, @CODAGENCIA, @CODDEPOSITO, " & vbCrLf &
                                   "       @CODDIVISION, @USUARIO, @ESTADO) " & vbCrLf &
                                   "   end " & vbCrLf

                                    cmd2.Connection = sqlc2
                                    cmd2.CommandText = sql2
                                    cmd2.CommandTimeout = 300000
                                    ' cmd2 is reused for every row, so its parameters are cleared
                                    ' before they are added and again after execution.
                                    cmd2.Parameters.Clear()
                                    cmd2.Parameters.AddWithValue("@pDESCRIPCION", vendedor)
                                    cmd2.Parameters.AddWithValue("@pUSUARIO", usuario)
                                    cmd2.Parameters.AddWithValue("@pESTADO", estado)
                                    cmd2.ExecuteNonQuery()
                                    cmd2.Parameters.Clear()
                                End If
                                If codEmpresaAJ = 7 Then

                                End If
                            Catch ex As Exception
                                Dim sistema As New Funcion.Sistema
                                ' When the application path ends in "bin", the last four
                                ' characters are removed so the log folder sits one level up.
                                ' Example: "C:\App\bin" becomes "C:\App".
                                Dim nomArchivo As String = sistema.AppPath(False)
                                Dim ultimoDirectorio As String
                                Try
                                    ultimoDirectorio = nomArchivo.Substring(nomArchivo.Length - 3, 3)
                                    If ultimoDirectorio = "bin" Then
                                        nomArchivo = nomArchivo.Substring(0, nomArchivo.Length - 4)
                                    End If
                                Finally
                                End Try

                                Dim linea As String
                                ' The date and time parts are zero-padded, and File.Create
                                ' replaces an existing file. The branch index j and row index k
                                ' keep rows that fail in the same minute apart. If Reg_Error does
                                ' not exist, File.Create throws to the outer handler and the whole
                                ' export stops.
                                nomArchivo = nomArchivo + "\Reg_Error\ErrorInsercionVendedor_" + Now.ToString("yyyyMMdd_HHmm") + "_" + j.ToString + "_" + k.ToString + ".txt"
                                ' File.Create returns an open stream that stays held until Close
                                ' below.
                                Dim fileError As FileStream = File.Create(nomArchivo)
                                Dim info As Byte()
                                Dim info2 As New UTF8Encoding(True)
                                ' The log records the target company, the code and name that were
                                ' sent, the exception message and the full batch text. This is
                                ' enough to replay the failed insert by hand.
                                linea =
                                "VENDEDOR;" & vbCrLf &
                                "codEmpresaAJ: " & codEmpresaAJ.ToString & ";" & vbCrLf &
                                "Codigo: " & codigoAJ.ToString & ";" & vbCrLf &
                                "Vendedor: " & vendedor.Trim() & ";" & vbCrLf &
                                "Error: " & ex.Message & ";" & vbCrLf &
                                "Sentencia: " & sql2.ToString()
                                info = info2.GetBytes(linea)
                                fileError.Write(info, 0, info.Length)
                                fileError.Close()
                            End Try
                        Next
                    End If
                Next
            Catch ex As Exception
                ' Any failure outside the per-row handler, such as a failed source query or log
                ' file creation, ends the whole export here. Rows already inserted stay in the
                ' target.
                MsgBox(ex.ToString())
                Return False
            Finally
                ' Both connections are closed whether the export finished, failed or returned
                ' early from the Catch.
                ser1.Cerrar(sqlc1)
                ser2.Cerrar(sqlc2)
            End Try
            ' True only means the loop completed. Rows that failed individually are reported only
            ' through their log files.
            Return True
        End If
    End Function

    ''' <summary>
    ''' Mirrors Exportar_Vendedor for price lists: it reads TIPOLISTA for the source company and
    ''' inserts each list into LISTAPRECIO when it is missing.
    ''' </summary>
    Public Function Exportar_ListaPrecio(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable) As Boolean
        If (dtCodigos.Rows.Count = 0) Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        Else
            AbrirConexiones()
            ' i is declared here rather than in the For statement because the error handler also
            ' uses it to name the log file.
            Dim i, codEmpresaAJ As Long
            Dim codSucursal As Long
            Try
                For j As Integer = 0 To dtCodigos.Rows.Count - 1
                    ' Clearing is needed for the same reason as in Exportar_Vendedor, because Fill
                    ' adds to existing rows.
                    dtDatos.Rows.Clear()
                    codEmpresaAJ = dtCodigos.Rows(j).Item("CODEMPRESA")
                    codSucursal = dtCodigos.Rows(j).Item("CODSUCURSAL")
                    sql1 = ""
                    ' The query filters only by codEmpresa, so the same lists are read again for
                    ' each branch row. The existence check in the batch keeps them from being
                    ' inserted twice.
                    sql1 = " select CODLISTA, rtrim(NUMLISTA) as NUMLISTA, CODMONEDA " & vbCrLf &
                            " from TIPOLISTA where CODEMPRESA = " & codEmpresa & vbCrLf
                    cmd1.Connection = sqlc1
                    cmd1.CommandText = sql1
                    cmd1.CommandTimeout = 300000

                    da1 = New SqlClient.SqlDataAdapter(cmd1)
                    da1.Fill(dtDatos)
                    If (dtDatos.Rows.Count > 0) Then
                        Dim nroLista As String = ""
                        Dim codMoneda As String = ""
                        For i = 0 To dtDatos.Rows.Count - 1
                            ' NUMLISTA is right-trimmed in the query. Both values are assigned to
                            ' Strings, so a null in either column throws and is caught by the
                            ' outer handler.
                            nroLista = dtDatos.Rows(i).Item("NUMLISTA")
                            codMoneda = dtDatos.Rows(i).Item("CODMONEDA")
                            Try
                                If codEmpresaAJ = 6 Then
                                    sql2 = ""
                                    ' @pCODIGO arrives as text and is converted by SQL Server when
                                    ' assigned to the int variable, so a list number that is not
                                    ' numeric fails here and is logged. New lists always start
                                    ' with ESTADO 'A'. Example: list '3' for company 6 with no
                                    ' existing LISTAPRECIO row gives max(CODEMPRESA) null, then 0,
                                    ' so the list is inserted.
                                    sql2 = " declare @CODEMPRESA as smallint, @CODIGO as int " & vbCrLf &
                                    " declare @CODEXISTE as numeric(18,0), @CODMONEDA as smallint " & vbCrLf &
                                    " set @CODEMPRESA = " & codEmpresaAJ & " " & vbCrLf &
                                    " set @CODIGO = @pCODIGO " & vbCrLf &
                                    " set @CODMONEDA = @pCODMONEDA " & vbCrLf &
                                    " select @CODEXISTE = isnull((select max(CODEMPRESA) from LISTAPRECIO " & vbCrLf &
                                    " where CODEMPRESA = @CODEMPRESA and NROLISTAPRECIO = @CODIGO), 0) " & vbCrLf &
                                    " if @CODEXISTE = 0 " & vbCrLf &
                                    vbTab & "begin " & vbCrLf &
                                    vbTab & vbTab & "insert into LISTAPRECIO (CODEMPRESA, NROLISTAPRECIO, CODMONEDA, ESTADO) " & vbCrLf &
                                    " " & vbTab & vbTab & "values(@CODEMPRESA, @CODIGO, @CODMONEDA, 'A') " & vbCrLf &
                                    "   end " & vbCrLf
                                    cmd2.Connection = sqlc2
                                    cmd2.CommandText = sql2
                                    cmd2.CommandTimeout = 300000
                                    ' Parameters are cleared before and after execution because
                                    ' cmd2 is shared with every other row and with
                                    ' Exportar_Vendedor.
                                    cmd2.Parameters.Clear()
                                    cmd2.Parameters.AddWithValue("@pCODIGO", nroLista)
                                    cmd2.Parameters.AddWithValue("@pCODMONEDA", codMoneda)
                                    cmd2.ExecuteNonQuery()
                                    cmd2.Parameters.Clear()
                                End If
                                If codEmpresaAJ = 7 Then

                                End If
                            Catch ex As Exception
                                Dim sistema As New Funcion.Sistema
                                ' The "bin" folder is trimmed the same way as in
                                ' Exportar_Vendedor, so both logs land in the same Reg_Error
                                ' folder.
                                Dim nomArchivo As String = sistema.AppPath(False)
                                Dim ultimoDirectorio As String
                                Try
                                    ultimoDirectorio = nomArchivo.Substring(nomArchivo.Length - 3, 3)
                                    If ultimoDirectorio = "bin" Then
                                        nomArchivo = nomArchivo.Substring(0, nomArchivo.Length - 4)
                                    End If
                                Finally
                                End Try

                                Dim linea As String
                                ' Here the row index in the name comes from i, the list loop
                                ' counter.
                                nomArchivo = nomArchivo + "\Reg_Error\ErrorInsercionListaPrecio_" + Now.ToString("yyyyMMdd_HHmm") + "_" + j.ToString + "_" + i.ToString + ".txt"
                                Dim fileError As FileStream = File.Create(nomArchivo)
                                Dim info As Byte()
                                Dim info2 As New UTF8Encoding(True)
                                ' The log lists the list number and currency that were sent, next
                                ' to the error and the statement text.
                                linea =
                                "LISTAPRECIO;" & vbCrLf &
                                "codEmpresaAJ: " & codEmpresaAJ.ToString & ";" & vbCrLf &
                                "Nro Lista: " & nroLista.Trim() & ";" & vbCrLf &
                                "Moneda: " & codMoneda.ToString() & ";" & vbCrLf &
                                "Error: " & ex.Message & ";" & vbCrLf &
                                "Sentencia: " & sql2.ToString()
                                info = info2.GetBytes(linea)
                                fileError.Write(info, 0, info.Length)
                                fileError.Close()
                            End Try
                        Next

                    End If

                Next
            Catch ex As Exception
                ' Any error outside a single list stops the export, and lists inserted before it
                ' remain in the target.
                MsgBox(ex.ToString())
                Return False
            Finally
                ser1.Cerrar(sqlc1)
                ser2.Cerrar(sqlc2)
            End Try
            ' As in Exportar_Vendedor, True can still come with per-row error files.
            Return True
        End If
    End Function


End Class
