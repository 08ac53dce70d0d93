Imports System.Data
Imports System.Data.SqlClient
Imports Funcion

Partial Public Class Informes

    Private funcion As New Funcion.Funcion
    ''' <summary>
    ''' Supplies AppPath, which the constructor uses to locate the report schema.
    ''' </summary>
    Private sistema As New Funcion.Sistema

    ''' <summary>
    ''' Abrir and Cerrar on this object are called around every report query with sqlc.
    ''' </summary>
    Private ser As New BD.ABD
    ''' <summary>
    ''' A single connection shared by all report methods. Each method opens it through ser and
    ''' closes it in its Finally, so report calls on one instance must not overlap.
    ''' </summary>
    Private sqlc As New SqlConnection
    Private sqlc1 As New SqlConnection
    Private cmd As New SqlCommand
    Private cmd1 As New SqlCommand
    Private myTrans As SqlTransaction
    Private sql As String
    ''' <summary>
    ''' One DataSet named INFORME is reused by every report. Each method clears it, reloads the
    ''' schema, refills it and returns this same instance.
    ''' </summary>
    Private ds As New DataSet("INFORME")
    ''' <summary>
    ''' Reader for the current report query, reassigned by each method's ExecuteReader.
    ''' </summary>
    Private dr As SqlDataReader
    Private drDias As SqlDataReader
    Private da As SqlDataAdapter
    ''' <summary>
    ''' Scratch row shared by all methods; row and Me.row name this same field.
    ''' </summary>
    Private row As DataRow
    ''' <summary>
    ''' Full path of DsInforme.xsd, set once in the constructor and read by every report through
    ''' ds.ReadXml.
    ''' </summary>
    Private direccion As String

    ''' <summary>
    ''' Company key concatenated into each report's filter. Callers must set it before requesting a
    ''' report; otherwise it stays at the Long default of 0.
    ''' </summary>
    Public empCodigo As Long
    ''' <summary>
    ''' Company name written to Campo1 of each report's Cabecera row.
    ''' </summary>
    Public empDescripcion As String

    ''' <summary>
    ''' Finds DsInforme.xsd from the application path. When the path ends in "bin", the last four
    ''' characters (separator plus bin) are dropped, so a path ending in \bin looks for the schema
    ''' in its parent folder. The Try has no Catch, so an exception here, such as Substring on a
    ''' path shorter than three characters, propagates out of New.
    ''' </summary>
    Public Sub New()
        Try
            direccion = sistema.AppPath(False)
            Dim DIRT As String = direccion.Substring(direccion.Length - 3, 3)
            If DIRT = "bin" Then
                direccion = direccion.Substring(0, direccion.Length - 4)
            End If
            direccion = direccion + "\DsInforme.xsd"
        Finally
        End Try
    End Sub
#Region " Stock - Precio "

#Region " Listado de Productos "
    'FORMULARIO LISTADO DE PRODUCTOS
    Public Function infListadoProducto(ByVal FAMILIA As String, ByVal LINEA As String, ByVal RUBRO As String, ByVal COLOR As String, ByVal TALLE As String, ByVal tipo As Integer) As DataSet
        ' Lists every product of the company, grouped by family and line. The FAMILIA, LINEA,
        ' RUBRO, COLOR and TALLE arguments do not filter the query; they only go to the header.
        ds.Clear()
        Me.sql = ""
        ' NUMEROP pads the barcode to 25 characters so numeric barcodes sort by value, e.g. '123'
        ' before '1000'. Family, line, rubro, supplier, currency and VAT are inner joins, so a
        ' product missing any of them is left out. Color and size are outer joins matched on
        ' number and company, giving NULL when absent. ACTIVO is 'Si' only for 1.
        Me.sql = "SELECT REPLICATE('0',5-LEN(RTRIM(F.NUMFAMILIA)))+LTRIM(RTRIM(F.NUMFAMILIA)) AS NUMEROF, " &
                "RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, " &
                "RTRIM(F.DESFAMILIA) AS DESFAMILIA, " &
                "REPLICATE('0',5-LEN(RTRIM(L.NUMLINEA)))+LTRIM(RTRIM(L.NUMLINEA)) AS NUMEROL, " &
                "RTRIM(L.NUMLINEA) AS NUMLINEA, " &
                "RTRIM(L.DESLINEA) AS DESLINEA, " &
                "REPLICATE('0',5-LEN(RTRIM(R.NUMRUBRO)))+LTRIM(RTRIM(R.NUMRUBRO)) AS NUMEROR, " &
                "RTRIM(R.NUMRUBRO) AS NUMRUBRO, " &
                "RTRIM(R.DESRUBRO) AS DESRUBRO, " &
                "REPLICATE('0',25-LEN(RTRIM(P.CODIGOBARRA)))+LTRIM(RTRIM(P.CODIGOBARRA)) AS NUMEROP, " &
                "RTRIM(P.CODIGOBARRA) AS CODIGO, " &
                "RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " &
                " CASE P.PRODUCTOACTIVO WHEN 1 THEN 'Si' " &
                "ELSE 'No' " &
                "END AS ACTIVO, " &
                "CONVERT(VARCHAR(10), P.FECHAINGRESO, 103) AS INGRESO, " &
                "RTRIM(P.CODIGOORIGINAL) AS ORIGINAL, " &
                "LTRIM(RTRIM(PRO.APELLIDO)+' '+RTRIM(PRO.NOMBRE)) AS PROVEEDOR, " &
                "RTRIM(M.NUMMONEDA) AS MONEDA, " &
                "P.ULTIMOCOSTO, " &
                "I.PORCENTAJEIVA AS IVA, " &
                "RTRIM(C.DESCOLOR) AS COLOR, " &
                "RTRIM(T.DESTALLE) AS TALLE " &
                "FROM PRODUCTOS P " &
                "INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " &
                "INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " &
                "INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " &
                "INNER JOIN PROVEEDOR PRO ON P.CODPROVEEDOR = PRO.CODPROVEEDOR " &
                "INNER JOIN MONEDA M ON P.CODMONEDA = M.CODMONEDA " &
                "INNER JOIN IVA I ON P.CODIVA = I.CODIVA " &
                "LEFT OUTER JOIN COLOR C ON P.NUMCOLOR = C.NUMCOLOR AND P.COL_CODEMPRESA = C.CODEMPRESA " &
                "LEFT OUTER JOIN TALLE T ON P.NUMTALLE = T.NUMTALLE AND P.TAL_CODEMPRESA = T.CODEMPRESA " &
                "WHERE P.CODEMPRESA = " & empCodigo & " " &
                "ORDER BY NUMEROF, NUMEROL, NUMEROP"
        Try
            ds.ReadXml(direccion)
            Me.ser.Abrir(Me.sqlc)
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.dr = Me.cmd.ExecuteReader
            While dr.Read
                Me.row = ds.Tables("Detalle").NewRow
                Me.row("Campo1") = Me.dr.Item("CODIGO")
                Me.row("Campo2") = Me.dr.Item("DESCRIPCION")
                Me.row("Campo3") = Me.dr.Item("NUMFAMILIA")
                Me.row("Campo4") = Me.dr.Item("DESFAMILIA")
                Me.row("Campo5") = Me.dr.Item("NUMLINEA")
                Me.row("Campo6") = Me.dr.Item("DESLINEA")
                Me.row("Campo7") = Me.dr.Item("NUMRUBRO")
                Me.row("Campo8") = Me.dr.Item("DESRUBRO")
                Me.row("Campo9") = Me.dr.Item("ACTIVO")
                Me.row("Campo10") = Me.dr.Item("ORIGINAL")
                Me.row("Campo11") = Me.dr.Item("INGRESO")
                Me.row("Campo12") = Me.dr.Item("PROVEEDOR")
                Me.row("Campo13") = Me.dr.Item("MONEDA")
                Me.row("Campo14") = Me.dr.Item("COLOR")
                Me.row("Campo15") = Me.dr.Item("TALLE")
                Me.row("Numero1") = Me.dr.Item("ULTIMOCOSTO")
                Me.row("Numero2") = Me.dr.Item("IVA")
                ds.Tables("Detalle").Rows.Add(Me.row)
            End While
            ' The header carries the five descriptive arguments, plus tipo in Numero1, for the
            ' report layout.
            Me.row = Me.ds.Tables("Cabecera").NewRow
            Me.row("Campo1") = Me.empDescripcion
            Me.row("Campo2") = FAMILIA
            Me.row("Campo3") = LINEA
            Me.row("Campo4") = RUBRO
            Me.row("Campo5") = COLOR
            Me.row("Campo6") = TALLE
            Me.row("Numero1") = tipo
            ds.Tables("Cabecera").Rows.Add(Me.row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return ds
    End Function
#End Region

    ' FORMULARIO MONEDA
    Public Function infMoneda(ByVal tipo As Byte) As DataSet
        ' Lists the company's currencies, sorted by padded number when tipo = 1 and by code text
        ' otherwise.
        ds.Clear()
        Me.sql = ""
        ' DECIMALES and PRIORIDAD map 0 to 'NO' and 1 to 'SI'. Other values, including NULL, match
        ' no WHEN and come out NULL. PRIORIDAD is reported under the alias PREDETERMINADO.
        Me.sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMMONEDA)))+LTRIM(RTRIM(NUMMONEDA)) AS NUMERO, " &
                "RTRIM(NUMMONEDA) AS CODIGO, " &
                "RTRIM(DESMONEDA) AS DESCRIPCION, " &
                "RTRIM(SIMBOLO) AS SIMBOLO, " &
                "CASE DECIMALES WHEN 0 THEN 'NO' " &
                "WHEN 1 THEN 'SI' " &
                "END AS DECIMALES, " &
                "CASE PRIORIDAD WHEN 0 THEN 'NO' " &
                "WHEN 1 THEN 'SI' " &
                "END AS PREDETERMINADO " &
                "FROM MONEDA WHERE CODEMPRESA = " & Me.empCodigo & " ORDER BY "

        If tipo = 1 Then
            Me.sql &= " NUMERO"
        Else
            Me.sql &= " CODIGO"
        End If

        Try
            ds.ReadXml(direccion)
            Me.ser.Abrir(Me.sqlc)
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.dr = Me.cmd.ExecuteReader

            While dr.Read
                Me.row = ds.Tables("Detalle").NewRow
                Me.row("Campo1") = Me.dr.Item("CODIGO")
                Me.row("Campo2") = Me.dr.Item("DESCRIPCION")
                Me.row("Campo3") = Me.dr.Item("SIMBOLO")
                Me.row("Campo4") = Me.dr.Item("DECIMALES")
                Me.row("Campo5") = Me.dr.Item("PREDETERMINADO")
                Me.ds.Tables("Detalle").Rows.Add(Me.row)
            End While
            ' row and Me.row are the same field, so the header built here is the row added two
            ' lines below.
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = Me.empDescripcion
            ds.Tables("Cabecera").Rows.Add(Me.row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return ds
    End Function

    ' FORMULARIO MONEDA  -  VECTOR DE COTIZACION EN UN RANGO DE FECHA
    Public Function InfRangoMonedaCotizacion(ByVal desdeMoneda As String, ByVal hastaMoneda As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal condicion As String) As DataSet
        ' Lists exchange rates for the company's currencies, ordered by currency and then by the
        ' actual movement date rather than its text form.
        ds.Clear()
        Me.sql = ""
        ' There is no WHERE, so condicion is appended inside the INNER JOIN's ON clause and must
        ' be empty or start with AND. A non-empty condicion also needs a trailing space to stay
        ' separate from ORDER BY. Only currencies with at least one matching rate appear, one
        ' Detalle row per rate. FACTORCOBRO is reported as COMPRA and FACTORVENTA as VENTA.
        Me.sql = "SELECT REPLICATE('0',5-LEN(RTRIM(M.NUMMONEDA)))+LTRIM(RTRIM(M.NUMMONEDA)) AS NUMERO, " &
                 "RTRIM(M.NUMMONEDA)AS CODIGO, " &
                 "RTRIM(M.DESMONEDA) AS DESCRIPCION, " &
                 "C.FACTORCOBRO AS COMPRA, " &
                 "C.FACTORVENTA AS VENTA, " &
                 "CONVERT(VARCHAR (10), C.FECHAMOVIMIENTO, 103) AS FECHA " &
                 "FROM MONEDA M " &
                 "INNER JOIN COTIZACION C ON C.CODMONEDA = M.CODMONEDA AND C.CODEMPRESA = " & Me.empCodigo & " " & condicion &
                 "ORDER BY NUMERO, C.FECHAMOVIMIENTO"
        Try
            ds.ReadXml(direccion)
            Me.ser.Abrir(Me.sqlc)
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.dr = Me.cmd.ExecuteReader

            While dr.Read
                Me.row = ds.Tables("Detalle").NewRow
                Me.row("Campo1") = Me.dr.Item("CODIGO")
                Me.row("Campo2") = Me.dr.Item("DESCRIPCION")
                Me.row("Campo3") = Me.dr.Item("FECHA")
                Me.row("Numero1") = Me.dr.Item("COMPRA")
                Me.row("Numero2") = Me.dr.Item("VENTA")
                Me.ds.Tables("Detalle").Rows.Add(Me.row)
            End While
            ' The four range arguments only appear in the header; the filtering was done by
            ' condicion.
            Me.row = Me.ds.Tables("Cabecera").NewRow
            Me.row("Campo1") = Me.empDescripcion
            Me.row("Campo2") = desdeMoneda
            Me.row("Campo3") = hastaMoneda
            Me.row("Campo4") = desdeFecha
            Me.row("Campo5") = hastaFecha
            Me.ds.Tables("Cabecera").Rows.Add(Me.row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return ds
    End Function

    ' FORMULARIO ESTADO DE PRODUCTOS
    Public Function infEstadoProducto(ByVal tipo As Byte) As DataSet
        ' Lists product states with code and description only, in the same flow as the other
        ' catalogue listings.
        ds.Clear()
        Me.sql = ""
        Me.sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMESTADOPRODUCTO)))+LTRIM(RTRIM(NUMESTADOPRODUCTO)) AS NUMERO, " &
                "RTRIM(NUMESTADOPRODUCTO) AS CODIGO, " &
                "RTRIM(DESESTADOPRODUCTO) AS DESCRIPCION " &
                "FROM ESTADOPRODUCTO WHERE CODEMPRESA = " & Me.empCodigo & " ORDER BY "

        If tipo = 1 Then
            Me.sql &= " NUMERO"
        Else
            Me.sql &= " CODIGO"
        End If

        Try
            ds.ReadXml(direccion)
            Me.ser.Abrir(Me.sqlc)
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.dr = Me.cmd.ExecuteReader

            While dr.Read
                Me.row = ds.Tables("Detalle").NewRow
                Me.row("Campo1") = Me.dr.Item("CODIGO")
                Me.row("Campo2") = Me.dr.Item("DESCRIPCION")
                Me.ds.Tables("Detalle").Rows.Add(Me.row)
            End While
            ' This header row has only the company name; it is the same field as Me.row, which is
            ' what gets added.
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = Me.empDescripcion
            ds.Tables("Cabecera").Rows.Add(Me.row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return ds
    End Function

    ' FORMULARIO UNIDAD DE MEDIDA
    Public Function infUnidadMedida(ByVal tipo As Byte) As DataSet
        ' Lists units of measure with code and description, sorted by padded number when tipo = 1
        ' and by code text otherwise.
        ds.Clear()
        Me.sql = ""
        Me.sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMMEDIDA)))+LTRIM(RTRIM(NUMMEDIDA)) AS NUMERO, " &
                "RTRIM(NUMMEDIDA) AS CODIGO, " &
                "RTRIM(DESMEDIDA) AS DESCRIPCION " &
                "FROM UNIDADMEDIDA WHERE CODEMPRESA = " & Me.empCodigo & " ORDER BY "

        If tipo = 1 Then
            Me.sql &= " NUMERO"
        Else
            Me.sql &= " CODIGO"
        End If

        Try
            ds.ReadXml(direccion)
            Me.ser.Abrir(Me.sqlc)
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.dr = Me.cmd.ExecuteReader

            While dr.Read
                Me.row = ds.Tables("Detalle").NewRow
                Me.row("Campo1") = Me.dr.Item("CODIGO")
                Me.row("Campo2") = Me.dr.Item("DESCRIPCION")
                Me.ds.Tables("Detalle").Rows.Add(Me.row)
            End While
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = Me.empDescripcion
            ds.Tables("Cabecera").Rows.Add(Me.row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return ds
    End Function

    ' FORMULARIO FAMILIA
    Public Function infFamilia(ByVal tipo As Byte, Optional ByVal TITULO As String = "") As DataSet
        ' Lists families. TITULO builds the header caption by appending 's', e.g. 'Familia' gives
        ' 'Listado de Familias', while the default empty TITULO gives 'Listado de s'.
        ds.Clear()
        Me.sql = ""
        Me.sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMFAMILIA)))+LTRIM(RTRIM(NUMFAMILIA)) AS NUMERO, " &
                "RTRIM(NUMFAMILIA) AS CODIGO, " &
                "RTRIM(DESFAMILIA) AS DESCRIPCION " &
                "FROM FAMILIA WHERE CODEMPRESA = " & Me.empCodigo & " ORDER BY "

        If tipo = 1 Then
            Me.sql &= " NUMERO"
        Else
            Me.sql &= " CODIGO"
        End If

        Try
            ds.ReadXml(direccion)
            Me.ser.Abrir(Me.sqlc)
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.dr = Me.cmd.ExecuteReader

            While dr.Read
                Me.row = ds.Tables("Detalle").NewRow
                Me.row("Campo1") = Me.dr.Item("CODIGO")
                Me.row("Campo2") = Me.dr.Item("DESCRIPCION")
                Me.ds.Tables("Detalle").Rows.Add(Me.row)
            End While
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = Me.empDescripcion
            row("Campo2") = "Listado de " + TITULO + "s"
            ds.Tables("Cabecera").Rows.Add(Me.row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return ds
    End Function

    ' FORMULARIO RUBRO
    Public Function infRubro(ByVal tipo As Byte, Optional ByVal TITULO As String = "") As DataSet
        ' Same as infFamilia, except the caption starts with a space, e.g. TITULO 'Rubro' gives '
        ' Listado de Rubros'.
        ds.Clear()
        Me.sql = ""
        Me.sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMRUBRO)))+LTRIM(RTRIM(NUMRUBRO)) AS NUMERO, " &
                "RTRIM(NUMRUBRO) AS CODIGO, " &
                "RTRIM(DESRUBRO) AS DESCRIPCION " &
                "FROM RUBRO WHERE CODEMPRESA = " & Me.empCodigo & " ORDER BY "

        If tipo = 1 Then
            Me.sql &= " NUMERO"
        Else
            Me.sql &= " CODIGO"
        End If

        Try
            ds.ReadXml(direccion)
            Me.ser.Abrir(Me.sqlc)
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.dr = Me.cmd.ExecuteReader

            While dr.Read
                Me.row = ds.Tables("Detalle").NewRow
                Me.row("Campo1") = Me.dr.Item("CODIGO")
                Me.row("Campo2") = Me.dr.Item("DESCRIPCION")
                Me.ds.Tables("Detalle").Rows.Add(Me.row)
            End While
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = Me.empDescripcion
            row("Campo2") = " Listado de " + TITULO + "s"
            ds.Tables("Cabecera").Rows.Add(Me.row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return ds
    End Function

    ' FORMULARIO LINEA
    Public Function infLinea(ByVal tipo As Byte, ByVal nombre_listado As String) As DataSet
        ' Same catalogue flow as the others, but the header caption is nombre_listado exactly as
        ' given, with no pluralising.
        ds.Clear()
        Me.sql = ""
        Me.sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMLINEA)))+LTRIM(RTRIM(NUMLINEA)) AS NUMERO, " &
                "RTRIM(NUMLINEA) AS CODIGO, " &
                "RTRIM(DESLINEA) AS DESCRIPCION " &
                "FROM LINEA WHERE CODEMPRESA = " & Me.empCodigo & " ORDER BY "

        If tipo = 1 Then
            Me.sql &= " NUMERO"
        Else
            Me.sql &= " CODIGO"
        End If

        Try
            ds.ReadXml(direccion)
            Me.ser.Abrir(Me.sqlc)
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.dr = Me.cmd.ExecuteReader

            While dr.Read
                Me.row = ds.Tables("Detalle").NewRow
                Me.row("Campo1") = Me.dr.Item("CODIGO")
                Me.row("Campo2") = Me.dr.Item("DESCRIPCION")
                Me.ds.Tables("Detalle").Rows.Add(Me.row)
            End While
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = Me.empDescripcion
            row("Campo2") = nombre_listado
            ds.Tables("Cabecera").Rows.Add(Me.row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return ds
    End Function

    ' FORMULARIO VENDEDOR
    Public Function infVendedor(ByVal tipo As Byte, ByVal nombre_listado As String) As DataSet
        ' Lists salespeople with contact data, linked user and two branch names. The header
        ' caption is nombre_listado as given.
        ds.Clear()
        Me.sql = ""
        ' SUCURSAL is joined twice under the aliases S and SU because CODSUCURSALPERTENECE and
        ' CODSUCURSALPRODUCTO each point to a branch and need their own match. Every join is
        ' outer, so a salesperson missing a type, branch or user is still listed, with NULL in
        ' those columns.
        Me.sql = " SELECT REPLICATE('0',5-LEN(RTRIM(V.NUMVENDEDOR)))+LTRIM(RTRIM(V.NUMVENDEDOR)) AS NUMERO,  RTRIM(V.NUMVENDEDOR) AS CODIGO, RTRIM(V.DESVENDEDOR) AS DESCRIPCION,  RTRIM(V.DIRECCION)AS DIRECCION, RTRIM(V.TELEFONO)AS TELEFONO,  RTRIM(V.CELULAR)AS CELULAR,  RTRIM(T.DESTIPOVENDEDOR) AS DESTIPOVENDEDOR,  RTRIM(S.DESSUCURSAL) AS DESSUCURSALPERTENECE,  RTRIM(SU.DESSUCURSAL) AS DESSUCURSALPRODUCTO,  RTRIM(U.DESUSUARIO) AS DESUSUARIO  FROM VENDEDOR V  LEFT OUTER JOIN TIPOVENDEDOR T ON V.CODTIPOVENDEDOR = T.CODTIPOVENDEDOR  LEFT OUTER JOIN SUCURSAL S ON V.CODSUCURSALPERTENECE = S.CODSUCURSAL  LEFT OUTER JOIN SUCURSAL SU ON  V.CODSUCURSALPRODUCTO = SU.CODSUCURSAL  LEFT OUTER JOIN  USUARIO U ON  V.USUARIO = U.CODUSUARIO  WHERE V.CODEMPRESA =  " & Me.empCodigo & "  ORDER BY "

        If tipo = 1 Then
            Me.sql &= " NUMERO"
        Else
            Me.sql &= " CODIGO"
        End If

        Try
            ds.ReadXml(direccion)
            Me.ser.Abrir(Me.sqlc)
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.dr = Me.cmd.ExecuteReader

            While dr.Read
                Me.row = ds.Tables("Detalle").NewRow
                Me.row("Campo1") = Me.dr.Item("CODIGO")
                Me.row("Campo2") = Me.dr.Item("DESCRIPCION")
                Me.row("Campo3") = Me.dr.Item("DIRECCION")
                Me.row("Campo4") = Me.dr.Item("TELEFONO")
                Me.row("Campo5") = Me.dr.Item("CELULAR")
                Me.row("Campo6") = Me.dr.Item("DESUSUARIO")
                Me.row("Campo7") = Me.dr.Item("DESSUCURSALPERTENECE")
                Me.row("Campo8") = Me.dr.Item("DESSUCURSALPRODUCTO")
                Me.ds.Tables("Detalle").Rows.Add(Me.row)
            End While
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = Me.empDescripcion
            row("Campo2") = nombre_listado
            ds.Tables("Cabecera").Rows.Add(Me.row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return ds
    End Function

    ' FORMULARIO DESCUENTO DE PRODUCTOS
    Public Function infDescuentoProducto(ByVal tipo As Byte) As DataSet
        ' Lists product discounts. The percentage is returned under the alias DESCRIPCION, so
        ' Campo2 receives a number rather than text.
        ds.Clear()
        Me.sql = ""
        Me.sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMDESCUENTO)))+LTRIM(RTRIM(NUMDESCUENTO)) AS NUMERO, " &
                "RTRIM(NUMDESCUENTO) AS CODIGO, " &
                "PORCENTAJEDESCUENTO AS DESCRIPCION " &
                "FROM DESCUENTOPRODUCTO WHERE CODEMPRESA = " & Me.empCodigo & " ORDER BY "

        If tipo = 1 Then
            Me.sql &= " NUMERO"
        Else
            Me.sql &= " CODIGO"
        End If

        Try
            ds.ReadXml(direccion)
            Me.ser.Abrir(Me.sqlc)
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.dr = Me.cmd.ExecuteReader

            While dr.Read
                Me.row = ds.Tables("Detalle").NewRow
                Me.row("Campo1") = Me.dr.Item("CODIGO")
                Me.row("Campo2") = Me.dr.Item("DESCRIPCION")
                Me.ds.Tables("Detalle").Rows.Add(Me.row)
            End While
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = Me.empDescripcion
            ds.Tables("Cabecera").Rows.Add(Me.row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return ds
    End Function

#End Region


End Class
