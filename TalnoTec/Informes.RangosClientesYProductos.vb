Imports System.Data.SqlClient
Imports System.Data
Imports Funcion

Partial Public Class Informes

#Region "Atributos"
#End Region

#Region "Clientes"

    ''' <summary>
    ''' Builds the client listing report: it runs one query over the current company's clients,
    ''' copies each row into the Detalle table and adds one Cabecera row that echoes the range
    ''' bounds for printing. The desde/hasta arguments are not used in the query at all. The actual
    ''' filtering comes only from the caller's condiciones text, so the bounds shown in the header
    ''' and the rows returned agree only if the caller built both from the same values.
    ''' </summary>
    Public Function infRangoClientes(ByVal desdecliente As String, ByVal hastacliente As String, ByVal desdevendedor As String, ByVal hastavendedor As String, ByVal desdecobrador As String, ByVal hastacobrador As String, ByVal desdetipocli As String, ByVal hastatipocli As String, ByVal desdefecha As String, ByVal hastafecha As String, ByVal desdezona As String, ByVal hastazona As String, ByVal titulo As Byte, ByVal condiciones As String, ByVal orden As String, ByVal detalle As Byte, ByVal tipo As Byte) As DataSet

        ' ds is shared by every report method in this class, and the same DataSet object is
        ' returned to the caller, so clearing it here also empties any result a caller kept from
        ' an earlier report.
        ds.Clear()
        sql = ""

        ' The REPLICATE columns left-pad codes with zeros so that text order matches numeric
        ' order: NUMCLIENTE '123' becomes '0000000123' and sorts after '0000000099'. A code longer
        ' than the pad width gives a negative count, for which REPLICATE returns NULL. Every
        ' lookup table is LEFT OUTER joined, so clients with no zone, vendor or collector still
        ' appear, and ISNULL turns their text into a blank. condiciones is appended straight after
        ' the company filter, so it must be empty or begin with a connective such as AND.
        sql = "SELECT REPLICATE('0',10-LEN(RTRIM(C.NUMCLIENTE)))+LTRIM(RTRIM(C.NUMCLIENTE)) AS ORDENCLIENTE, " & _
              "REPLICATE('0',5-LEN(RTRIM(Z.NUMZONA)))+LTRIM(RTRIM(Z.NUMZONA)) AS ORDENZONA, " & _
              "REPLICATE('0',30-LEN(RTRIM(C.NUMCEDULA)))+LTRIM(RTRIM(C.NUMCEDULA)) AS ORDENDNI, " & _
              "REPLICATE('0',50-LEN(RTRIM(C.NUMEROTOL)))+LTRIM(RTRIM(C.NUMEROTOL)) AS ORDENTOL, " & _
              "CONVERT(DATETIME, C.FECHAINGRESO) AS ORDENFECHAINGRESO, ISNULL(EC.CODEJECUTIVOCTA, 0) AS CODEJECUTIVOCTA, ISNULL(RTRIM(EC.NUMEJECUTIVO), ' ') AS NUMEJECUTIVO, " & _
              "ISNULL(RTRIM(EC.DESEJECUTIVO), ' ') AS DESEJECUTIVO, ISNULL(V.CODVENDEDOR, 0) AS CODVENDEDOR, ISNULL(RTRIM(V.NUMVENDEDOR), ' ') AS NUMVENDEDOR, " & _
              "ISNULL(RTRIM(V.DESVENDEDOR), ' ') AS DESVENDEDOR, ISNULL(CO.CODCOBRADOR, 0) AS CODCOBRADOR, ISNULL(RTRIM(CO.NUMCOBRADOR), ' ') AS NUMCOBRADOR, " & _
              "ISNULL(RTRIM(CO.DESCOBRADOR), ' ') AS DESCOBRADOR, ISNULL(TC.CODTIPOCLIENTE, 0) AS CODTIPOCLIENTE, ISNULL(RTRIM(TC.NUMTIPOCLIENTE), ' ') AS NUMTIPOCLIENTE, " & _
              "ISNULL(RTRIM(TC.DESTIPOCLIENTE), ' ') AS DESTIPOCLIENTE, ISNULL(Z.CODZONA, 0) AS CODZONA, ISNULL(RTRIM(Z.NUMZONA), '') AS NUMZONA, " & _
              "ISNULL(RTRIM(Z.DESZONA), '') AS DESZONA, ISNULL(PC.CODPLANCUENTA, 0) AS CODPLANCUENTA, ISNULL(RTRIM(PC.NUMPLANCUENTA), ' ') AS NUMPLANCUENTA, " & _
              "ISNULL(RTRIM(PC.DESPLANCUENTA), ' ') AS DESPLANCUENTA, ISNULL(C.CODIGOCOMISION, ' ') AS CODIGOCOMISION, RTRIM(C.NUMCLIENTE) AS NUMCLIENTE, " & _
              "ISNULL(RTRIM(C.NUMEROTOL),' ') AS NUMEROTOL, RTRIM(RTRIM(C.NOMBRE)+', '+RTRIM(C.APELLIDO)) AS DESCLIENTE, RTRIM(C.NUMCEDULA) AS DNI, " & _
              "RTRIM(C.RUC) AS RUC, RTRIM(C.DIRECCION) AS DIRECCION, RTRIM(C.DIRENVIO) AS DIRENVIO, RTRIM(C.TELEFONO) AS TELEFONO, " & _
              "RTRIM(C.CELULAR) AS CELULAR, RTRIM(C.FAX) AS FAX, RTRIM(C.EMAIL) AS MAIL, RTRIM(C.WEB) AS WEB, C.LIMCREDITO AS LIMITECREDITO, " & _
              "C.PORCENTAJE AS PORCENTAJE, C.DIASVENCIMIENTO AS DIASVENCIMIENTO, RTRIM(C.CONDICIONVENTA) AS CONDICIONVENTA, 'EXENTO' = CASE WHEN " & _
              "C.CLIENTEEXENTO = 0 THEN 'NO' WHEN C.CLIENTEEXENTO = 1 THEN 'SI' END, RTRIM(C.OBSERVACION) AS OBS, CONVERT(VARCHAR(10), C.FECHAINGRESO, 103) AS FECHAINGRESO " & _
              "FROM CLIENTES C LEFT OUTER JOIN ZONA Z ON C.CODZONA = Z.CODZONA LEFT OUTER JOIN PLANCUENTAS PC ON " & _
              "C.CODPLANCUENTA = PC.CODPLANCUENTA LEFT OUTER JOIN TIPOCLIENTE TC ON " & _
              "C.CODTIPOCLIENTE = TC.CODTIPOCLIENTE LEFT OUTER JOIN VENDEDOR V ON C.CODVENDEDOR = V.CODVENDEDOR LEFT OUTER JOIN COBRADOR CO ON " & _
              "C.CODCOBRADOR = CO.CODCOBRADOR LEFT OUTER JOIN EJECUTIVOCTA EC ON C.CODEJECUTIVOCTA = EC.CODEJECUTIVOCTA WHERE C.CODEMPRESA = " & empCodigo & " " & condiciones & " ORDER BY  "

        ' With tipo 1 the zone is sorted by its padded form, so zone '9' ('00009') comes before
        ' '10' ('00010'). Otherwise it is sorted as plain text, where '10' comes before '9'. orden
        ' is appended after the zone column, so it can be a direction or further sort keys
        ' beginning with a comma.
        If tipo = 1 Then
            sql &= " ORDENZONA " & orden & "  "
        Else
            sql &= " NUMZONA " & orden & " "
        End If

        ' The order inside the Try matters. The DataSet layout must be loaded before any rows are
        ' created, and the connection must be open before the reader runs.
        Try
            ' Loads the report layout from the file at direccion. The Detalle and Cabecera tables
            ' must exist afterwards, or the NewRow calls below fail and end in the Catch.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            ' Copies each result row into a new Detalle row, so the Detalle table holds one row
            ' per client in query order. The numbered Campo slots are the column names the report
            ' layout expects, and Campo15 is not filled here.
            While dr.Read()
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr.Item("NUMCLIENTE")
                row("Campo2") = dr.Item("NUMEROTOL")
                row("Campo3") = dr.Item("DESCLIENTE")
                row("Campo4") = dr.Item("DNI")
                row("Campo5") = dr.Item("RUC")
                row("Campo6") = dr.Item("DIRECCION")
                row("Campo7") = dr.Item("DESZONA")
                row("Campo8") = dr.Item("TELEFONO")
                row("Campo9") = dr.Item("CELULAR")
                row("Campo10") = dr.Item("FAX")
                row("Campo11") = dr.Item("MAIL")
                row("Campo12") = dr.Item("WEB")
                row("Campo13") = dr.Item("DESCOBRADOR")
                row("Campo14") = dr.Item("DESVENDEDOR")
                ' The credit limit goes into a numeric slot, not a text slot, because the layout
                ' keeps numbers in the NumeroN columns.
                row("Numero1") = dr.Item("LIMITECREDITO")
                row("Campo16") = dr.Item("OBS")
                row("Campo17") = dr.Item("NUMPLANCUENTA")
                row("Campo18") = dr.Item("DESPLANCUENTA")
                row("Campo19") = dr.Item("DESEJECUTIVO")
                row("Campo20") = dr.Item("FECHAINGRESO")
                row("Campo21") = dr.Item("NUMZONA")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' Exactly one header row is added, and only after every detail row has been read. If
            ' an error happens first, the returned DataSet has no header row.
            row = ds.Tables("Cabecera").NewRow
            ' Here the title flag goes in Numero2 and the detail flag in Numero1. In
            ' infRangoProducto the title goes in Numero1, so each report layout reads its own
            ' slots.
            row("Numero2") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = desdecliente
            row("Campo5") = hastacliente
            row("Campo3") = desdezona
            row("Campo6") = hastazona
            row("Campo4") = desdefecha
            row("Campo7") = hastafecha
            row("Campo8") = desdetipocli
            row("Campo9") = hastatipocli
            row("Campo10") = desdecobrador
            row("Campo11") = hastacobrador
            row("Campo12") = desdevendedor
            row("Campo13") = hastavendedor
            row("Numero1") = detalle
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            ' The error is shown to the user rather than rethrown, so the caller still receives
            ' ds, which may be partly filled.
            MsgBox(ex.ToString)

        Finally
            ' The connection is closed on both success and failure, because this runs in the
            ' Finally block.
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function


    ''' <summary>
    ''' Lists the company's vendor types as code and description, with tipo choosing numeric-style
    ''' or text ordering. The flow is the same as the other reports: clear, query, load the layout,
    ''' fill Detalle, then add a single Cabecera row.
    ''' </summary>
    Public Function infTipoVendedor(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""

        ' NUMERO pads the code to 5 characters with zeros only for sorting. The report itself
        ' receives the unpadded CODIGO.
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMTIPOVENDEDOR)))+LTRIM(RTRIM(NUMTIPOVENDEDOR)) AS NUMERO, RTRIM(NUMTIPOVENDEDOR) AS CODIGO, " & _
                 "RTRIM(DESTIPOVENDEDOR) AS DESCRIPCION FROM TIPOVENDEDOR WHERE CODEMPRESA = " & Me.empCodigo & " ORDER BY "

        ' With tipo 1, codes '2' and '10' sort as '00002' then '00010'. With any other value they
        ' sort as text, which puts '10' first.
        If tipo = 1 Then
            sql &= " NUMERO"
        Else
            sql &= " CODIGO"
        End If

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read()
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr.Item("CODIGO")
                row("Campo2") = dr.Item("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' This header carries only the company description, because this report takes no range
            ' arguments.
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

#Region "Producto"

    ''' <summary>
    ''' Builds the product listing. It queries the company's products with their classification,
    ''' tax, currency, status and discount data, then fills Detalle with one row per product and
    ''' Cabecera with every range bound and filter label. As in the client report, the bounds are
    ''' only echoed for display, and the filtering comes only from condiciones.
    ''' </summary>
    Public Function infRangoProducto(ByVal desdeproducto As String, ByVal hastaproducto As String, ByVal familia As String, ByVal desdefamilia As String, ByVal hastafamilia As String, ByVal linea As String, ByVal desdelinea As String, ByVal hastalinea As String, _
                                     ByVal rubro As String, ByVal desderubro As String, ByVal hastarubro As String, ByVal color As String, ByVal desdecolor As String, ByVal hastacolor As String, ByVal talle As String, ByVal desdetalle As String, ByVal hastatalle As String, ByVal desdeiva As String, ByVal hastaiva As String, ByVal desdemoneda As String, _
                                     ByVal hastamoneda As String, ByVal desdeestado As String, ByVal hastaestado As String, ByVal desdedescuento As String, ByVal hastadescuento As String, ByVal desdefechaingreso As String, ByVal hastafechaingreso As String, ByVal titulo As Byte, ByVal condiciones As String, ByVal orden As String, ByVal tipo As Byte) As DataSet


        ' Clearing is needed here too, because ds may still hold rows from whichever report was
        ' built last.
        ds.Clear()
        sql = ""

        ' Family, line, rubro, supplier, currency and IVA are INNER joined, so a product missing
        ' any of these is left out of the report. Color and talle are LEFT joined on their number
        ' plus the company column stored on the product. Missing IVA or discount percentages
        ' become 0, and missing descriptions become empty text.
        sql = " SELECT REPLICATE('0',25-LEN(RTRIM(P.CODIGOBARRA)))+LTRIM(RTRIM(P.CODIGOBARRA)) AS ORDENCODIGO, " & _
                " REPLICATE('0',5-LEN(RTRIM(F.NUMFAMILIA)))+LTRIM(RTRIM(F.NUMFAMILIA)) AS ORDENFAMILIA, " & _
                " REPLICATE('0',5-LEN(RTRIM(L.NUMLINEA)))+LTRIM(RTRIM(L.NUMLINEA)) AS ORDENLINEA, " & _
                " REPLICATE('0',5-LEN(RTRIM(R.NUMRUBRO)))+LTRIM(RTRIM(R.NUMRUBRO)) AS ORDENRUBRO, " & _
                " REPLICATE('0',5-LEN(RTRIM(C.NUMCOLOR)))+LTRIM(RTRIM(C.NUMCOLOR)) AS ORDENCOLOR, " & _
                " REPLICATE('0',5-LEN(RTRIM(T.NUMTALLE)))+LTRIM(RTRIM(T.NUMTALLE)) AS ORDENTALLE, " & _
                " REPLICATE('0',5-LEN(RTRIM(E.NUMESTADOPRODUCTO)))+LTRIM(RTRIM(E.NUMESTADOPRODUCTO)) AS ORDENESTADO, " & _
                " REPLICATE('0',5-LEN(RTRIM(D.NUMDESCUENTO)))+LTRIM(RTRIM(D.NUMDESCUENTO)) AS ORDENDESCUENTO, " & _
                " REPLICATE('0',5-LEN(RTRIM(I.NUMIVA)))+LTRIM(RTRIM(I.NUMIVA)) AS ORDENIVA, " & _
                " REPLICATE('0',5-LEN(RTRIM(M.NUMMONEDA)))+LTRIM(RTRIM(M.NUMMONEDA)) AS ORDENMONEDA, " & _
                " CONVERT(DATETIME, P.FECHAINGRESO) AS ORDENFECHAINGRESO, " & _
                " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
                " RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, ISNULL(RTRIM(F.DESFAMILIA), '') AS DESFAMILIA, " & _
                " RTRIM(L.NUMLINEA) AS NUMLINEA, ISNULL(RTRIM(L.DESLINEA), '') AS DESLINEA, " & _
                " RTRIM(R.NUMRUBRO) AS NUMRUBRO, ISNULL(RTRIM(R.DESRUBRO),'') AS DESRUBRO, " & _
                " RTRIM(C.NUMCOLOR) AS NUMCOLOR, RTRIM(T.NUMTALLE) AS NUMTALLE, RTRIM(I.NUMIVA) AS NUMIVA, " & _
                " ISNULL(RTRIM(C.DESCOLOR),'') AS COLOR, ISNULL(RTRIM(T.DESTALLE), '') AS TALLE, " & _
                " ISNULL(I.PORCENTAJEIVA, 0) AS IVA, " & _
                " RTRIM(M.NUMMONEDA) AS MONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
                " CASE P.PRODUCTOACTIVO WHEN 1 THEN 'Si' ELSE 'No' END AS ACTIVO, " & _
                " RTRIM(E.NUMESTADOPRODUCTO) AS NUMESTADO , RTRIM(E.DESESTADOPRODUCTO) AS DESESTADO, " & _
                " ISNULL(D.PORCENTAJEDESCUENTO, 0) AS DESCUENTO, RTRIM(D.NUMDESCUENTO) AS NUMDESCUENTO, " & _
                " CONVERT(VARCHAR(10), P.FECHAINGRESO, 103) AS FECHAINGRESO, " & _
                " RTRIM(P.CODIGOORIGINAL) AS ORIGINAL, " & _
                " LTRIM(RTRIM(PRO.APELLIDO)+' '+RTRIM(PRO.NOMBRE)) AS PROVEEDOR " & _
                " FROM PRODUCTOS P INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
                " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " & _
                " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " & _
                " INNER JOIN PROVEEDOR PRO ON P.CODPROVEEDOR = PRO.CODPROVEEDOR " & _
                " INNER JOIN MONEDA M ON P.CODMONEDA = M.CODMONEDA " & _
                " INNER JOIN IVA I ON P.CODIVA = I.CODIVA " & _
                " LEFT OUTER JOIN COLOR C ON P.NUMCOLOR = C.NUMCOLOR AND P.COL_CODEMPRESA = C.CODEMPRESA " & _
                " LEFT OUTER JOIN TALLE T ON P.NUMTALLE = T.NUMTALLE AND P.TAL_CODEMPRESA = T.CODEMPRESA " & _
                " LEFT OUTER JOIN DESCUENTOPRODUCTO D ON  P.CODDESCUENTO = D.CODDESCUENTO " & _
                " LEFT OUTER JOIN ESTADOPRODUCTO E ON P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO " & _
                " WHERE P.CODEMPRESA =  " & empCodigo & "  " & condiciones & "  ORDER BY  "

        ' The sort is always family, then line, then rubro. orden is appended after the rubro
        ' column only, so a direction there affects rubro alone, while family and line stay
        ' ascending.
        If tipo = 1 Then
            sql &= " ORDENFAMILIA, ORDENLINEA, ORDENRUBRO " & orden & " "
        Else
            sql &= " NUMFAMILIA, NUMLINEA, NUMRUBRO " & orden & " "
        End If
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            ' Besides the text slots, the IVA and discount percentages go to Numero2 and Numero3,
            ' which are the numeric slots the product layout reads.
            While dr.Read()
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr.Item("CODIGO")
                row("Campo2") = dr.Item("DESCRIPCION")
                row("Campo3") = dr.Item("NUMFAMILIA")
                row("Campo4") = dr.Item("DESFAMILIA")
                row("Campo5") = dr.Item("NUMLINEA")
                row("Campo6") = dr.Item("DESLINEA")
                row("Campo7") = dr.Item("NUMRUBRO")
                row("Campo8") = dr.Item("DESRUBRO")
                row("Campo9") = dr.Item("DESESTADO")
                row("Campo10") = dr.Item("ORIGINAL")
                row("Campo11") = dr.Item("FECHAINGRESO")
                row("Campo12") = dr.Item("PROVEEDOR")
                row("Campo13") = dr.Item("DESMONEDA")
                row("Campo14") = dr.Item("COLOR")
                row("Campo15") = dr.Item("TALLE")
                row("Campo16") = dr.Item("ACTIVO")
                row("Numero2") = dr.Item("IVA")
                row("Numero3") = dr.Item("DESCUENTO")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' The header holds the filter labels (familia, linea, rubro, color, talle) in addition
            ' to each desde/hasta pair. Those pairs use consecutive slots, so Campo5/Campo6 hold
            ' the product range, Campo7/Campo8 the family range, and so on up to the entry-date
            ' range in Campo25/Campo26.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = familia
            row("Campo3") = linea
            row("Campo4") = rubro
            row("Campo5") = desdeproducto
            row("Campo6") = hastaproducto
            row("Campo7") = desdefamilia
            row("Campo8") = hastafamilia
            row("Campo9") = desdelinea
            row("Campo10") = hastalinea
            row("Campo11") = desderubro
            row("Campo12") = hastarubro
            row("Campo13") = desdecolor
            row("Campo14") = hastacolor
            row("Campo15") = desdetalle
            row("Campo16") = hastatalle
            row("Campo17") = desdeiva
            row("Campo18") = hastaiva
            row("Campo19") = desdemoneda
            row("Campo20") = hastamoneda
            row("Campo21") = desdeestado
            row("Campo22") = hastaestado
            row("Campo23") = desdedescuento
            row("Campo24") = hastadescuento
            row("Campo25") = desdefechaingreso
            row("Campo26") = hastafechaingreso
            row("Campo27") = color
            row("Campo28") = talle
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function


#End Region

#Region "Sucursal"
    ''' <summary>
    ''' Lists, for each PC of the company, the voucher types configured on it, with the printer, the
    ''' two range values and the last value stored in DETPC. Unlike the other reports it takes no
    ''' tipo flag, and its sort order is fixed.
    ''' </summary>
    Public Function infRangoComprobante(ByVal desdesucursal As String, ByVal hastasucursal As String, ByVal desdeip As String, ByVal hastaip As String, ByVal condiciones As String) As DataSet

        ds.Clear()
        sql = ""

        sql = " SELECT REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS ORDENSUCURSAL, " & _
               " REPLICATE('0',30-LEN(RTRIM(PC.IP)))+LTRIM(RTRIM(PC.IP)) AS ORDENIP, " & _
               " RTRIM(PC.IP) AS IP, (RTRIM(PC.NOMBRE)+ ' - '+RTRIM(PC.DESCRIPCION)) AS NOMBREPC, " & _
               " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
               " ISNULL(D.CODCOMPROBANTE,0) AS CODCOMPROBANTE, RTRIM(T.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " & _
               " RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE, RTRIM(D.IMPRESORA) AS IMPRESORA, " & _
               " D.RANGO1, D.RANGO2, D.ULTIMO, D.CODSUCURSAL, D.IP " & _
               " FROM PC " & _
               " INNER JOIN SUCURSAL S ON PC.CODSUCURSAL = S.CODSUCURSAL " & _
               " INNER JOIN DETPC D ON PC.IP = D.IP AND PC.CODSUCURSAL = D.CODSUCURSAL AND PC.CODEMPRESA = D.CODEMPRESA " & _
               " INNER JOIN TIPOCOMPROBANTE T ON D.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
               " WHERE PC.CODEMPRESA = " & empCodigo & " " & condiciones & "  ORDER BY ORDENSUCURSAL, ORDENIP "

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read()
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr.Item("IP")
                row("Campo2") = dr.Item("NOMBREPC")
                row("Campo3") = dr.Item("DESSUCURSAL")
                row("Campo4") = dr.Item("DESCOMPROBANTE")
                row("Campo5") = dr.Item("IMPRESORA")
                ' RANGO1, RANGO2 and ULTIMO are copied raw into the numeric slots. They have no
                ' ISNULL wrapper, so a NULL arrives as DBNull.
                row("Numero1") = dr.Item("RANGO1")
                row("Numero2") = dr.Item("RANGO2")
                row("Numero3") = dr.Item("ULTIMO")
                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' The header echoes the branch and IP bounds next to the company description, for
            ' display only.
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
            row("Campo2") = desdesucursal
            row("Campo3") = hastasucursal
            row("Campo4") = desdeip
            row("Campo5") = hastaip
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds

    End Function
#End Region

#Region "TipoTransporte"

    ''' <summary>
    ''' Lists the company's transport types as code and description. It follows the same pattern as
    ''' infTipoVendedor, with tipo choosing between padded ordering and plain text ordering.
    ''' </summary>
    Public Function infTipoTransporte(ByVal tipo As Byte) As DataSet

        ds.Clear()
        sql = ""

        sql = " SELECT REPLICATE('0',5-LEN(RTRIM(NUMTRANSPORTE)))+LTRIM(RTRIM(NUMTRANSPORTE)) AS NUMERO, " & _
              " RTRIM(NUMTRANSPORTE) AS CODIGO, RTRIM(DESTRANSPORTE) AS DESCRIPCION FROM TIPOTRANSPORTE " & _
              " WHERE CODEMPRESA = " & Me.empCodigo & "  ORDER BY  "

        ' Only a tipo of exactly 1 selects the padded NUMERO order. Any other value sorts by the
        ' raw code text.
        If tipo = 1 Then
            sql &= " NUMERO"
        Else
            sql &= " CODIGO"
        End If
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            While dr.Read()
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr.Item("CODIGO")
                row("Campo2") = dr.Item("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' One header row carrying the company description is added after the detail loop, as
            ' in the other single-table lists.
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        ' The shared ds is returned whether the query succeeded or not. After an error it may hold
        ' only the layout and some detail rows.
        Return ds
    End Function

#End Region

End Class
