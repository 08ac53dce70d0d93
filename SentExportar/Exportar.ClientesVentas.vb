' Copies one company's customers and sales from CLIENTES, VENTAS and VENTASDETALLE, read on sqlc1,
' into CLIENTE, FACTURA and FACTURA_DETALLE, written on sqlc2. Each export method follows the same
' path: check that dtCodigos has a row, open the connections, load the source rows into the
' class-wide DataTables, adjust them in memory, then write one row at a time after an existence
' check. For customers and invoices, the seller code is checked against the worker list read on
' sqlc3 and becomes worker 1 when the seller's name is not found. The methods share the class
' fields dtDatos, dtDetalle, dtDescripcion, cmd1 to cmd3, da1, da3 and sql1 to sql4, so two of
' them must not run at once on one instance. Each returns False on an empty code table or on an
' error outside its per-row loop, and True otherwise.
Imports System.Data.SqlClient

Partial Public Class Exportar

    ''' <summary>
    ''' Writes into CLIENTE every customer of codEmpresa who bought a family-2 product from the
    ''' start of 2020 through yesterday. A customer whose id is found is updated; any other customer
    ''' is inserted.
    ''' </summary>
    Public Function Exportar_CLIENTES(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable, Optional ByVal FAMILIA As String = "") As Boolean
        ' The guard returns before any connection is opened, so the Finally block below never runs
        ' for this case.
        If (dtCodigos.Rows.Count() = 0) Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        End If

        ' Connections are opened before the Try. From here on, the Finally block closes sqlc1,
        ' sqlc2 and sqlc3 on every exit path, including the early Return False in the Catch.
        AbrirConexiones()
        ser3.Abrir(sqlc3)

        Try

            Dim Id_Sucursal As Long
            Dim Id_Empresa As Long
            Dim IdCliente As String
            Dim nombre As String
            Dim ruc As String
            Dim direccion As String
            Dim telefono As String
            Dim latitud As String
            Dim longitud As String
            Dim Fk_trabajador_venta As String
            Dim Fk_tipo_precio As String
            Dim Observaciones As String
            Dim url_imagen As String
            Dim Estado As String
            Dim Region As String
            Dim Provincia As String
            Dim Barrio As String
            Dim Email As String
            Dim Genero As String
            Dim Propietario As String
            Dim Fecha_nacimiento As String
            Dim Flag_credito As String
            Dim Estado_ As String
            Dim nombre_vendedor As String
            Dim Estado_vent As String
            Dim Trabajador_vent As String

            dtDatos.Rows.Clear()
            dtDetalle.Rows.Clear()
            dtDescripcion.Rows.Clear()
            ' Both codes come from the first row only. A missing column or a value that is not a
            ' number raises here and ends the method through the outer Catch with False.
            Id_Empresa = dtCodigos.Rows(0).Item("CODEMPRESA")
            Id_Sucursal = dtCodigos.Rows(0).Item("CODSUCURSAL")
            sql1 = ""
            ' GROUP BY CODCLIENTE gives one row per customer, so each column takes MAX over all of
            ' that customer's sale lines. The inner joins keep only customers with at least one
            ' family-2 line in the date range. A blank RUC falls back to NUMCEDULA. TELEFONO is
            ' cut to 15 characters and OBSERVACIONES to 150. NULLs become '', except ESTADO, which
            ' becomes '0'. DESESTADO is MAX of text, so one sale with VT.ESTADO=1 makes it
            ' 'INACTIVO', because 'INACTIVO' sorts after 'ACTIVO'. The upper date bound is
            ' yesterday, written as text in the local short date format.
            sql1 = " select distinct  " & _
                " LTRIM(C.CODCLIENTE) AS ID_CLIENTE, " & _
                "ISNULL(LTRIM(MAX(C.NOMBRE)),'') AS NOMBRE," & _
                " ISNULL(case  when RTRIM(LTRIM(MAX(C.RUC)))= '' then ltrim(MAX(C.NUMCEDULA)) else RTRIM(LTRIM(MAX(C.RUC))) END,'') as RUC, " & _
                "  ISNULL(LTRIM(MAX(C.DIRECCION)),'') AS DIRECCION , " & _
                " " & vbCrLf & _
                               "   ISNULL(case when LTRIM(MAX(len(C.TELEFONO))) >15 then substring (max(C.TELEFONO),1,15) else  LTRIM(MAX(C.TELEFONO)) end,'') AS TELEFONO, " & _
                          "  IsNull(LTRIM(MAX(C.GPS_LATITUD)),'') AS LATITUD, " & _
                          "  IsNull(LTRIM(MAX(C.GPS_LONGITUD)),'') AS LONGITUD, " & _
                          "  LTRIM(MAX(VT.CODVENDEDOR)) AS FK_TRABAJADOR,  " & _
                          " " & vbCrLf & _
                          " LTRIM(MAX(T.CODLISTA)) AS FK_TIPOPRECIO, " & _
                          " ISNULL(case when LTRIM(MAX(len(C.observacion))) >150 then substring (max(C.OBSERVACION),1,150) else  LTRIM(MAX(C.OBSERVACION)) end,'') AS OBSERVACIONES, '' AS URL_IMAGEN,  " & _
                          " " & vbCrLf & _
                          " ISNULL(LTRIM(MAX(C.ESTADOCLIENTE)),'0') AS ESTADO, " & _
                          " ISNULL(LTRIM(MAX(CI.DESCIUDAD)),'') AS REGION," & _
                          " ISNULL( LTRIM(MAX(Z.DESZONA)),'') AS PROVINCIA, " & _
                          " ISNULL(LTRIM(MAX(C.BARRIO)),'') AS BARRIO, " & _
                          " ISNULL(LTRIM(MAX(C.EMAIL)),'') AS EMAIL," & _
                          " " & vbCrLf & _
                          " '' AS GENERO, " & _
                          " '' AS PROPIETARIO," & _
                          " IsNull(MAX(CONVERT(VARCHAR(10),C.FECHANACIMIENTO,103)),'') AS FNACIMIENTO," & _
                          " '' AS FLAG_CREDITO," & _
                          " max(case when VT.ESTADO=1 THEN 'INACTIVO' else 'ACTIVO' END) AS DESESTADO, ISNULL(LTRIM(RTRIM(MAX(C.APELLIDO))),'') AS APELLIDO," & _
                          " MAX(DESVENDEDOR) AS DESVENDEDOR " & vbCrLf & _
                          " from clientes C " & vbCrLf & _
                          " left join TIPOLISTA T ON T.CODLISTA= C.CODLISTA " & vbCrLf & _
                          " left join CIUDAD CI on CI.CODCIUDAD = C.CODCIUDAD  " & vbCrLf & _
                          " left join ZONA Z on  Z.CODZONA = C.CODZONA " & vbCrLf & _
                          " inner join VENTAS VT on VT.CODCLIENTE= C.CODCLIENTE " & vbCrLf & _
                          " inner join VENTASDETALLE VD on VD.CODVENTA = VT.CODVENTA " & vbCrLf & _
                          " inner join VENDEDOR VR on VR.CODVENDEDOR = VT.CODVENDEDOR " & vbCrLf & _
                          " inner join PRODUCTOS P on P.CODPRODUCTO= VD.CODPRODUCTO " & vbCrLf & _
                          "WHERE C.CODEMPRESA = @CODEMPRESA AND P.CODFAMILIA=2 /*and t.codlista= 3*/" & _
                          " AND VT.FECHAVENTA>= '01/01/2020' " & _
                          " AND VT.FECHAVENTA<=  '" & Now.AddDays(-1).ToShortDateString & "' " & vbCrLf & _
                          "group by C.CODCLIENTE " & vbCrLf & _
                          "ORDER BY NOMBRE"

            cmd1.Connection = sqlc1
            cmd1.CommandText = sql1
            ' SqlCommand.CommandTimeout is in seconds. The same value is used for every command in
            ' this file.
            cmd1.CommandTimeout = 300000
            cmd1.Parameters.Clear()
            cmd1.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)

            ' New tables are created so that Fill builds columns from this query alone. Clearing
            ' rows above leaves the columns of a previous call's schema in place.
            dtDetalle = New DataTable
            dtDatos = New DataTable
            dtDescripcion = New DataTable

            da1 = New SqlClient.SqlDataAdapter(cmd1)

            da1.Fill(dtDetalle)

            sql3 = ""
            ' The state names read here from the destination connection turn DESESTADO text into
            ' an id_estado in the loop below.
            sql3 = "select id_estado, nombre from estado"
            cmd2.Connection = sqlc2
            cmd2.CommandText = sql3
            cmd2.CommandTimeout = 300000

            da2 = New SqlClient.SqlDataAdapter(cmd2)
            da2.Fill(dtDatos)


            sql4 = ""
            ' The workers read on sqlc3 are matched by name against each customer's DESVENDEDOR.
            sql4 = "select id_trabajador, nombre from trabajador"
            cmd3.Connection = sqlc3
            cmd3.CommandText = sql4
            cmd3.CommandTimeout = 300000

            da3 = New SqlClient.SqlDataAdapter(cmd3)
            da3.Fill(dtDescripcion)

            IdCliente = ""
            nombre = ""
            ruc = ""
            direccion = ""
            telefono = ""
            latitud = ""
            longitud = ""
            Fk_trabajador_venta = ""
            Fk_tipo_precio = ""
            Observaciones = ""
            url_imagen = ""
            Estado = ""
            Region = ""
            Provincia = ""
            Barrio = ""
            Email = ""
            Genero = ""
            Propietario = ""
            Fecha_nacimiento = ""
            Flag_credito = ""
            Estado_ = ""
            Estado_vent = ""
            Trabajador_vent = ""
            nombre_vendedor = ""

            ' For each customer, DESESTADO is compared with every state name, both trimmed and
            ' upper-cased. Each match overwrites ESTADO, which came from ESTADOCLIENTE, with
            ' id_estado, so with duplicate names the last match wins. With no match, ESTADO keeps
            ' its source value or '0'. For example, DESESTADO 'ACTIVO' and a state row (5, '
            ' Activo') give ESTADO 5.
            For r As Integer = 0 To dtDetalle.Rows.Count - 1
                For i As Integer = 0 To dtDatos.Rows.Count - 1
                    ' Trim and ToUpper are called late-bound on the cell object. A NULL NOMBRE or
                    ' DESESTADO raises here and ends the export with False.
                    Estado_vent = dtDatos.Rows(i).Item("NOMBRE").Trim.ToUpper
                    Estado_ = dtDetalle.Rows(r).Item("DESESTADO").Trim.ToUpper
                    If Estado_ = Estado_vent Then
                        dtDetalle.Rows(r).Item("ESTADO") = dtDatos.Rows(i).Item("ID_ESTADO")
                    End If
                Next
            Next

            ' A customer whose seller's name matches no worker gets worker 1; one that matches
            ' keeps its seller. An empty worker table changes nothing.
            For R As Integer = 0 To dtDetalle.Rows.Count - 1
                For i As Integer = 0 To dtDescripcion.Rows.Count - 1
                    nombre_vendedor = dtDescripcion.Rows(i).Item("NOMBRE").Trim.ToUpper
                    Trabajador_vent = dtDetalle.Rows(R).Item("DESVENDEDOR").Trim.ToUpper
                    ' Exit For runs before the last-index check. With workers A, B, C and seller
                    ' 'C', the loop exits at i=2 and the seller is kept. With seller 'D', i
                    ' reaches 2 = Count-1 without a match, and FK_TRABAJADOR becomes 1.
                    If Trabajador_vent = nombre_vendedor Then Exit For
                    If i = dtDescripcion.Rows.Count - 1 Then
                        dtDetalle.Rows(R).Item("FK_TRABAJADOR") = 1
                    End If

                Next
            Next

            ' Every field is held as a String. Assigning the number 0 below stores the text "0".
            For I As Integer = 0 To dtDetalle.Rows.Count - 1
                IdCliente = dtDetalle.Rows(I).Item("ID_CLIENTE")
                nombre = dtDetalle.Rows(I).Item("NOMBRE")
                ' A customer with a blank name is sent under its APELLIDO value.
                If nombre.Trim.Length = 0 Then nombre = dtDetalle.Rows(I).Item("APELLIDO")
                ruc = dtDetalle.Rows(I).Item("RUC")
                If ruc.Trim.Length = 0 Then ruc = ""
                direccion = dtDetalle.Rows(I).Item("DIRECCION")
                telefono = dtDetalle.Rows(I).Item("TELEFONO")
                ' Spaces and hyphens are removed, and anything that is then not numeric becomes
                ' "0". For example, "0981-123 456" becomes "0981123456", kept as text with its
                ' leading zero, while "s/n" becomes "0".
                telefono = telefono.Replace(" ", "").Replace("-", "")
                If Not IsNumeric(telefono) Then telefono = 0
                If telefono.Trim.Length = 0 Then telefono = 0
                ' The query turns NULL into '', and '' = Nothing is True for a string in VB, so an
                ' empty coordinate becomes "0". Otherwise dots are removed and a decimal comma
                ' becomes a dot, e.g. "-25,2637" becomes "-25.2637". All statements after Else
                ' belong to the Else branch of this single-line If.
                If dtDetalle.Rows(I).Item("LATITUD") = Nothing Then latitud = 0 Else : latitud = dtDetalle.Rows(I).Item("LATITUD") : latitud = latitud.Replace(".", "").Replace(",", ".")
                If dtDetalle.Rows(I).Item("LONGITUD") = Nothing Then longitud = 0 Else : longitud = dtDetalle.Rows(I).Item("LONGITUD") : longitud = longitud.Replace(".", "").Replace(",", ".")
                Fk_trabajador_venta = dtDetalle.Rows(I).Item("FK_TRABAJADOR")
                ' Every inserted customer gets price type 1.
                Fk_tipo_precio = 1
                Observaciones = dtDetalle.Rows(I).Item("OBSERVACIONES")
                url_imagen = dtDetalle.Rows(I).Item("URL_IMAGEN")
                If url_imagen.Trim.Length = 0 Then url_imagen = ""
                Estado = dtDetalle.Rows(I).Item("ESTADO")
                Region = dtDetalle.Rows(I).Item("REGION")
                Provincia = dtDetalle.Rows(I).Item("PROVINCIA")
                Barrio = dtDetalle.Rows(I).Item("BARRIO")
                Email = dtDetalle.Rows(I).Item("EMAIL")
                Genero = dtDetalle.Rows(I).Item("GENERO")
                If Genero.Trim.Length = 0 Then Genero = ""
                Propietario = dtDetalle.Rows(I).Item("PROPIETARIO")
                If Propietario.Trim.Length = 0 Then Propietario = ""
                ' FNACIMIENTO is already dd/mm/yyyy text from CONVERT style 103. An empty value is
                ' sent as "0".
                Fecha_nacimiento = dtDetalle.Rows(I).Item("FNACIMIENTO")
                If Fecha_nacimiento.Trim.Length = 0 Then Fecha_nacimiento = 0
                Flag_credito = dtDetalle.Rows(I).Item("FLAG_CREDITO")
                If Flag_credito.Trim.Length = 0 Then Flag_credito = ""

                ' Each customer is written inside its own Try. An error for one customer is
                ' dropped without a message, and the loop goes on, so the method can still return
                ' True.
                Try
                    ' The customer counts as existing when the value Descripcion_Tabla2 returns
                    ' for this id equals IdCliente. Any other result leads to the INSERT branch.
                    If IdCliente = funcion.Descripcion_Tabla2("ID_CLIENTE", "CLIENTE", "ID_CLIENTE", IdCliente, codEmpresa) Then
                        sql2 = ""
                        ' Only this customer's row is updated. Name, coordinates, seller, price
                        ' list, e-mail and birth date are written only on insert.
                        sql2 = "UPDATE CLIENTE SET RUC = @ruc, DIRECCION = @direccion,  TELEFONO = @telefono, ESTADO = @estado, REGION = @region,  PROVINCIA = @provincia , BARRIO = @barrio WHERE ID_CLIENTE = @id_cliente"
                        ' cmd2 is the shared field that held the state query, and it is reused for
                        ' each customer, so its parameters are cleared before this row's values
                        ' are added.
                        cmd2.Parameters.Clear()
                        cmd2.Parameters.AddWithValue("@ruc", ruc)
                        cmd2.Parameters.AddWithValue("@direccion", direccion)
                        cmd2.Parameters.AddWithValue("@telefono", telefono)
                        cmd2.Parameters.AddWithValue("@estado", Estado)
                        cmd2.Parameters.AddWithValue("@region", Region)
                        cmd2.Parameters.AddWithValue("@provincia", Provincia)
                        cmd2.Parameters.AddWithValue("@barrio", Barrio)
                        cmd2.Parameters.AddWithValue("@id_cliente", IdCliente)
                    Else
                        sql2 = ""
                        ' The INSERT has no column list, so the 20 values fill CLIENTE's columns
                        ' in table order. The parameter order here must follow that order.
                        sql2 = "INSERT INTO CLIENTE VALUES(@id_cliente, @nombre, @ruc, @direccion, @telefono, @latitud, @longitud, @fk_trabajador, @fk_tipo_precio, @observaciones, @url_imagen, @estado, @region, @provincia, @barrio, @email, @genero, @propietario, @fecha_nacimiento, @flag_credito) "
                        cmd2.Parameters.Clear()
                        cmd2.Parameters.AddWithValue("@id_cliente", IdCliente)
                        cmd2.Parameters.AddWithValue("@nombre", nombre)
                        cmd2.Parameters.AddWithValue("@ruc", ruc)
                        cmd2.Parameters.AddWithValue("@direccion", direccion)
                        cmd2.Parameters.AddWithValue("@telefono", telefono)
                        cmd2.Parameters.AddWithValue("@latitud", latitud)
                        cmd2.Parameters.AddWithValue("@longitud", longitud)
                        cmd2.Parameters.AddWithValue("@fk_trabajador", Fk_trabajador_venta)
                        cmd2.Parameters.AddWithValue("@fk_tipo_precio", Fk_tipo_precio)
                        cmd2.Parameters.AddWithValue("@observaciones", Observaciones)
                        cmd2.Parameters.AddWithValue("@url_imagen", url_imagen)
                        cmd2.Parameters.AddWithValue("@estado", Estado)
                        cmd2.Parameters.AddWithValue("@region", Region)
                        cmd2.Parameters.AddWithValue("@provincia", Provincia)
                        cmd2.Parameters.AddWithValue("@barrio", Barrio)
                        cmd2.Parameters.AddWithValue("@email", Email)
                        cmd2.Parameters.AddWithValue("@genero", Genero)
                        cmd2.Parameters.AddWithValue("@propietario", Propietario)
                        cmd2.Parameters.AddWithValue("@fecha_nacimiento", Fecha_nacimiento)
                        cmd2.Parameters.AddWithValue("@flag_credito", Flag_credito)
                    End If
                    ' Connection and text are set after the parameters but before ExecuteNonQuery,
                    ' which runs the UPDATE or INSERT chosen above.
                    cmd2.Connection = sqlc2
                    cmd2.CommandText = sql2
                    cmd2.CommandTimeout = 300000

                    cmd2.ExecuteNonQuery()

                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
            ' An error outside the per-customer Try returns False without a message. The Finally
            ' block still closes all three connections.
            Return False
        Finally
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)
            ser3.Cerrar(sqlc3)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Inserts into FACTURA yesterday's invoices of codEmpresa and FAMILIA whose number is not
    ''' there yet. Existing invoices are never updated.
    ''' </summary>
    Public Function Exportar_VENTAS(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable, Optional ByVal FAMILIA As String = "") As Boolean
        ' Same guard as for customers: with no code row, nothing is opened and False is returned.
        If (dtCodigos.Rows.Count() = 0) Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        End If

        ' sqlc3 is opened for the worker list. The Finally block closes it together with the other
        ' two connections.
        AbrirConexiones()
        ser3.Abrir(sqlc3)

        Try

            Dim Id_Sucursal As Long
            Dim Id_Empresa As Long
            Dim IdFactura_ As String
            Dim NroFactura_ As String
            Dim FkTrabajador_ As String
            Dim FkCliente_ As String
            Dim PorDescuento_ As String
            Dim Subtotal_ As String
            Dim Descuento_ As String
            Dim Iva_ As String
            Dim Total_ As String
            Dim Fecha_ As String
            Dim FechaCredito_ As String
            Dim MontoPendiente_ As String
            Dim Estado_ As String
            Dim FkMedioPago_ As String
            Dim FkTipoPago_ As String
            Dim Latitud_ As String
            Dim Longitud_ As String
            Dim PuntoVenta_ As String
            Dim Anulado_ As String
            Dim nombre_vendedor As String
            Dim TrabajadorV_ As String

            Me.dtDatos.Rows.Clear()
            Me.dtDetalle.Rows.Clear()
            Me.dtDescripcion.Rows.Clear()
            ' As in the customer export, the first row must hold numeric CODEMPRESA and
            ' CODSUCURSAL, or the method returns False.
            Id_Empresa = dtCodigos.Rows(0).Item("CODEMPRESA")
            Id_Sucursal = dtCodigos.Rows(0).Item("CODSUCURSAL")
            sql1 = ""
            ' GROUP BY NUMVENTA gives one row per sale number. ID_FACTURA is the largest CODVENTA
            ' that shares that number. SUBTOTAL and TOTAL use the same sum, e.g. gravada 100000 +
            ' exenta 0 + IVA 10000 - discount 5000 = 105000. DESCUENTO is the largest line
            ' discount. ESTADO is 1 when MAX(VT.ESTADO) is 0 and 4 otherwise. FLAG_ANULADA keeps
            ' the raw MAX(VT.ESTADO). MONTO_PENDIENTE is fixed at 0 and FK_MEDIOPAGO at 2.
            ' NOMBRE_VENTA joins RUC and APELLIDO. Only sales dated exactly yesterday, written as
            ' local short-date text, are read.
            sql1 = "select  distinct MAX(VT.CODVENTA) AS ID_FACTURA, " & _
           "VT.NUMVENTA AS NRO_VENTA," & _
           " MAX(V.CODVENDEDOR) AS FK_TRABAJADOR," & _
           " MAX(C.CODCLIENTE) AS FK_CLIENTE," & _
           " max(rtrim(ltrim(vt.MODALIDADPAGO))) as FK_TIPOPAGO ," & _
           "case when MAX(VT.MODALIDADPAGO)=1 then 'CREDITO' else 'CONTADO' END AS DESTIPOPAGO," & _
           " MAX(RTRIM(CAST(VT.PORCENTAJEDESCUENTO as float))) AS PORCENTAJE_DESCUENTO," & _
           " MAX(cast((VT.TOTALGRAVADA + VT.TOTALEXENTA + VT.TOTALIVA - VT.TOTALDESCUENTO)  as float)) AS SUBTOTAL,MAX(cast(VD.[DESC] AS FLOAT)) AS DESCUENTO, MAX(cast(VT.TOTALIVA as float))  AS IVA," & _
           " MAX(cast((VT.TOTALGRAVADA + VT.TOTALEXENTA + VT.TOTALIVA - VT.TOTALDESCUENTO ) as float)) AS TOTAL,  MAX(VT.FECHAVENTA) AS FECHA,  MAX(CONVERT(VARCHAR(10),VT.FECHAVENTA,103)) AS FECHA_CREDITO, " & _
                         " 0 AS MONTO_PENDIENTE, case when MAX(VT.ESTADO)=0 then 1 else 4 END AS ESTADO, " & _
                         "2 AS FK_MEDIOPAGO," & _
                         " IsNull(LTRIM(MAX(C.GPS_LATITUD)),'') AS LATITUD, " & _
           " IsNull(LTRIM(MAX(C.GPS_LONGITUD)),'') AS LONGITUD," & _
           " MAX(RTRIM(LTRIM(C.RUC + C.APELLIDO))) AS NOMBRE_VENTA," & _
           " MAX(VT.ESTADO) AS FLAG_ANULADA, " & _
           " MAX(DESVENDEDOR) AS DESVENDEDOR  " & _
           " from ventas VT inner join VENTASDETALLE VD on VD.CODVENTA=VT.CODVENTA" & _
           " inner join PRODUCTOS P on P.CODPRODUCTO=VD.CODPRODUCTO" & _
           " inner join CLIENTES C  on C.CODCLIENTE=VT.CODCLIENTE" & _
           " inner join VENDEDOR V  on V.CODVENDEDOR=VT.CODVENDEDOR" & _
           " WHERE V.CODEMPRESA = @CODEMPRESA and CODFAMILIA = @FAMILIA " & _
           " AND VT.FECHAVENTA='" & Now.AddDays(-1).ToShortDateString & "' " & _
           " group by NUMVENTA "

            cmd1.Connection = sqlc1
            cmd1.CommandText = sql1
            cmd1.CommandTimeout = 300000
            cmd1.Parameters.Clear()
            cmd1.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            cmd1.Parameters.AddWithValue("@FAMILIA", FAMILIA)

            dtDetalle = New DataTable
            dtDatos = New DataTable
            dtDescripcion = New DataTable

            da1 = New SqlClient.SqlDataAdapter(cmd1)
            ' The sales rows go into dtDatos, unlike the customer export, which used dtDetalle.
            ' The matching loop and the writing loop below both read dtDatos.
            da1.Fill(dtDatos)


            sql4 = ""
            sql4 = "select id_trabajador, nombre from trabajador"
            cmd3.Connection = sqlc3
            cmd3.CommandText = sql4
            cmd3.CommandTimeout = 300000

            da3 = New SqlClient.SqlDataAdapter(cmd3)
            da3.Fill(dtDescripcion)

            ' With no sales for yesterday, nothing is written and the method still returns True.
            If dtDatos.Rows.Count > 0 Then
                IdFactura_ = ""
                NroFactura_ = ""
                FkTrabajador_ = ""
                FkCliente_ = ""
                FkTipoPago_ = ""
                PorDescuento_ = ""
                Subtotal_ = ""
                Descuento_ = ""
                Iva_ = ""
                Total_ = ""
                Fecha_ = ""
                FechaCredito_ = ""
                MontoPendiente_ = ""
                Estado_ = ""
                FkMedioPago_ = ""
                Latitud_ = ""
                Longitud_ = ""
                PuntoVenta_ = ""
                Anulado_ = ""
                nombre_vendedor = ""
                TrabajadorV_ = ""

                For r As Integer = 0 To dtDatos.Rows.Count - 1
                    For i As Integer = 0 To dtDescripcion.Rows.Count - 1
                        nombre_vendedor = dtDescripcion.Rows(i).Item("NOMBRE").Trim.ToUpper
                        TrabajadorV_ = dtDatos.Rows(r).Item("DESVENDEDOR").Trim.ToUpper
                        ' As for customers: worker 1 only when no worker has the seller's name.
                        If TrabajadorV_ = nombre_vendedor Then Exit For
                        If i = dtDescripcion.Rows.Count - 1 Then
                            dtDatos.Rows(r).Item("FK_TRABAJADOR") = 1
                        End If
                    Next
                Next
                ' Each invoice row is turned into text values for the INSERT.
                For i As Integer = 0 To dtDatos.Rows.Count - 1
                    IdFactura_ = Me.dtDatos.Rows(i).Item("ID_FACTURA")
                    NroFactura_ = Me.dtDatos.Rows(i).Item("NRO_VENTA").Trim
                    FkTrabajador_ = Me.dtDatos.Rows(i).Item("FK_TRABAJADOR")
                    FkCliente_ = Me.dtDatos.Rows(i).Item("FK_CLIENTE")
                    FkTipoPago_ = Me.dtDatos.Rows(i).Item("FK_TIPOPAGO")
                    PorDescuento_ = Me.dtDatos.Rows(i).Item("PORCENTAJE_DESCUENTO")
                    Subtotal_ = Me.dtDatos.Rows(i).Item("SUBTOTAL")
                    ' The float is turned into text with the current culture. Dots are removed and
                    ' a decimal comma becomes a dot, e.g. "1234,5" becomes "1234.5". IVA and TOTAL
                    ' get the same treatment below.
                    Subtotal_ = Subtotal_.Replace(".", "").Replace(",", ".")
                    Descuento_ = Me.dtDatos.Rows(i).Item("DESCUENTO")
                    Iva_ = Me.dtDatos.Rows(i).Item("IVA")
                    Iva_ = Iva_.Replace(".", "").Replace(",", ".")
                    Total_ = Me.dtDatos.Rows(i).Item("TOTAL")
                    Total_ = Total_.Replace(".", "").Replace(",", ".")
                    ' FECHA holds the sale date as a DateTime turned into text. FECHA_CREDITO is
                    ' already dd/mm/yyyy from CONVERT style 103.
                    Fecha_ = Me.dtDatos.Rows(i).Item("FECHA")
                    FechaCredito_ = Me.dtDatos.Rows(i).Item("FECHA_CREDITO")
                    MontoPendiente_ = Me.dtDatos.Rows(i).Item("MONTO_PENDIENTE")
                    Estado_ = Me.dtDatos.Rows(i).Item("ESTADO")
                    FkMedioPago_ = Me.dtDatos.Rows(i).Item("FK_MEDIOPAGO")
                    ' Coordinates follow the same rule as for customers: empty gives "0", and a
                    ' comma decimal becomes a dot.
                    If Me.dtDatos.Rows(i).Item("LATITUD") = Nothing Then Latitud_ = 0 Else : Latitud_ = Me.dtDatos.Rows(i).Item("LATITUD") : Latitud_ = Latitud_.Replace(".", "").Replace(",", ".")
                    If Me.dtDatos.Rows(i).Item("LONGITUD") = Nothing Then Longitud_ = 0 Else : Longitud_ = Me.dtDatos.Rows(i).Item("LONGITUD") : Longitud_ = Longitud_.Replace(".", "").Replace(",", ".")
                    PuntoVenta_ = Me.dtDatos.Rows(i).Item("NOMBRE_VENTA")
                    Anulado_ = Me.dtDatos.Rows(i).Item("FLAG_ANULADA")


                    Try
                        sql2 = ""
                        ' The invoice is inserted only when the value Descripcion_Tabla2 returns
                        ' for this number differs from NroFactura_.
                        If NroFactura_ <> funcion.Descripcion_Tabla2("NRO_FACTURA  ", "FACTURA", "NRO_FACTURA", NroFactura_, codEmpresa) Then
                            ' The 19 values fill FACTURA's columns in table order, since no column
                            ' list is given.
                            Me.sql2 = "INSERT INTO FACTURA VALUES(@id_factura, @nro_factura, @fk_trabajador, @fk_cliente, @fk_tipo_pago, @por_descuento, @subtotal, @descuento, @iva, @total, " & _
                            "@fecha, @fecha_credito, @monto_pendiente, @estado, @fk_medio_pago, " & _
                            " @latitud, @longitud, @punto_venta, @anulado) "

                            ' A new command is built for each invoice and replaces the shared cmd2
                            ' field, so no Parameters.Clear is needed here.
                            cmd2 = New SqlClient.SqlCommand(sql2, sqlc2)
                            cmd2.CommandTimeout = 300000
                            cmd2.CommandText = sql2
                            cmd2.Parameters.AddWithValue("@id_factura", IdFactura_)
                            cmd2.Parameters.AddWithValue("@nro_factura", NroFactura_)
                            cmd2.Parameters.AddWithValue("@fk_trabajador", FkTrabajador_)
                            cmd2.Parameters.AddWithValue("@fk_cliente", FkCliente_)
                            cmd2.Parameters.AddWithValue("@fk_tipo_pago", FkTipoPago_)
                            cmd2.Parameters.AddWithValue("@por_descuento", PorDescuento_)
                            cmd2.Parameters.AddWithValue("@subtotal", Subtotal_)
                            cmd2.Parameters.AddWithValue("@descuento", Descuento_)
                            cmd2.Parameters.AddWithValue("@iva", Iva_)
                            cmd2.Parameters.AddWithValue("@total", Total_)
                            cmd2.Parameters.AddWithValue("@fecha", Fecha_)
                            cmd2.Parameters.AddWithValue("@fecha_credito", FechaCredito_)
                            cmd2.Parameters.AddWithValue("@monto_pendiente", MontoPendiente_)
                            cmd2.Parameters.AddWithValue("@estado", Estado_)
                            cmd2.Parameters.AddWithValue("@fk_medio_pago", FkMedioPago_)
                            cmd2.Parameters.AddWithValue("@latitud", Latitud_)
                            cmd2.Parameters.AddWithValue("@longitud", Longitud_)
                            cmd2.Parameters.AddWithValue("@punto_venta", PuntoVenta_)
                            cmd2.Parameters.AddWithValue("@anulado", Anulado_)
                            cmd2.ExecuteNonQuery()
                        End If
                    Catch ex As Exception
                        ' A failing invoice is shown and the loop moves on, as for products.
                        MsgBox(ex.ToString)
                    End Try
                Next
            End If


        Catch ex As Exception
            ' An error outside the per-invoice Try is shown and returns False. The Finally block
            ' still runs.
            MsgBox(ex.ToString)
            Return False
        Finally
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)
            ser3.Cerrar(sqlc3)
        End Try
        ' True is returned even if some invoices failed in the inner Try; each failure was shown.
        Return True
    End Function

    ''' <summary>
    ''' Inserts into FACTURA_DETALLE the lines of the invoices Exportar_VENTAS writes (yesterday's
    ''' FAMILIA sales), one row per invoice, product and discount. A line already there is
    ''' skipped, so a second run adds nothing.
    ''' </summary>
    Public Function Exportar_VENTASDETALLE(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable, Optional ByVal FAMILIA As String = "") As Boolean
        ' With no code row, False is returned before any connection is opened.
        If (dtCodigos.Rows.Count() = 0) Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        End If

        ' Only sqlc1 and sqlc2 are used here, and only those two are closed in the Finally block.
        AbrirConexiones()

        Try
            Me.dtDatos.Rows.Clear()
            sql1 = ""
            ' ID_FACTURA is the CODVENTA that FACTURA holds. TOTAL is the line amount after its
            ' discount, e.g. 2 x 10000 at 10% gives 18000.
            sql1 = "select VT.CODVENTA AS ID_FACTURA, cast(VT.NUMVENTA as numeric(18,0)) AS NRO_FACTURA," & _
           " VD.CODPRODUCTO AS ID_PRODUCTO, sum(VD.CANTIDADVENTA) AS CANTIDAD," & _
           " max(cast(VD.PRECIOVENTABRUTO as float)) AS PRECIO, cast(VD.[DESC] as float) AS DESCUENTO," & _
           " max(cast(VD.IVA as float)) AS IVA," & _
           " sum(cast(VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO * (100 - VD.[DESC]) / 100 as float)) AS TOTAL" & _
           " from ventas VT inner join VENTASDETALLE VD on VD.CODVENTA=VT.CODVENTA" & _
           " inner join PRODUCTOS P on P.CODPRODUCTO=VD.CODPRODUCTO" & _
           " inner join CLIENTES C  on C.CODCLIENTE=VT.CODCLIENTE" & _
           " inner join VENDEDOR V  on V.CODVENDEDOR=VT.CODVENDEDOR" & _
           " WHERE V.CODEMPRESA = @CODEMPRESA and CODFAMILIA = @FAMILIA " & _
           " AND VT.FECHAVENTA = @FECHAVENTA " & _
           " group by VT.CODVENTA, VT.NUMVENTA, VD.CODPRODUCTO, VD.[DESC] "

            ' A local command is used instead of the shared cmd1. Yesterday is passed as a typed
            ' date parameter, Today minus one day at midnight, not as text.
            Dim cmdVentas As New SqlClient.SqlCommand(sql1, sqlc1)
            cmdVentas.CommandTimeout = 300000
            cmdVentas.Parameters.AddWithValue("@FECHAVENTA", Today.AddDays(-1))
            cmdVentas.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            cmdVentas.Parameters.AddWithValue("@FAMILIA", FAMILIA)

            dtDatos = New DataTable
            da1 = New SqlClient.SqlDataAdapter(cmdVentas)
            da1.Fill(dtDatos)

            For i As Integer = 0 To dtDatos.Rows.Count - 1
                ' A failing line is skipped silently.
                Try
                    ' The batch counts the detail rows with the same invoice, product and
                    ' discount, and inserts only when that count is 0. Check and insert run in one
                    ' round trip to the server.
                    Me.sql2 = "declare @CODEXISTE as int " & vbCrLf & _
                        " select @CODEXISTE = isnull((select count(*) from FACTURA_DETALLE where id_factura = @id_factura " & vbCrLf & _
                        " and id_producto = @id_producto and descuento = @descuento), 0) " & vbCrLf & _
                        " if @CODEXISTE = 0 " & vbCrLf & _
                        " begin " & vbCrLf & _
                        " insert into FACTURA_DETALLE (id_factura, nro_factura, id_producto, cantidad, precio, descuento, iva, total) " & vbCrLf & _
                        " values(@id_factura, @nro_factura, @id_producto, @cantidad, @precio, @descuento, @iva, @total) " & vbCrLf & _
                        " end "
                    cmd2 = New SqlClient.SqlCommand(sql2, sqlc2)
                    cmd2.CommandTimeout = 300000
                    ' Each name is both the SQL parameter and the column read from dtDatos.
                    ' DataTable column lookup falls back to a case-insensitive match, so
                    ' "id_factura" finds ID_FACTURA. Adding a field means adding it to this array,
                    ' to the sql1 aliases and to the INSERT.
                    For Each columna As String In New String() {"id_factura", "nro_factura", "id_producto", "cantidad", "precio", "descuento", "iva", "total"}
                        cmd2.Parameters.AddWithValue("@" & columna, Me.dtDatos.Rows(i).Item(columna))
                    Next
                    ' Values are passed with the types Fill gave them, so the insert is one
                    ' statement per grouped line.
                    cmd2.ExecuteNonQuery()
                Catch ex As Exception

                End Try
            Next

        Catch ex As Exception
            ' Only errors from the query or fill reach this Catch. They are shown, and the method
            ' returns False.
            MsgBox(ex.ToString)
            Return False
        Finally
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)
        End Try
        ' True is returned even when some lines failed in the silent inner Catch.
        Return True
    End Function

End Class
