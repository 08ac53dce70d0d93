' Writes, changes, deletes and reads the per-company settings rows of the CONFIGURACION table.
' Insertar and Modificar take each setting as text, turn it into a SQL literal or NULL, and splice
' the results into one INSERT or UPDATE; Insertar computes the new key itself and returns it.
' DsRecorrerCodigo, DsRecorrerDescripcion and BuscarConfiguracion select by CODEMPRESA, and the
' last two fill in defaults and look up currency and account values. Each method gets its
' connection from ser.Abrir and closes it before returning, except BuscarConfiguracion, whose
' connection lives until its reader is closed.
Imports System.Data.SqlClient

Public Class Configuracion

    ''' <summary>
    ''' Source of connections. Every method calls Abrir and uses the result as an already open
    ''' connection. BuscarConfiguracion replaces this instance with a new one on each call.
    ''' </summary>
    Dim ser As New BD.ABD
    ''' <summary>
    ''' Only Insertar uses this. Its MaximoMas1 call on column CODCONFIGURACION of table
    ''' CONFIGURACION supplies the new row's key.
    ''' </summary>
    Dim max As New Funcion.Funcion
    ''' <summary>
    ''' These working objects are shared by all methods, and each method assigns them again before
    ''' using them, so they hold only the latest call's objects. A data set or reader returned to a
    ''' caller is the same object this field points to until the next call replaces the field.
    ''' </summary>
    Dim sql As String
    Dim cmd As SqlCommand
    Dim ds As DataSet
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim cnn As SqlConnection

    Dim codPlanes As Long
    ''' <summary>
    ''' strFecha holds the text form of fechaActual, which Insertar and Modificar write to FECGRA.
    ''' </summary>
    Dim strFecha As String
    Dim fecha As DateTime
    Dim fechaActual As DateTime

    'Para insertar datos en la tabla Configuracion
    Public Function Insertar(ByVal codConfiguracion As Long, _
                                 ByVal codigo_usuario As Integer, _
                                 ByVal codigo_empresa As Long, _
                                 ByVal canDecimalesImporte As String, _
                                 ByVal canDecimalesCantidad As String, _
                                 ByVal Moneda1 As String, _
                                 ByVal Moneda2 As String, _
                                 ByVal Producto1 As String, _
                                 ByVal Producto2 As String, _
                                 ByVal Producto3 As String, _
                                 ByVal CalcIva As String, _
                                 ByVal CalcDesc As String, _
                                 ByVal PorcenDesc As String, _
                                 ByVal ConCostopp As String, _
                                 ByVal Costuc As String, _
                                 ByVal Color1 As String, _
                                 ByVal Color2 As String, _
                                 ByVal Color3 As String, _
                                 ByVal Color4 As String, _
                                 ByVal Color5 As String, _
                                 ByVal Color6 As String, _
                                 ByVal Color7 As String, _
                                 ByVal Color8 As String, _
                                 ByVal Color9 As String, _
                                 ByVal Color10 As String, _
                                 ByVal Tamano1 As String, _
                                 ByVal Tamano2 As String, _
                                 ByVal Tamano3 As String, _
                                 ByVal Tamano4 As String, _
                                 ByVal Tamano5 As String, _
                                 ByVal Tamano6 As String, _
                                 ByVal FormatoFecha As String, _
                                 ByVal ConCompras As String, _
                                 ByVal ConVentas As String, _
                                 ByVal ConCaja As String, _
                                 ByVal ConCobros As String, _
                                 ByVal ConPagos As String, _
                                 ByVal ConBancos As String, _
                                 ByVal ConDevo As String, _
                                 ByVal ConTransfer As String, _
                                 ByVal ConAjuste As String, _
                                 ByVal ConTarje As String, _
                                 ByVal ConDebito As String, _
                                 ByVal ConCredito As String, _
                                 ByVal ConRetenPro As String, _
                                 ByVal ConRetenCli As String, _
                                 ByVal CueDifCamPago As String, _
                                 ByVal CueDifCamCobro As String) As Long
        ' Returns the key of the inserted row, or 0 when the conversions or the INSERT throw. The
        ' caller's codConfiguracion is always replaced by the computed key, so its incoming value
        ' never reaches the database. codigo_usuario and codigo_empresa are written as given.
        cnn = New SqlConnection
        cnn = ser.Abrir

        Try
            ' If the key lookup throws, the connection is closed here before rethrowing. The
            ' Finally that otherwise closes it belongs to the later Try and would never run.
            codConfiguracion = max.MaximoMas1("CODCONFIGURACION", "CONFIGURACION", cnn)
        Catch
            cnn.Close()
            Throw
        End Try

        ' A 0 from MaximoMas1 becomes 1, so the stored key is never 0. This also keeps every
        ' returned key distinct from the 0 that signals failure.
        If codConfiguracion = 0 Then
            codConfiguracion = 1
        End If

        'Insertando la fecha con fecha
        fechaActual = Now
        ' FECGRA text comes from an implicit Date-to-String conversion, so its layout follows the
        ' thread culture. It is embedded in quotes, and SQL Server must be able to read that
        ' layout as a date. This step, the connection and the key lookup all run outside the main Try, so
        ' their errors reach the caller instead of producing 0.
        strFecha = fechaActual

        ' From here on, each argument variable is overwritten with its SQL form (a quoted literal,
        ' a number or the word NULL), so it no longer holds the caller's value.
        Try
            ' Numeric settings use Val, which reads leading digits with '.' as the decimal point
            ' whatever the culture. Val("12abc") is 12 and Val("2,5") is 2. Anything that yields 0
            ' (empty, non-numeric or "0") is stored as NULL; PorcenDesc, a percentage, is read with
            ' the current culture instead. Str always writes '.' and puts a
            ' leading space before non-negative values, so Str(2.5) is " 2.5", which SQL accepts.
            If Val(canDecimalesImporte) = 0 Then
                canDecimalesImporte = "NULL"
            Else
                canDecimalesImporte = Str(Val(canDecimalesImporte))
            End If
            If Val(canDecimalesCantidad) = 0 Then
                canDecimalesCantidad = "NULL"
            Else
                canDecimalesCantidad = Str(Val(canDecimalesCantidad))
            End If
            ' Moneda1 and Moneda2 are stored as numbers, and the read queries match them against
            ' MONEDA.CODMONEDA. For example "abc" or "" gives Val 0 and is stored as NULL.
            If Val(Moneda1) = 0 Then
                Moneda1 = "NULL"
            Else
                Moneda1 = Str(Val(Moneda1))
            End If
            If Val(Moneda2) = 0 Then
                Moneda2 = "NULL"
            Else
                Moneda2 = Str(Val(Moneda2))
            End If
            ' Text settings become quoted literals with each single quote doubled, so Kit 'A' is
            ' written as 'Kit ''A'''. Only empty text becomes NULL, so a lone space is stored as a
            ' quoted space. A Nothing argument compares equal to "" in Visual Basic and also
            ' becomes NULL.
            If Producto1 = "" Then
                Producto1 = "NULL"
            Else
                Producto1 = "'" & Producto1.Replace("'", "''") & "'"
            End If
            If Producto2 = "" Then
                Producto2 = "NULL"
            Else
                Producto2 = "'" & Producto2.Replace("'", "''") & "'"
            End If
            If Producto3 = "" Then
                Producto3 = "NULL"
            Else
                Producto3 = "'" & Producto3.Replace("'", "''") & "'"
            End If
            ' CalcIva and CalcDesc follow the numeric rule, so 0 and empty text are both stored as
            ' NULL, and the read queries turn that NULL back into 0.
            If Val(CalcIva) = 0 Then
                CalcIva = "NULL"
            Else
                CalcIva = Str(Val(CalcIva))
            End If
            If Val(CalcDesc) = 0 Then
                CalcDesc = "NULL"
            Else
                CalcDesc = Str(Val(CalcDesc))
            End If
            ' The comparison with 0 converts the text implicitly. Non-numeric text such as "abc"
            ' therefore throws, the Catch returns 0, and nothing is inserted. Under a
            ' comma-decimal culture "5,5" passes and Str writes " 5.5".
            If PorcenDesc = "" OrElse PorcenDesc = 0 Then
                PorcenDesc = "NULL"
            Else
                PorcenDesc = Str(CDbl(PorcenDesc))
            End If
            ' ConCostopp and Costuc are written to the columns COSTOPP and COSTOUC.
            If Val(ConCostopp) = 0 Then
                ConCostopp = "NULL"
            Else
                ConCostopp = Str(Val(ConCostopp))
            End If
            If Val(Costuc) = 0 Then
                Costuc = "NULL"
            Else
                Costuc = Str(Val(Costuc))
            End If
            ' The ten colors follow the same quoting rule as the product texts and map one to one
            ' onto COLOR1 to COLOR10.
            If Color1 = "" Then
                Color1 = "NULL"
            Else
                Color1 = "'" & Color1.Replace("'", "''") & "'"
            End If
            If Color2 = "" Then
                Color2 = "NULL"
            Else
                Color2 = "'" & Color2.Replace("'", "''") & "'"
            End If
            If Color3 = "" Then
                Color3 = "NULL"
            Else
                Color3 = "'" & Color3.Replace("'", "''") & "'"
            End If
            If Color4 = "" Then
                Color4 = "NULL"
            Else
                Color4 = "'" & Color4.Replace("'", "''") & "'"
            End If

            If Color5 = "" Then
                Color5 = "NULL"
            Else
                Color5 = "'" & Color5.Replace("'", "''") & "'"
            End If
            If Color6 = "" Then
                Color6 = "NULL"
            Else
                Color6 = "'" & Color6.Replace("'", "''") & "'"
            End If
            If Color7 = "" Then
                Color7 = "NULL"
            Else
                Color7 = "'" & Color7.Replace("'", "''") & "'"
            End If
            If Color8 = "" Then
                Color8 = "NULL"
            Else
                Color8 = "'" & Color8.Replace("'", "''") & "'"
            End If
            If Color9 = "" Then
                Color9 = "NULL"
            Else
                Color9 = "'" & Color9.Replace("'", "''") & "'"
            End If
            If Color10 = "" Then
                Color10 = "NULL"
            Else
                Color10 = "'" & Color10.Replace("'", "''") & "'"
            End If
            ' Sizes are numbers. An empty or zero size is stored as NULL, which the read queries
            ' show as 8, so passing "0" reads back as 8, not 0.
            If Val(Tamano1) = 0 Then
                Tamano1 = "NULL"
            Else
                Tamano1 = Str(Val(Tamano1))
            End If
            If Val(Tamano2) = 0 Then
                Tamano2 = "NULL"
            Else
                Tamano2 = Str(Val(Tamano2))
            End If
            If Val(Tamano3) = 0 Then
                Tamano3 = "NULL"
            Else
                Tamano3 = Str(Val(Tamano3))
            End If
            If Val(Tamano4) = 0 Then
                Tamano4 = "NULL"
            Else
                Tamano4 = Str(Val(Tamano4))
            End If
            If Val(Tamano5) = 0 Then
                Tamano5 = "NULL"
            Else
                Tamano5 = Str(Val(Tamano5))
            End If
            If Val(Tamano6) = 0 Then
                Tamano6 = "NULL"
            Else
                Tamano6 = Str(Val(Tamano6))
            End If
            ' FormatoFecha is stored as quoted text only. This class does not use it to format
            ' FECGRA.
            If FormatoFecha = "" Then
                FormatoFecha = "NULL"
            Else
                FormatoFecha = "'" & FormatoFecha.Replace("'", "''") & "'"
            End If
            ' Settings from ConCompras onward follow the numeric rule. ConDebito and ConCredito
            ' are written to the columns CONNDEBITO and CONNCREDITO.
            If Val(ConCompras) = 0 Then

                ConCompras = "NULL"

            Else
                ConCompras = Str(Val(ConCompras))

            End If
            If Val(ConVentas) = 0 Then

                ConVentas = "NULL"

            Else
                ConVentas = Str(Val(ConVentas))

            End If
            If Val(ConCaja) = 0 Then

                ConCaja = "NULL"

            Else
                ConCaja = Str(Val(ConCaja))

            End If
            If Val(ConCobros) = 0 Then

                ConCobros = "NULL"

            Else
                ConCobros = Str(Val(ConCobros))

            End If
            If Val(ConPagos) = 0 Then

                ConPagos = "NULL"

            Else
                ConPagos = Str(Val(ConPagos))

            End If
            If Val(ConBancos) = 0 Then

                ConBancos = "NULL"

            Else
                ConBancos = Str(Val(ConBancos))

            End If
            If Val(ConDevo) = 0 Then

                ConDevo = "NULL"

            Else
                ConDevo = Str(Val(ConDevo))
            End If
            If Val(ConTransfer) = 0 Then

                ConTransfer = "NULL"

            Else
                ConTransfer = Str(Val(ConTransfer))

            End If
            If Val(ConAjuste) = 0 Then

                ConAjuste = "NULL"

            Else
                ConAjuste = Str(Val(ConAjuste))

            End If
            If Val(ConTarje) = 0 Then

                ConTarje = "NULL"

            Else
                ConTarje = Str(Val(ConTarje))

            End If
            If Val(ConDebito) = 0 Then

                ConDebito = "NULL"

            Else
                ConDebito = Str(Val(ConDebito))

            End If
            If Val(ConCredito) = 0 Then

                ConCredito = "NULL"

            Else
                ConCredito = Str(Val(ConCredito))

            End If
            If Val(ConRetenPro) = 0 Then

                ConRetenPro = "NULL"

            Else
                ConRetenPro = Str(Val(ConRetenPro))

            End If
            If Val(ConRetenCli) = 0 Then

                ConRetenCli = "NULL"

            Else
                ConRetenCli = Str(Val(ConRetenCli))

            End If

            ' These two numbers are matched against PLANCUENTAS.CODPLANCUENTA by the read queries.
            ' A 0 or empty value is stored as NULL and reads back as account code 0.
            If Val(CueDifCamPago) = 0 Then

                CueDifCamPago = "NULL"

            Else
                CueDifCamPago = Str(Val(CueDifCamPago))

            End If
            If Val(CueDifCamCobro) = 0 Then

                CueDifCamCobro = "NULL"

            Else
                CueDifCamCobro = Str(Val(CueDifCamCobro))

            End If

            sql = ""
            ' The column list and the VALUES list must stay in the same order, 49 entries each.
            ' Every setting is already a literal or NULL here. The key, user and company numbers
            ' are concatenated as plain digits, and FECGRA is the only value quoted in this
            ' statement.
            sql = "INSERT INTO CONFIGURACION(CODCONFIGURACION, CODUSUARIO, CODEMPRESA, CANDECIMALESIMPORTE, CANDECIMALESCANTIDAD, MONEDA1, MONEDA2, PRODUCTO1, PRODUCTO2, PRODUCTO3, CALCIVA, CALCDESC, PORCENDESC," & _
                 "COSTOPP, COSTOUC, COLOR1, COLOR2, COLOR3, COLOR4, COLOR5, COLOR6, COLOR7, COLOR8, COLOR9, COLOR10, TAMANO1, TAMANO2, TAMANO3, TAMANO4, TAMANO5, TAMANO6, FORMATOFECHA, FECGRA, CONCOMPRAS, CONVENTAS, CONCAJA, CONCOBROS, CONPAGOS, " & _
                  "CONBANCOS, CONDEVO, CONTRANSFER, CONAJUSTE, CONTARJE, CONNDEBITO, CONNCREDITO, CONRETENPRO, CONRETENCLI, CUEDIFCAMPAGO, CUEDIFCAMCOBRO) " & _
                "VALUES (" & codConfiguracion & ", " & codigo_usuario & ", " & codigo_empresa & ", " & canDecimalesImporte & ", " & canDecimalesCantidad & ", " & Moneda1 & ", " & _
                Moneda2 & ", " & Producto1 & ", " & Producto2 & "," & Producto3 & ", " & CalcIva & ", " & CalcDesc & ", " & PorcenDesc & ", " & _
                ConCostopp & ", " & Costuc & ", " & Color1 & ", " & Color2 & ", " & Color3 & ", " & Color4 & ", " & Color5 & ", " & Color6 & ", " & Color7 & ", " & Color8 & ", " & Color9 & ", " & Color10 & ", " & Tamano1 & ", " & _
                Tamano2 & ", " & Tamano3 & ", " & Tamano4 & ", " & Tamano5 & ", " & Tamano6 & ", " & FormatoFecha & ",'" & strFecha & "', " & ConCompras & ", " & ConVentas & ", " & ConCaja & ", " & ConCobros & ", " & ConPagos & ", " & ConBancos & ", " & ConDevo & ", " & _
                ConTransfer & ", " & ConAjuste & ", " & ConTarje & ", " & ConDebito & ", " & ConCredito & ", " & ConRetenPro & ", " & ConRetenCli & ", " & CueDifCamPago & ", " & CueDifCamCobro & ")"

            ' Any failure from here on also yields 0. The Finally closes the connection on both
            ' the success and the failure path.
            cmd = New SqlCommand(sql, cnn)
            cmd.ExecuteNonQuery()
            ' Set only after ExecuteNonQuery returns, so a non-zero result means the INSERT ran
            ' with this key.
            Insertar = codConfiguracion
        Catch
            Insertar = 0

        Finally
            cnn.Close()
        End Try

    End Function

    'Para eliminar datos en la tabla Configuracion
    Public Function Eliminar(ByVal valor_de_la_clave_primaria As String) As Boolean
        ' Returns True when the DELETE ran and False when it threw. The affected-row count is not
        ' checked, so a key that matches no row still returns True. The connection is opened
        ' before the Try, so an error there propagates instead of giving False.
        cnn = ser.Abrir
        sql = ""
        Try
            sql = "DELETE FROM CONFIGURACION WHERE CODCONFIGURACION = @codigo"
            cmd = New SqlCommand(sql, cnn)
            ' The key arrives as text and is trimmed before binding, so " 7 " is sent as "7". A
            ' Nothing argument makes Trim throw, and the Catch turns that into False.
            cmd.Parameters.AddWithValue("@codigo", valor_de_la_clave_primaria.Trim())
            cmd.ExecuteNonQuery()

            Eliminar = True
        Catch

            Eliminar = False

        Finally
            cnn.Close()
        End Try
    End Function

    'Para modificar datos en la tabla Configuracion
    Public Function Modificar(ByVal codConfiguracion As Long, _
                                 ByVal codigo_usuario As Integer, _
                                 ByVal codigo_empresa As Long, _
                                 ByVal canDecimalesImporte As String, _
                                 ByVal canDecimalesCantidad As String, _
                                 ByVal Moneda1 As String, _
                                 ByVal Moneda2 As String, _
                                 ByVal Producto1 As String, _
                                 ByVal Producto2 As String, _
                                 ByVal Producto3 As String, _
                                 ByVal CalcIva As String, _
                                 ByVal CalcDesc As String, _
                                 ByVal PorcenDesc As String, _
                                 ByVal ConCostopp As String, _
                                 ByVal Costuc As String, _
                                 ByVal Color1 As String, _
                                 ByVal Color2 As String, _
                                 ByVal Color3 As String, _
                                 ByVal Color4 As String, _
                                 ByVal Color5 As String, _
                                 ByVal Color6 As String, _
                                 ByVal Color7 As String, _
                                 ByVal Color8 As String, _
                                 ByVal Color9 As String, _
                                 ByVal Color10 As String, _
                                 ByVal Tamano1 As String, _
                                 ByVal Tamano2 As String, _
                                 ByVal Tamano3 As String, _
                                 ByVal Tamano4 As String, _
                                 ByVal Tamano5 As String, _
                                 ByVal Tamano6 As String, _
                                 ByVal FormatoFecha As String, _
                                 ByVal ConCompras As String, _
                                 ByVal ConVentas As String, _
                                 ByVal ConCaja As String, _
                                 ByVal ConCobros As String, _
                                 ByVal ConPagos As String, _
                                 ByVal ConBancos As String, _
                                 ByVal ConDevo As String, _
                                 ByVal ConTransfer As String, _
                                 ByVal ConAjuste As String, _
                                 ByVal ConTarje As String, _
                                 ByVal ConDebito As String, _
                                 ByVal ConCredito As String, _
                                 ByVal ConRetenPro As String, _
                                 ByVal ConRetenCli As String, _
                                 ByVal CueDifCamPago As String, _
                                 ByVal CueDifCamCobro As String) As Boolean
        ' Rewrites every setting of the row whose CODCONFIGURACION equals codConfiguracion and
        ' stamps FECGRA with the current time. Returns True when the UPDATE ran, even if no row
        ' matched, and False when a conversion or the statement threw. CODEMPRESA is not in the
        ' SET list, so the row keeps its company.
        cnn = New SqlConnection
        cnn = ser.Abrir

        'Insertando la fecha con la nueva hora 
        fechaActual = Now
        ' Same timestamp rule as in Insertar: the text layout follows the thread culture. This
        ' line runs outside Try.
        strFecha = fechaActual
        ' Conversions and the UPDATE share this Try. A bad argument therefore ends in False before
        ' the single UPDATE runs, leaving the row exactly as it was.
        Try
            ' Unlike Insertar, each non-empty numeric argument here is compared with 0 through an
            ' implicit String-to-Double conversion, so it must hold a number. Empty text is stored
            ' as NULL, as in Insertar. A non-numeric string throws, the Catch returns False, and
            ' nothing is updated. CDbl follows the
            ' current culture, so under a comma-decimal culture "2,5" becomes 2.5 and Str then
            ' writes " 2.5".
            If canDecimalesImporte = "" OrElse canDecimalesImporte = 0 Then
                canDecimalesImporte = "NULL"
            Else
                canDecimalesImporte = Str(CDbl(canDecimalesImporte))

            End If
            If canDecimalesCantidad = "" OrElse canDecimalesCantidad = 0 Then
                canDecimalesCantidad = "NULL"
            Else
                canDecimalesCantidad = Str(CDbl(canDecimalesCantidad))
            End If
            ' For example "3" becomes " 3", which the read queries look up in MONEDA.CODMONEDA.
            ' "0" or "" becomes NULL and reads back as an empty currency.
            If Moneda1 = "" OrElse Moneda1 = 0 Then
                Moneda1 = "NULL"
            Else
                Moneda1 = Str(CDbl(Moneda1))
            End If
            If Moneda2 = "" OrElse Moneda2 = 0 Then
                Moneda2 = "NULL"
            Else
                Moneda2 = Str(CDbl(Moneda2))
            End If
            ' Text arguments follow the same quoting and NULL rule as in Insertar, including
            ' Nothing being treated as empty.
            If Producto1 = "" Then
                Producto1 = "NULL"
            Else
                Producto1 = "'" & Producto1.Replace("'", "''") & "'"
            End If
            If Producto2 = "" Then
                Producto2 = "NULL"
            Else
                Producto2 = "'" & Producto2.Replace("'", "''") & "'"
            End If
            If Producto3 = "" Then
                Producto3 = "NULL"
            Else
                Producto3 = "'" & Producto3.Replace("'", "''") & "'"
            End If

            If CalcIva = "" OrElse CalcIva = 0 Then
                CalcIva = "NULL"
            Else
                CalcIva = Str(CDbl(CalcIva))
            End If
            If CalcDesc = "" OrElse CalcDesc = 0 Then
                CalcDesc = "NULL"
            Else
                CalcDesc = Str(CDbl(CalcDesc))
            End If
            If PorcenDesc = "" OrElse PorcenDesc = 0 Then
                PorcenDesc = "NULL"
            Else
                PorcenDesc = Str(CDbl(PorcenDesc))
            End If
            If ConCostopp = "" OrElse ConCostopp = 0 Then
                ConCostopp = "NULL"
            Else
                ConCostopp = Str(CDbl(ConCostopp))
            End If
            If Costuc = "" OrElse Costuc = 0 Then
                Costuc = "NULL"
            Else
                Costuc = Str(CDbl(Costuc))
            End If
            If Color1 = "" Then
                Color1 = "NULL"
            Else
                Color1 = "'" & Color1.Replace("'", "''") & "'"
            End If
            If Color2 = "" Then
                Color2 = "NULL"
            Else
                Color2 = "'" & Color2.Replace("'", "''") & "'"
            End If
            If Color3 = "" Then
                Color3 = "NULL"
            Else
                Color3 = "'" & Color3.Replace("'", "''") & "'"
            End If
            If Color4 = "" Then
                Color4 = "NULL"
            Else
                Color4 = "'" & Color4.Replace("'", "''") & "'"
            End If

            If Color5 = "" Then
                Color5 = "NULL"
            Else
                Color5 = "'" & Color5.Replace("'", "''") & "'"
            End If
            If Color6 = "" Then
                Color6 = "NULL"
            Else
                Color6 = "'" & Color6.Replace("'", "''") & "'"
            End If
            If Color7 = "" Then
                Color7 = "NULL"
            Else
                Color7 = "'" & Color7.Replace("'", "''") & "'"
            End If
            If Color8 = "" Then
                Color8 = "NULL"
            Else
                Color8 = "'" & Color8.Replace("'", "''") & "'"
            End If
            If Color9 = "" Then
                Color9 = "NULL"
            Else
                Color9 = "'" & Color9.Replace("'", "''") & "'"
            End If
            If Color10 = "" Then
                Color10 = "NULL"
            Else
                Color10 = "'" & Color10.Replace("'", "''") & "'"
            End If
            ' For example Tamano1 "12" passes both tests and becomes " 12". "0" compares equal to
            ' 0 and becomes NULL, which the read queries report as 8.
            If Tamano1 = "" OrElse Tamano1 = 0 Then
                Tamano1 = "NULL"
            Else
                Tamano1 = Str(CDbl(Tamano1))
            End If
            If Tamano2 = "" OrElse Tamano2 = 0 Then
                Tamano2 = "NULL"
            Else
                Tamano2 = Str(CDbl(Tamano2))
            End If
            If Tamano3 = "" OrElse Tamano3 = 0 Then
                Tamano3 = "NULL"
            Else
                Tamano3 = Str(CDbl(Tamano3))
            End If
            If Tamano4 = "" OrElse Tamano4 = 0 Then
                Tamano4 = "NULL"
            Else
                Tamano4 = Str(CDbl(Tamano4))
            End If

            If Tamano5 = "" OrElse Tamano5 = 0 Then
                Tamano5 = "NULL"
            Else
                Tamano5 = Str(CDbl(Tamano5))
            End If
            If Tamano6 = "" OrElse Tamano6 = 0 Then
                Tamano6 = "NULL"
            Else
                Tamano6 = Str(CDbl(Tamano6))
            End If

            If FormatoFecha = "" Then
                FormatoFecha = "NULL"
            Else
                FormatoFecha = "'" & FormatoFecha.Replace("'", "''") & "'"
            End If
            ' A ledger setting stored as NULL reads back as 0, so passing "" or "0" gives the same
            ' visible result.
            If ConCompras = "" OrElse ConCompras = 0 Then

                ConCompras = "NULL"

            Else
                ConCompras = Str(CDbl(ConCompras))

            End If
            If ConVentas = "" OrElse ConVentas = 0 Then

                ConVentas = "NULL"

            Else
                ConVentas = Str(CDbl(ConVentas))

            End If
            If ConCaja = "" OrElse ConCaja = 0 Then

                ConCaja = "NULL"

            Else
                ConCaja = Str(CDbl(ConCaja))

            End If
            If ConCobros = "" OrElse ConCobros = 0 Then

                ConCobros = "NULL"

            Else
                ConCobros = Str(CDbl(ConCobros))

            End If
            If ConPagos = "" OrElse ConPagos = 0 Then

                ConPagos = "NULL"

            Else
                ConPagos = Str(CDbl(ConPagos))

            End If
            If ConBancos = "" OrElse ConBancos = 0 Then

                ConBancos = "NULL"

            Else
                ConBancos = Str(CDbl(ConBancos))

            End If
            If ConDevo = "" OrElse ConDevo = 0 Then

                ConDevo = "NULL"

            Else
                ConDevo = Str(CDbl(ConDevo))

            End If
            If ConTransfer = "" OrElse ConTransfer = 0 Then

                ConTransfer = "NULL"

            Else
                ConTransfer = Str(CDbl(ConTransfer))

            End If
            If ConAjuste = "" OrElse ConAjuste = 0 Then

                ConAjuste = "NULL"

            Else
                ConAjuste = Str(CDbl(ConAjuste))

            End If
            If ConTarje = "" OrElse ConTarje = 0 Then

                ConTarje = "NULL"

            Else
                ConTarje = Str(CDbl(ConTarje))

            End If
            If ConDebito = "" OrElse ConDebito = 0 Then

                ConDebito = "NULL"

            Else
                ConDebito = Str(CDbl(ConDebito))

            End If
            If ConCredito = "" OrElse ConCredito = 0 Then

                ConCredito = "NULL"

            Else
                ConCredito = Str(CDbl(ConCredito))

            End If
            If ConRetenPro = "" OrElse ConRetenPro = 0 Then

                ConRetenPro = "NULL"

            Else
                ConRetenPro = Str(CDbl(ConRetenPro))

            End If
            If ConRetenCli = "" OrElse ConRetenCli = 0 Then

                ConRetenCli = "NULL"

            Else
                ConRetenCli = Str(CDbl(ConRetenCli))

            End If
            ' These two are converted last but appear before the CON columns in the SET list
            ' below. Order inside SET has no effect on the result.
            If CueDifCamPago = "" OrElse CueDifCamPago = 0 Then

                CueDifCamPago = "NULL"

            Else
                CueDifCamPago = Str(CDbl(CueDifCamPago))

            End If
            If CueDifCamCobro = "" OrElse CueDifCamCobro = 0 Then

                CueDifCamCobro = "NULL"

            Else
                CueDifCamCobro = Str(CDbl(CueDifCamCobro))

            End If

            sql = ""
            ' Each SET entry pairs a column with the literal prepared above, in an order different
            ' from the parameters. ConCostopp, Costuc, ConDebito and ConCredito go to COSTOPP,
            ' COSTOUC, CONNDEBITO and CONNCREDITO. The WHERE clause uses codConfiguracion as plain
            ' digits.
            sql = "UPDATE CONFIGURACION SET CODUSUARIO = " & codigo_usuario & ", " & _
            "CANDECIMALESIMPORTE = " & canDecimalesImporte & ", " & _
            "CANDECIMALESCANTIDAD = " & canDecimalesCantidad & ", " & _
            "MONEDA1  = " & Moneda1 & " , " & _
            " MONEDA2 = " & Moneda2 & " , " & _
            "PRODUCTO1  = " & Producto1 & ", " & _
            "PRODUCTO2 = " & Producto2 & " , " & _
             "PRODUCTO3 = " & Producto3 & ", " & _
            "CALCIVA = " & CalcIva & ", " & _
            "CALCDESC = " & CalcDesc & " , " & _
             "PORCENDESC = " & PorcenDesc & ", " & _
            "COSTOPP = " & ConCostopp & ", " & _
            "COSTOUC = " & Costuc & " , " & _
            "COLOR1 = " & Color1 & ", " & _
            "COLOR2 = " & Color2 & ", " & _
            "COLOR3 = " & Color3 & ", " & _
            "COLOR4 = " & Color4 & ", " & _
            "COLOR5 = " & Color5 & ", " & _
            "COLOR6 = " & Color6 & ", " & _
            "COLOR7 = " & Color7 & ", " & _
            "COLOR8 = " & Color8 & ", " & _
            "COLOR9 = " & Color9 & ", " & _
            "COLOR10 = " & Color10 & " , " & _
            "TAMANO1 = " & Tamano1 & ", " & _
            "TAMANO2 = " & Tamano2 & ", " & _
            "TAMANO3 = " & Tamano3 & ", " & _
            "TAMANO4 = " & Tamano4 & ", " & _
            "TAMANO5 = " & Tamano5 & ", " & _
            "TAMANO6 =" & Tamano6 & ", " & _
            "FORMATOFECHA = " & FormatoFecha & ", " & _
            "FECGRA = '" & strFecha & "', " & _
            "CUEDIFCAMPAGO = " & CueDifCamPago & ", " & _
            "CUEDIFCAMCOBRO = " & CueDifCamCobro & ", " & _
            "CONCOMPRAS = " & ConCompras & " , " & _
            "CONVENTAS = " & ConVentas & ", " & _
            "CONCAJA = " & ConCaja & ", " & _
            "CONCOBROS = " & ConCobros & ", " & _
            "CONPAGOS = " & ConPagos & ", " & _
            "CONBANCOS = " & ConBancos & ", " & _
            "CONDEVO = " & ConDevo & ", " & _
            "CONTRANSFER = " & ConTransfer & " , " & _
            "CONAJUSTE = " & ConAjuste & ", " & _
             "CONTARJE = " & ConTarje & ", " & _
             "CONNDEBITO = " & ConDebito & ", " & _
             "CONNCREDITO = " & ConCredito & ", " & _
             "CONRETENPRO = " & ConRetenPro & ", " & _
             "CONRETENCLI = " & ConRetenCli & " " & _
            "WHERE CODCONFIGURACION = " & codConfiguracion & ""

            ' An exception here or from the conversions above lands in the Catch. The Finally then
            ' closes the connection on both paths.
            cmd = New SqlCommand(sql, cnn)
            cmd.ExecuteNonQuery()

            Modificar = True

        Catch

            Modificar = False

        Finally
            cnn.Close()
        End Try
    End Function

    'Para recorrer el codigo en la tabla CONFIGURACION
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataSet

        ' Returns one row per configuration of the company: none if there is none, and several if
        ' several exist. There is no Catch, so errors reach the caller.
        cnn = New SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        ' codigo_empresa is a Long and is concatenated as plain digits, so 12 gives WHERE
        ' CODEMPRESA = 12.
        da = New SqlDataAdapter("SELECT CODCONFIGURACION FROM CONFIGURACION WHERE CODEMPRESA = " & codigo_empresa & "", cnn)
        ds = New DataSet
        Try
            ' The connection is already open, so Fill uses it and leaves it open. The Finally
            ' closes it whether Fill succeeds or throws.
            da.Fill(ds)
        Finally
            cnn.Close()
        End Try
        ' The data set holds one table, which Fill names Table by default, with the single
        ' CODCONFIGURACION column.
        Return ds
    End Function

    ''' <summary>
    ''' Loads every configuration row of the company into one data set, with defaults for NULL
    ''' settings and looked-up currency and account values. The connection is closed on both the
    ''' success and the failure path.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long, ByVal codigo_empresa As Long) As DataSet

        Try
            cnn = New SqlConnection
            cnn = ser.Abrir()
            da = New SqlDataAdapter
            ' MONEDA1 and MONEDA2 come back as MONEDA.NUMMONEDA of the matching CODMONEDA, not as
            ' the stored code, and are empty when no currency matches. Each exchange-difference
            ' account yields three columns: its code (0 if no PLANCUENTAS row matches), its
            ' NUMPLANCUENTA (0 if none) and its DESPLANCUENTA (empty if none).
            sql = ""
            ' ISNULL supplies defaults before RTRIM: numeric settings fall back to 0, sizes to 8,
            ' and texts to a single space that RTRIM turns into an empty string. RTRIM also turns
            ' numbers into character data, so most columns reach the data set as strings.
            ' CANDECIMALESCANTIDAD has no RTRIM and keeps its column type.
            sql = "SELECT C.CODCONFIGURACION, C.CODEMPRESA, rtrim(isnull(C.CANDECIMALESIMPORTE,0)) as CANDECIMALESIMPORTE , " & _
            "isnull(C.CANDECIMALESCANTIDAD, 0) as CANDECIMALESCANTIDAD,  " & _
            "rtrim(isnull(C.PRODUCTO1, ' ')) as PRODUCTO1, rtrim(isnull(C.PRODUCTO2, ' ')) as PRODUCTO2, rtrim(isnull(C.PRODUCTO3, ' ')) as PRODUCTO3,  " & _
            "rtrim(isnull((SELECT RTRIM(M.NUMMONEDA) AS MONEDA11 FROM MONEDA M WHERE C.MONEDA1 = M.CODMONEDA), ' ')) AS MONEDA1,  " & _
            "rtrim(isnull((SELECT RTRIM(M.NUMMONEDA) AS MONEDA11 FROM MONEDA M WHERE C.MONEDA1 = M.CODMONEDA), ' ')) AS MONEDA1,  " & _
            "rtrim(isnull((SELECT RTRIM(M.NUMMONEDA) AS MONEDA12 FROM MONEDA M WHERE C.MONEDA2 = M.CODMONEDA), ' ')) AS MONEDA2,  " & _
            "rtrim(isnull(C.CALCIVA, 0)) as CALCIVA, rtrim(isnull(C. CALCDESC, 0)) as CALCDESC, " & _
            "rtrim(isnull(C.PORCENDESC, 0 )) as PORCENDESC,   rtrim(isnull(C.COSTOPP, 0)) as COSTOPP, rtrim(isnull(C.COSTOUC, 0)) as COSTOUC, rtrim(isnull(C.COLOR1, ' ')) as COLOR1,  " & _
            "rtrim(isnull(C.COLOR2, ' ')) as COLOR2, rtrim(isnull(C.COLOR3, ' ')) as COLOR3, rtrim(isnull(C.COLOR4, ' ')) as COLOR4,  " & _
            "rtrim(isnull(C.COLOR5, ' ')) as COLOR5, rtrim(isnull(C.COLOR6, ' ')) as COLOR6, rtrim(isnull(C.COLOR7, ' ')) as COLOR7, " & _
            "rtrim(isnull(C.COLOR8, ' ')) as COLOR8, rtrim(isnull(C.COLOR9, ' ')) as COLOR9, rtrim(isnull(C.COLOR10, ' ')) as COLOR10,  " & _
            "rtrim(isnull(C.TAMANO1, 8)) as TAMANO1, rtrim(isnull(C.TAMANO2, 8)) as TAMANO2, rtrim(isnull(C.TAMANO3, 8)) as TAMANO3, rtrim(isnull(C.TAMANO4, 8)) as TAMANO4, rtrim(isnull(C.TAMANO5, 8)) as TAMANO5, rtrim(isnull(C.TAMANO6, 8)) as TAMANO6, " & _
            "rtrim(isnull(C.FORMATOFECHA, ' ')) as FORMATOFECHA, rtrim(isnull(C.CONCOMPRAS, 0)) as CONCOMPRAS, rtrim(isnull(C.CONVENTAS, 0)) as CONVENTAS,  " & _
            "rtrim(isnull(C.CONCAJA, 0)) as CONCAJA, rtrim(isnull(C.CONCOBROS, 0)) as CONCOBROS, rtrim(isnull(C.CONPAGOS, 0)) as CONPAGOS, " & _
            "rtrim(isnull(C.CONBANCOS, 0)) as CONBANCOS, rtrim(isnull(C.CONDEVO, 0)) as CONDEVO, rtrim(isnull(C.CONTRANSFER, 0)) as CONTRANSFER, rtrim(isnull(C.CONAJUSTE, 0)) as CONAJUSTE, rtrim(isnull(C.CONTARJE, 0)) as CONTARJE, " & _
            "rtrim(isnull(C.CONNDEBITO, 0)) as CONNDEBITO, rtrim(isnull(C.CONNCREDITO, 0)) AS CONNCREDITO, rtrim(isnull(C.CONRETENPRO, 0)) AS CONRETENPRO, " & _
            "rtrim(isnull(C.CONRETENCLI, 0)) AS CONRETENCLI,  " & _
            "rtrim(isnull((SELECT RTRIM(PLA.CODPLANCUENTA) AS CodCuenta1 FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMPAGO = PLA.CODPLANCUENTA), 0))  AS CUEDIFCAMPAGO,   " & _
            "rtrim(isnull((SELECT RTRIM(PLA.NUMPLANCUENTA) AS Cuenta1 FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMPAGO = PLA.CODPLANCUENTA), 0))  AS NUMDIFCAMPAGO,  " & _
            "rtrim(isnull((SELECT RTRIM(PLA.DESPLANCUENTA) AS Descripcion FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMPAGO = PLA.CODPLANCUENTA), ' '))  AS DesDIFCAMPAGO,  " & _
             "rtrim(isnull((SELECT RTRIM(PLA.CODPLANCUENTA) AS Cuenta3 FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMCOBRO = PLA.CODPLANCUENTA), 0)) AS CUEDIFCAMCOBRO, " & _
             "rtrim(isnull((SELECT RTRIM(PLA.NUMPLANCUENTA) AS Cuenta3 FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMCOBRO = PLA.CODPLANCUENTA), 0)) AS NUMDIFCAMCOBRO, " & _
             "rtrim(isnull((SELECT RTRIM(PLA.DESPLANCUENTA) AS Descripcion FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMCOBRO = PLA.CODPLANCUENTA), ' '))  AS DesDIFCAMCOBRO   " & _
            "FROM CONFIGURACION C WHERE C.CODEMPRESA = " & codigo_empresa & ""


            da = New SqlDataAdapter(sql, cnn)
            ds = New DataSet
            ' The connection was opened before Fill, so Fill leaves it open. It is closed
            ' explicitly before the data set is returned.
            da.Fill(ds)

            cnn.Close()
            Return ds
        Catch
            ' After this Catch the function ends without a Return, so on any failure the caller
            ' receives Nothing instead of an exception.
            cnn.Close()
        End Try

    End Function
    ''' <summary>
    ''' Runs the same SELECT as DsRecorrerDescripcion, with the same defaults and lookups, but
    ''' returns a forward-only reader instead of a filled data set. The caller reads the rows and
    ''' must close the reader, which is what releases the connection.
    ''' </summary>
    Public Function BuscarConfiguracion(ByVal Codigo_Empresa As Long) As SqlDataReader
        ' A fresh ABD replaces the shared ser field before the connection is opened.
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        ' This text matches the query in DsRecorrerDescripcion column for column, so both results
        ' carry the same names, defaults and lookups. A change to one query has to be repeated in
        ' the other to keep them aligned.
        sql = "SELECT C.CODCONFIGURACION, C.CODEMPRESA, rtrim(isnull(C.CANDECIMALESIMPORTE,0)) as CANDECIMALESIMPORTE , " & _
                    "isnull(C.CANDECIMALESCANTIDAD, 0) as CANDECIMALESCANTIDAD,  " & _
                    "rtrim(isnull(C.PRODUCTO1, ' ')) as PRODUCTO1, rtrim(isnull(C.PRODUCTO2, ' ')) as PRODUCTO2, " & _
                    "rtrim(isnull(C.PRODUCTO3, ' ')) as PRODUCTO3,  " & _
                    "rtrim(isnull((SELECT RTRIM(M.NUMMONEDA) AS MONEDA11 FROM MONEDA M WHERE C.MONEDA1 = M.CODMONEDA), ' ')) AS MONEDA1,  " & _
                    "rtrim(isnull((SELECT RTRIM(M.NUMMONEDA) AS MONEDA11 FROM MONEDA M WHERE C.MONEDA1 = M.CODMONEDA), ' ')) AS MONEDA1,  " & _
                    "rtrim(isnull((SELECT RTRIM(M.NUMMONEDA) AS MONEDA12 FROM MONEDA M WHERE C.MONEDA2 = M.CODMONEDA), ' ')) AS MONEDA2,  " & _
                    "rtrim(isnull(C.CALCIVA, 0)) as CALCIVA, rtrim(isnull(C. CALCDESC, 0)) as CALCDESC, " & _
                    "rtrim(isnull(C.PORCENDESC, 0 )) as PORCENDESC,   rtrim(isnull(C.COSTOPP, 0)) as COSTOPP, rtrim(isnull(C.COSTOUC, 0)) as COSTOUC, rtrim(isnull(C.COLOR1, ' ')) as COLOR1,  " & _
                    "rtrim(isnull(C.COLOR2, ' ')) as COLOR2, rtrim(isnull(C.COLOR3, ' ')) as COLOR3, rtrim(isnull(C.COLOR4, ' ')) as COLOR4,  " & _
                    "rtrim(isnull(C.COLOR5, ' ')) as COLOR5, rtrim(isnull(C.COLOR6, ' ')) as COLOR6, rtrim(isnull(C.COLOR7, ' ')) as COLOR7, rtrim(isnull(C.COLOR8, ' ')) as COLOR8, rtrim(isnull(C.COLOR9, ' ')) as COLOR9, rtrim(isnull(C.COLOR10, ' ')) as COLOR10,  " & _
                    "rtrim(isnull(C.TAMANO1, 8)) as TAMANO1, rtrim(isnull(C.TAMANO2, 8)) as TAMANO2, rtrim(isnull(C.TAMANO3, 8)) as TAMANO3, rtrim(isnull(C.TAMANO4, 8)) as TAMANO4, rtrim(isnull(C.TAMANO5, 8)) as TAMANO5, rtrim(isnull(C.TAMANO6, 8)) as TAMANO6, " & _
                    "rtrim(isnull(C.FORMATOFECHA, ' ')) as FORMATOFECHA, rtrim(isnull(C.CONCOMPRAS, 0)) as CONCOMPRAS, rtrim(isnull(C.CONVENTAS, 0)) as CONVENTAS,  " & _
                    "rtrim(isnull(C.CONCAJA, 0)) as CONCAJA, rtrim(isnull(C.CONCOBROS, 0)) as CONCOBROS, rtrim(isnull(C.CONPAGOS, 0)) as CONPAGOS, rtrim(isnull(C.CONBANCOS, 0)) as CONBANCOS, rtrim(isnull(C.CONDEVO, 0)) as CONDEVO, rtrim(isnull(C.CONTRANSFER, 0)) as CONTRANSFER, rtrim(isnull(C.CONAJUSTE, 0)) as CONAJUSTE, rtrim(isnull(C.CONTARJE, 0)) as CONTARJE, rtrim(isnull(C.CONNDEBITO, 0)) as CONNDEBITO, rtrim(isnull(C.CONNCREDITO, 0)) AS CONNCREDITO, rtrim(isnull(C.CONRETENPRO, 0)) AS CONRETENPRO, rtrim(isnull(C.CONRETENCLI, 0)) AS CONRETENCLI,  " & _
                    "rtrim(isnull((SELECT RTRIM(PLA.CODPLANCUENTA) AS CodCuenta1 FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMPAGO = PLA.CODPLANCUENTA), 0))  AS CUEDIFCAMPAGO,   " & _
                    "rtrim(isnull((SELECT RTRIM(PLA.NUMPLANCUENTA) AS Cuenta1 FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMPAGO = PLA.CODPLANCUENTA), 0))  AS NUMDIFCAMPAGO,  " & _
                    "rtrim(isnull((SELECT RTRIM(PLA.DESPLANCUENTA) AS Descripcion FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMPAGO = PLA.CODPLANCUENTA), ' '))  AS DesDIFCAMPAGO,  " & _
                     "rtrim(isnull((SELECT RTRIM(PLA.CODPLANCUENTA) AS Cuenta3 FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMCOBRO = PLA.CODPLANCUENTA), 0)) AS CUEDIFCAMCOBRO, rtrim(isnull((SELECT RTRIM(PLA.NUMPLANCUENTA) AS Cuenta3 FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMCOBRO = PLA.CODPLANCUENTA), 0)) AS NUMDIFCAMCOBRO, " & _
                      "rtrim(isnull((SELECT RTRIM(PLA.DESPLANCUENTA) AS Descripcion FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMCOBRO = PLA.CODPLANCUENTA), ' '))  AS DesDIFCAMCOBRO   " & _
            "FROM CONFIGURACION C WHERE C.CODEMPRESA = " & Codigo_Empresa & ""

        Try
            cmd = New SqlCommand(sql, cnn)
            ' CommandBehavior.CloseConnection is passed, so closing the reader also closes the
            ' connection.
            dr = cmd.ExecuteReader(System.Data.CommandBehavior.CloseConnection)
            ' The returned reader is also kept in the shared dr field. A later call replaces the
            ' field but does not close a reader already handed out.
            BuscarConfiguracion = dr
        Catch
            ' If ExecuteReader throws, no reader owns the connection yet, so it is closed here
            ' before the exception is rethrown to the caller.
            cnn.Close()
            Throw
        Finally
        End Try
    End Function

End Class
