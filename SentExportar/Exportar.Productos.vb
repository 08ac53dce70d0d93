' Copies active products of one company and family from the database read through sqlc1 into the
' PRODUCTO table written through sqlc2. The product query fills dtDetalle, and the category list
' from the sqlc2 side fills dtDatos. Category ids in dtDetalle are then remapped by matching
' names, and each product is sent as an UPDATE or an INSERT. The commands, adapters, connections
' and DataTables are fields of the partial class Exportar, so the method clears the tables first.
' It opens connections through AbrirConexiones and closes them in Finally.
Imports System.Data.SqlClient
Partial Public Class Exportar

    ''' <summary>
    ''' Its Descripcion_Tabla2 lookup is used below to check a category id and to decide whether a
    ''' product already exists on the sqlc2 side.
    ''' </summary>
    Private funcion As New Funcion.Funcion

    ''' <summary>
    ''' Returns False when dtCodigos is empty or when something outside the per-product loop throws.
    ''' Otherwise it returns True, even if some product writes failed and were only reported.
    ''' FAMILIA filters the query and is then reused as the family value of each row.
    ''' </summary>
    Public Function Exportar_PRODUCTOS(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable, Optional ByVal FAMILIA As String = "") As Boolean

        ' This check runs before AbrirConexiones and outside the Try, so this exit opens nothing
        ' and skips the Finally cleanup.
        If (dtCodigos.Rows.Count = 0) Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        End If

        AbrirConexiones()

        Try
            ' These tables are shared class fields, so clearing them keeps rows from an earlier
            ' call out of this run.
            dtDatos.Rows.Clear()
            dtDetalle.Rows.Clear()
            dtDescripcion.Rows.Clear()


            ' Only the first row of dtCodigos is read here. A missing column or a DBNull value
            ' throws, and the outer Catch handles it.
            Dim empresa As Long = CLng(dtCodigos.Rows(0)("CODEMPRESA"))
            Dim sucursal As Long = CLng(dtCodigos.Rows(0)("CODSUCURSAL"))

            sql1 = ""

            ' Grouping by product collapses the left-joined PRECIO and PRODUCTOSUCURSAL rows into
            ' one row per product, with MAX choosing one value per column. DESCATEGORIA is
            ' returned so the category can be matched by name below. LINEA is cut to 10
            ' characters. URL_IMAGEN already contains quote characters because the statements
            ' below put it into SQL text rather than a parameter. Products are those of codEmpresa
            ' and FAMILIA.
            sql1 = " select DISTINCT P.CODPRODUCTO AS ID_PRODUCTO, rtrim(max(P.DESPRODUCTO)) AS NOMBRE, ISNULL(rtrim(MAX(P.CODIGOBARRA)),'') AS CODIGO_BARRAS, " & vbCrLf & _
            " MAX(cast(P.ULTIMOCOSTO as float)) as PRECIO_COMPRA,MAX(I.NUMIVA) AS IVA, MAX(C.CODCATEGORIA) AS FK_CATEGORIA,  " & vbCrLf & _
            "'''''' AS URL_IMAGEN,MAX(CONVERT(VARCHAR(10),P.FECGRA,103)) AS FECHA_REGISTRO,0 AS PALLET, 0 AS VOLUMEN, " & vbCrLf & _
            "0 AS CAJAS,  rtrim(MAX(P.PRODUCTOACTIVO))  AS ESTADO, ISNULL(MAX(cast( round(PS.CANTIDAD, 10,0) as int )),0) AS CANTIDAD," & vbCrLf & _
            "ISNULL(MAX(cast(round(P.PORCENCOMI,10,0) as int)),0) AS PORCENTAJE, MAX(R.NUMRUBRO) AS GRUPO, " & _
            " case when MAX(len(L.DESLINEA)) >10 then substring (max(l.deslinea),1,10) else MAX(L.DESLINEA) end AS LINEA, rtrim(MAX(F.CODFAMILIA)) AS FAMILIA," & vbCrLf & _
            "ISNULL(ltrim(MAX(cast(round(PR.PRECIOVENTA, 15,0) as int ))),0) AS PRECIO_VENTA,max(C.DESCATEGORIA) as DESCATEGORIA  " & vbCrLf & _
            "from productos P" & vbCrLf & _
            " inner join CATEGORIAPRODUCTO C on C.CODCATEGORIA = P.CODCATEGORIA" & vbCrLf & _
            " inner join IVA I on I.CODIVA= P.CODIVA" & vbCrLf & _
            " inner join FAMILIA F on F.CODFAMILIA= P.CODFAMILIA" & vbCrLf & _
            " inner join LINEA L on L.CODLINEA=P.CODLINEA" & vbCrLf & _
            " left join PRECIO PR on PR.CODPRODUCTO = P.CODPRODUCTO" & vbCrLf & _
            " inner join RUBRO R on R.CODRUBRO = P.CODRUBRO" & vbCrLf & _
            " left join PRODUCTOSUCURSAL PS on PS.CODPRODUCTO=P.CODPRODUCTO " & vbCrLf & _
            "WHERE P.CODEMPRESA = @CODEMPRESA AND P.CODFAMILIA = @FAMILIA AND PRODUCTOACTIVO = 1 " & vbCrLf & _
            "group by p.CODPRODUCTO" & vbCrLf & _
            "ORDER BY NOMBRE"

            cmd1.Connection = sqlc1
            cmd1.CommandText = sql1
            ' CommandTimeout is given in seconds, so 300000 allows about 83 hours.
            cmd1.CommandTimeout = 300000
            ' cmd1 is a shared field, so its parameters are cleared before this call's values are
            ' added.
            cmd1.Parameters.Clear()
            cmd1.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            cmd1.Parameters.AddWithValue("@FAMILIA", FAMILIA)


            da1 = New SqlDataAdapter(cmd1)
            ' dtDetalle receives one row per matching product, sorted by name, with columns named
            ' by the aliases in sql1.
            da1.Fill(dtDetalle)


            sql3 = ""
            ' Categories are read through sqlc2 so that product categories can be matched to that
            ' side's ids by name.
            sql3 = "select id_categoria, nombre from categoria"

            cmd2.Connection = sqlc2
            cmd2.CommandText = sql3
            cmd2.CommandTimeout = 300000

            da2 = New SqlDataAdapter(cmd2)
            da2.Fill(dtDatos)

            If dtDetalle.Rows.Count > 0 Then

                Dim strIDPRODUCTO, strNOMBRE, strCODIGO_BARRAS, strPRECIO_COMPRA, strIVA As String
                Dim strFK_CATEGORIA, strURL_IMAGEN, strFECHA_REGISTRO, strPALLET, strVOLUMEN, strCANTIDAD, strGRUPO, strLINEA, strPRECIO_VENTA As String
                Dim strCAJAS, strESTADO, strPORCENTAJE As String

                strIDPRODUCTO = ""
                strNOMBRE = ""
                strCODIGO_BARRAS = ""
                strPRECIO_COMPRA = ""
                strIVA = ""
                strFK_CATEGORIA = ""
                strURL_IMAGEN = ""
                strFECHA_REGISTRO = ""
                strPALLET = ""
                strVOLUMEN = ""
                strCAJAS = ""
                strESTADO = ""
                strCANTIDAD = ""
                strPORCENTAJE = ""
                strGRUPO = ""
                strLINEA = ""
                strPRECIO_VENTA = ""
                Dim categoria As String = ""
                Dim nombre_cat As String = ""

                ' Each product's category description is compared with every category name after
                ' trimming and upper-casing, so "  Bebidas" and "BEBIDAS " both become "BEBIDAS"
                ' and match. When several names match, the last one wins. When none match,
                ' FK_CATEGORIA keeps the CODCATEGORIA from the product query.
                For i As Integer = 0 To dtDetalle.Rows.Count - 1

                    For j As Integer = 0 To dtDatos.Rows.Count - 1

                        categoria = dtDetalle.Rows(i)("DESCATEGORIA").Trim().ToUpper()
                        nombre_cat = dtDatos.Rows(j)("NOMBRE").Trim().ToUpper()

                        If categoria = nombre_cat Then

                            dtDetalle.Rows(i)("FK_CATEGORIA") = dtDatos.Rows(j)("ID_CATEGORIA")
                        End If
                    Next

                Next


                ' Each row's values are copied into strings by implicit conversion, so a DBNull in
                ' any column throws inside the per-row Try.
                For i As Integer = 0 To dtDetalle.Rows.Count - 1

                    strIDPRODUCTO = dtDetalle.Rows(i)("ID_PRODUCTO")
                    strNOMBRE = dtDetalle.Rows(i)("NOMBRE")
                    strCODIGO_BARRAS = dtDetalle.Rows(i)("CODIGO_BARRAS")

                    ' A barcode made only of spaces is stored as an empty string.
                    If strCODIGO_BARRAS.Trim.Length = 0 Then
                        strCODIGO_BARRAS = ""
                    End If

                    strPRECIO_COMPRA = dtDetalle.Rows(i)("PRECIO_COMPRA")
                    strIVA = dtDetalle.Rows(i)("IVA")
                    strFK_CATEGORIA = dtDetalle.Rows(i)("FK_CATEGORIA")
                    strURL_IMAGEN = dtDetalle.Rows(i)("URL_IMAGEN")
                    strFECHA_REGISTRO = dtDetalle.Rows(i)("FECHA_REGISTRO")
                    strPALLET = dtDetalle.Rows(i)("PALLET")
                    strVOLUMEN = dtDetalle.Rows(i)("VOLUMEN")
                    strCAJAS = dtDetalle.Rows(i)("CAJAS")
                    strESTADO = dtDetalle.Rows(i)("ESTADO")
                    strCANTIDAD = dtDetalle.Rows(i)("CANTIDAD")
                    strPORCENTAJE = dtDetalle.Rows(i)("PORCENTAJE")
                    strGRUPO = dtDetalle.Rows(i)("GRUPO")
                    strLINEA = dtDetalle.Rows(i)("LINEA")
                    ' The query has already run, so from here FAMILIA holds the current row's
                    ' trimmed family code.
                    FAMILIA = dtDetalle.Rows(i)("FAMILIA")
                    strPRECIO_VENTA = dtDetalle.Rows(i)("PRECIO_VENTA")

                    ' Converts dot-thousands, comma-decimal text to dot-decimal form. For example,
                    ' "1.234,50" becomes "1234,50" and then "1234.50".
                    strPRECIO_VENTA = strPRECIO_VENTA.Replace(".", "").Replace(",", ".")


                    ' Or does not short-circuit, so the lookup also runs for an empty id. A lookup
                    ' result that Val reads as 0 sets the category to the fixed id 186. Only the
                    ' INSERT sends this value, because the UPDATE does not set fk_categoria.
                    If strFK_CATEGORIA = "" Or Val(funcion.Descripcion_Tabla2("ID_CATEGORIA", "CATEGORIA", "ID_CATEGORIA", strFK_CATEGORIA, "1")) = 0 Then
                        strFK_CATEGORIA = "186"
                    End If

                    ' A failure on one product is shown in a message box and the loop moves on, so
                    ' the method still returns True.
                    Try

                        ' A nonzero lookup result means the product id already exists, so the row
                        ' is updated. Otherwise it is inserted with the same id.
                        If funcion.Descripcion_Tabla2("ID_PRODUCTO", "PRODUCTO", "ID_PRODUCTO", strIDPRODUCTO, codEmpresa) <> 0 Then

                            sql2 = ""
                            ' In sql1, six quotes make a SQL literal holding two quote characters.
                            ' strURL_IMAGEN therefore forms the empty literal '' when spliced in
                            ' here. fecha_registro and fk_categoria are left untouched by this
                            ' statement.
                            sql2 = "UPDATE PRODUCTO SET NOMBRE = @NOMBRE, CODIGO_BARRAS = @CODIGO_BARRAS, " & _
                                " PRECIO_COMPRA = @PRECIO_COMPRA, IVA = @IVA, URL_IMAGEN = " & _
                                strURL_IMAGEN & ", " & _
                                " PALLET = @PALLET , VOLUMEN = @VOLUMEN, CAJAS = @CAJAS, " & _
                                "ESTADO = @ESTADO, CANTIDAD = @CANTIDAD, PORCENTAJE=@PORCENTAJE, " & _
                                "GRUPO =@GRUPO, LINEA= @LINEA, FAMILIA= @FAMILIA, " & _
                                "PRECIO_VENTA = @PRECIO_VENTA WHERE ID_PRODUCTO = @ID_PRODUCTO"

                            cmd2.Parameters.Clear()
                            cmd2.Parameters.AddWithValue("@NOMBRE", strNOMBRE)
                            cmd2.Parameters.AddWithValue("@CODIGO_BARRAS", strCODIGO_BARRAS)
                            ' Unlike the INSERT branch, this branch trims the purchase price,
                            ' group, line and sale price.
                            cmd2.Parameters.AddWithValue("@PRECIO_COMPRA", strPRECIO_COMPRA.Trim)
                            cmd2.Parameters.AddWithValue("@IVA", strIVA)
                            cmd2.Parameters.AddWithValue("@PALLET", strPALLET)
                            cmd2.Parameters.AddWithValue("@VOLUMEN", strVOLUMEN)
                            cmd2.Parameters.AddWithValue("@CAJAS", strCAJAS)
                            cmd2.Parameters.AddWithValue("@ESTADO", strESTADO)
                            cmd2.Parameters.AddWithValue("@CANTIDAD", strCANTIDAD)
                            cmd2.Parameters.AddWithValue("@PORCENTAJE", strPORCENTAJE)
                            cmd2.Parameters.AddWithValue("@GRUPO", strGRUPO.Trim)
                            cmd2.Parameters.AddWithValue("@LINEA", strLINEA.Trim)
                            cmd2.Parameters.AddWithValue("@FAMILIA", FAMILIA)
                            cmd2.Parameters.AddWithValue("@PRECIO_VENTA", strPRECIO_VENTA.Trim)
                            cmd2.Parameters.AddWithValue("@ID_PRODUCTO", strIDPRODUCTO)
                        Else

                            sql2 = ""
                            ' The column list and the VALUES list follow the same order, with the
                            ' URL text placed between @FK_CATEGORIA and @FECHA_REGISTRO.
                            sql2 = "INSERT INTO PRODUCTO(id_producto, NOMBRE, codigo_barras, precio_compra, iva, fk_categoria," & _
                            "url_imagen, fecha_registro, pallet, volumen,cajas,estado,cantidad,porcentaje,grupo,linea, familia, precio_venta) " & _
                            "VALUES( @ID_PRODUCTO, " & _
                            "@NOMBRE, " & _
                            "@CODIGO_BARRAS, " & _
                            "@PRECIO_COMPRA, " & _
                            "@IVA, " & _
                            "@FK_CATEGORIA, " & _
                            strURL_IMAGEN & ", " & _
                            "@FECHA_REGISTRO, " & _
                            "@PALLET, " & _
                            "@VOLUMEN, " & _
                            "@CAJAS," & _
                            "@ESTADO, " & _
                            "@CANTIDAD,  " & _
                            "@PORCENTAJE, " & _
                            "@GRUPO, " & _
                            "@LINEA, " & _
                            "@FAMILIA," & _
                            "@PRECIO_VENTA) "

                            cmd2.Parameters.Clear()
                            cmd2.Parameters.AddWithValue("@ID_PRODUCTO", strIDPRODUCTO)
                            cmd2.Parameters.AddWithValue("@NOMBRE", strNOMBRE)
                            cmd2.Parameters.AddWithValue("@CODIGO_BARRAS", strCODIGO_BARRAS)
                            cmd2.Parameters.AddWithValue("@PRECIO_COMPRA", strPRECIO_COMPRA)
                            cmd2.Parameters.AddWithValue("@IVA", strIVA)
                            cmd2.Parameters.AddWithValue("@FK_CATEGORIA", strFK_CATEGORIA)
                            ' This is the dd/mm/yyyy text produced by CONVERT style 103 in sql1.
                            cmd2.Parameters.AddWithValue("@FECHA_REGISTRO", strFECHA_REGISTRO)
                            cmd2.Parameters.AddWithValue("@PALLET", strPALLET)
                            cmd2.Parameters.AddWithValue("@VOLUMEN", strVOLUMEN)
                            cmd2.Parameters.AddWithValue("@CAJAS", strCAJAS)
                            cmd2.Parameters.AddWithValue("@ESTADO", strESTADO)
                            cmd2.Parameters.AddWithValue("@CANTIDAD", strCANTIDAD)
                            cmd2.Parameters.AddWithValue("@PORCENTAJE", strPORCENTAJE)
                            cmd2.Parameters.AddWithValue("@GRUPO", strGRUPO)
                            cmd2.Parameters.AddWithValue("@LINEA", strLINEA)
                            cmd2.Parameters.AddWithValue("@FAMILIA", FAMILIA)
                            cmd2.Parameters.AddWithValue("@PRECIO_VENTA", strPRECIO_VENTA)

                        End If

                        ' These settings are assigned after either branch because both the UPDATE
                        ' and the INSERT use them, and cmd2 last ran the category query.
                        cmd2.Connection = sqlc2
                        cmd2.CommandText = sql2
                        cmd2.CommandTimeout = 300000

                        cmd2.ExecuteNonQuery()


                    Catch ex As Exception
                        MsgBox(ex.ToString)
                    End Try
                Next

            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        Finally
            ' This runs after success and after the outer Catch returns False. It empties the
            ' shared tables and closes both connections through ser1 and ser2.
            dtDetalle.Clear()
            dtDatos.Clear()
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)
        End Try

        ' This line is also reached when the query found no products, in which case nothing is
        ' written.
        Return True

    End Function

End Class
