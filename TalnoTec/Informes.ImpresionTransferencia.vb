' Builds the data for printing one stock transfer between branches. One query reads the transfer's
' header and product lines. While that reader is open, a second connection looks up card ranges,
' equipment ESNs or SIM numbers for each product. Results go into the class-level DataSet ds: its
' Detalle table gets one row per product line and its Cabecera table gets one header row. The
' method also uses other members shared by the partial class (sql, cmd, dr, row, sqlc, ser,
' direccion, empCodigo, empDescripcion), so concurrent calls would share that state.
Imports System.Data.SqlClient
Imports BD.ABD
Imports Funcion.Funcion
Partial Public Class Informes
#Region "Declaraciones"

#End Region



    ''' <summary>
    ''' TARJETA, ESN and SIMCARD are compared with each line's CODLINEA to choose which extra
    ''' listing a product gets. CARGAEXPRES is a CODPRODUCTO that is left out of the card-range
    ''' listing.
    ''' </summary>
    Public Function ImpTransferencia(ByVal codtransferencia As Long, ByVal TARJETA As Long, ByVal ESN As Long, ByVal SIMCARD As Long, ByVal CARGAEXPRES As Long) As DataSet
        ' Clearing first means rows from an earlier call do not remain in the shared DataSet
        ' before it is loaded again.
        ds.Clear()
        Dim rangos As String
        Dim rgs As SqlDataReader
        Dim cod As String = ""
        Dim numtransferencia As String = ""
        ' A second connection is needed because dr keeps sqlc busy for the whole loop, and a
        ' connection serves one open reader at a time unless multiple active result sets are
        ' enabled.
        Dim sqlc2 As New SqlConnection()
        Dim cmd2 As New SqlCommand()
        Dim nombre As String
        Dim total As String
        Dim suc2 As String
        Dim numtrans As String
        Dim fectrans As String

        Dim RanAux As String = ""
        sql = ""
        ' The ORDER BY on barcode keeps lines of the same product next to each other, which the
        ' change check in the loop relies on. ISNULL turns a missing cost or quantity into 0, so
        ' TOTALCOSTO for a last cost of 12.5 and a quantity of 4 is 50.
        sql = " SELECT T.CODTRANSFERENCIA AS CODTRANSFERENCIA, " _
        & " CONVERT(VARCHAR(10),T.FECHATRANSFERENCIA,103) AS FECHATRANSFERENCIA, " _
        & " RTRIM(T.NUMTRANSFERENCIA) AS NUMTRANSFERENCIA, " _
        & " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSALORIGEN, " _
        & " RTRIM(S.DESSUCURSAL) AS DESSUCURSALORIGEN, " _
        & " RTRIM(SU.NUMSUCURSAL) AS NUMSUCURSALDESTINO, " _
        & " RTRIM(SU.DESSUCURSAL) AS DESSUCURSALDESTINO, " _
        & " RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " _
        & " RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " _
        & " ISNULL(TD.CANTIDADTRANFERENCIA ,0) AS CANTIDADTRANFERENCIA, " _
        & " ISNULL(TD.COSTOPROMEDIO,0) AS COSTOPROMEDIO, " _
        & " ISNULL(TD.COSTOULTIMO,0), " _
        & " P.CODPRODUCTO AS CODPRODUCTO , " _
        & " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " _
        & " RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " _
        & " P.CODLINEA AS CODLINEA, " _
           & " ISNULL(TD.COSTOULTIMO,0) AS COSTOULTIMO," _
           & " (ISNULL(TD.COSTOULTIMO,0) * ISNULL(TD.CANTIDADTRANFERENCIA,0)) AS TOTALCOSTO " _
        & " FROM TRANFERENCIA T INNER JOIN SUCURSAL S ON T.CODSUCURSAL = S.CODSUCURSAL " _
        & " INNER JOIN SUCURSAL SU ON T.SUCURSALDESTINO = SU.CODSUCURSAL " _
        & " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = T.CODCOMPROBANTE " _
        & " INNER JOIN TRANSFERENCIASDETALLE TD ON TD.CODTRANSFERENCIA=T.CODTRANSFERENCIA" _
        & " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO=TD.CODPRODUCTO " _
        & " WHERE T.CODTRANSFERENCIA = @codtransferencia" & _
        " AND T.CODEMPRESA = @codempresa" & _
        "  ORDER BY P.CODIGOBARRA, TD.LINEANUMERO "

        Try
            ' ReadXml loads the file at direccion into ds; the code then uses its Detalle and
            ' Cabecera tables.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            ser.Abrir(sqlc2)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@codtransferencia", codtransferencia)
            cmd.Parameters.AddWithValue("@codempresa", empCodigo)

            cmd2.Connection = sqlc2

            ' Every lookup inside the loop goes through cmd2, because this reader stays open until
            ' the inner Finally.
            dr = cmd.ExecuteReader
            Try
                Do While dr.Read()
                    row = ds.Tables("Detalle").NewRow()
                    ' These header values are overwritten on every row, so the Cabecera row takes
                    ' them from the last line read. All rows come from the same transfer, so the
                    ' values match.
                    fectrans = dr("FECHATRANSFERENCIA")
                    numtrans = dr("NUMTRANSFERENCIA")
                    total = dr("DESCOMPROBANTE")
                    suc2 = dr("DESSUCURSALORIGEN")
                    nombre = dr("DESSUCURSALDESTINO")
                    row("Campo8") = dr("CODIGOBARRA")
                    row("Campo9") = dr("DESPRODUCTO")
                    row("Numero2") = dr("CANTIDADTRANFERENCIA")
                    row("Numero3") = dr("COSTOULTIMO")
                    row("Numero5") = dr("TOTALCOSTO")
                    ' cod and numtransferencia hold the previous row's barcode and transfer
                    ' number. Because they start empty, the first row always qualifies. For
                    ' barcodes A, A, B, the first A and B get a Campo1 listing, while the second
                    ' A's row is added without Campo1 set.
                    If cod <> dr("CODIGOBARRA") Or numtransferencia <> dr("NUMTRANSFERENCIA") Then
                        ' Products in the card line, except the CARGAEXPRES product, get a range
                        ' table. ESN and SIMCARD lines get a list of numbers. Any other line gets
                        ' "0".
                        If dr("CODLINEA") = TARJETA And dr("CODPRODUCTO") <> CARGAEXPRES Then
                            rangos = ""
                            rangos = "SELECT RANGO1 AS RANGO1, RANGO2 AS RANGO2, CANTIDAD FROM TRANSFERENCIASDETALLERANGOS WHERE CODTRANSFERENCIA = @codtransferencia AND CODPRODUCTO = @codproducto "
                            Dim tarj As String = ""
                            Try
                                cmd2.CommandText = rangos
                                cmd2.Parameters.Clear()
                                cmd2.Parameters.AddWithValue("@codtransferencia", dr("CODTRANSFERENCIA"))
                                cmd2.Parameters.AddWithValue("@codproducto", dr("CODPRODUCTO"))
                                rgs = cmd2.ExecuteReader
                                RanAux = ""
                                tarj = "-----------------------------------------------------------------------------------------" & vbCrLf
                                tarj += "                          RANGOS DE TPY`S TRANSFERIDOS.." & vbCrLf
                                tarj += "-----------------------------------------------------------------------------------------" & vbCrLf & vbCrLf
                                tarj += "DESDE          -          HASTA          -          CANTIDAD " & vbCrLf
                                tarj += "-----------------------------------------------------------------------------------------" & vbCrLf & vbCrLf
                                Do While rgs.Read()
                                    ' Each range adds one line to the block. For example, RANGO1
                                    ' 100, RANGO2 199 and CANTIDAD 100.4 give " 100    -    199
                                    ' -          (100.00) ": the quantity is rounded to a whole
                                    ' number and ".00" is appended as text.
                                    RanAux = tarj & " " & CStr(rgs("RANGO1")) & "    -    " & CStr(rgs("RANGO2")) & "        -          (" & CStr(Math.Round(rgs("CANTIDAD"), 0)) & ".00) " & vbCrLf
                                    tarj = RanAux
                                Loop
                                tarj += vbCrLf
                                tarj += "         " & vbCrLf
                                ' If no ranges are found, Campo1 holds only the heading lines.
                                row("Campo1") = tarj
                            Catch ex As Exception
                                ' A failed lookup is shown in a message box and the row is still
                                ' added, with Campo1 not set by this branch.
                                MsgBox(ex.ToString())
                            Finally
                                ' Closing rgs frees sqlc2 for the next product's lookup; a reader
                                ' left open would make the next ExecuteReader on cmd2 fail.
                                If rgs IsNot Nothing Then rgs.Close()
                            End Try
                        ElseIf dr("CODLINEA") = ESN Then
                            rangos = ""
                            rangos = "SELECT E.ESN AS ESN FROM EQUIPOSSTOCK E, TRANSFERENCIASUBDETALLE TS WHERE TS.CODEQUIPO = E.CODEQUIPO AND TS.CODTRANSFERENCIA = @codtransferencia AND TS.CODPRODUCTO = @codproducto "
                            Dim tarj As String = ""
                            Try
                                cmd2.CommandText = rangos
                                cmd2.Parameters.Clear()
                                cmd2.Parameters.AddWithValue("@codtransferencia", dr("CODTRANSFERENCIA"))
                                cmd2.Parameters.AddWithValue("@codproducto", dr("CODPRODUCTO"))
                                rgs = cmd2.ExecuteReader
                                RanAux = ""
                                tarj = "---------------------------------------------------------------------" & vbCrLf
                                tarj += "                 ESN DE LOS EQUIPOS TRANSFERIDOS " & vbCrLf
                                tarj += "--------------------------------------------------------------------" & vbCrLf & vbCrLf
                                Dim ASD As String = ""
                                ' ESNs are joined on one line, each as "*value /// ".
                                Do While rgs.Read()
                                    ASD = "*" & CStr(rgs("ESN"))
                                    tarj = tarj & ASD & " /// "
                                    TAB()
                                Loop
                                tarj += vbCrLf
                                tarj += "         " & vbCrLf
                                row("Campo1") = tarj
                            Catch ex As Exception
                                MsgBox(ex.ToString())
                            Finally
                                If rgs IsNot Nothing Then rgs.Close()
                            End Try
                        ElseIf dr("CODLINEA") = SIMCARD Then
                            rangos = ""
                            rangos = "SELECT S.NUMSINCARD AS NUMSIMCARD FROM SIMCCARDSTOCK S, TRANSFERENCIASUBDETALLE TS " & _
                            " WHERE S.CODSIMCARD = TS.CODSIMCARD AND TS.CODTRANSFERENCIA = @codtransferencia AND TS.CODPRODUCTO = @codproducto "
                            Dim tarj As String = ""
                            Try
                                cmd2.CommandText = rangos
                                cmd2.Parameters.Clear()
                                cmd2.Parameters.AddWithValue("@codtransferencia", dr("CODTRANSFERENCIA"))
                                cmd2.Parameters.AddWithValue("@codproducto", dr("CODPRODUCTO"))
                                rgs = cmd2.ExecuteReader
                                RanAux = ""
                                tarj = "---------------------------------------------------------------------" & vbCrLf
                                tarj += "                 NÚMEROS DE SIMCARD´S " & vbCrLf
                                tarj += "--------------------------------------------------------------------" & vbCrLf & vbCrLf
                                Do While rgs.Read()
                                    ' SIM numbers are wrapped in asterisks on both sides ("*value*
                                    ' /// "), unlike ESNs.
                                    tarj = tarj & "*" & CStr(rgs("NUMSIMCARD")) & "* /// "
                                    TAB()
                                Loop
                                tarj += vbCrLf
                                tarj += "         " & vbCrLf
                                row("Campo1") = tarj
                            Catch ex As Exception
                                MsgBox(ex.ToString())
                            Finally
                                If rgs IsNot Nothing Then rgs.Close()
                            End Try
                        Else
                            row("Campo1") = "0"
                        End If
                        ' The group key is updated only after the listing is built, so later rows
                        ' with the same barcode skip the lookups.
                        cod = dr("CODIGOBARRA")
                        numtransferencia = dr("NUMTRANSFERENCIA")
                    End If
                    ds.Tables("Detalle").Rows.Add(row)
                Loop
                ' The single header row combines the values kept from the last detail row with the
                ' company description.
                row = ds.Tables("Cabecera").NewRow()
                row("Campo1") = empDescripcion
                row("Campo4") = suc2
                row("Campo5") = nombre
                row("Numero7") = numtrans
                row("Campo3") = fectrans
                row("Campo6") = total
                ds.Tables("Cabecera").Rows.Add(row)
            Catch ex As Exception
                ' If the loop fails, a message box shows the error, and the rows already added
                ' stay in ds, which is still returned.
                MsgBox(ex.ToString())
            Finally
                ' This inner Finally closes the main reader and sqlc. The outer Finally closes
                ' both connections again through ser.Cerrar, so sqlc2 is released even when the
                ' loop never ran.
                dr.Close()
                sqlc.Close()
                ser.Cerrar(sqlc)
            End Try

        Finally
            ' The outer Try has no Catch, so errors from ReadXml, opening the connections or the
            ' first ExecuteReader reach the caller after both connections are closed.
            ser.Cerrar(sqlc)
            ser.Cerrar(sqlc2)
        End Try
        ' The caller gets the class's own ds, which the next call clears and fills again.
        Return ds
    End Function


End Class
