#Region "Imports"
Imports BD.ABD
Imports System.Data.SqlClient
Imports Funcion.Funcion
#End Region

Public Class Usuario
#Region "Definicion de Variables"
    Private ser As New BD.ABD
    Private sentFuncion As New Funcion.Funcion
    Private sql As String
    Private cmd As System.Data.SqlClient.SqlCommand
    Private ds As DataSet
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    Private cnn As SqlConnection
    ''' <summary>
    ''' Code chosen for the next user by Insertar. It is read before the transaction starts and is
    ''' returned to the caller on success.
    ''' </summary>
    Private tempUsuario As Long
    Private myTrans As SqlTransaction
    ''' <summary>
    ''' Text written as FECGRA by Insertar, Modificar and InsertarModulosUsuario. It is filled from
    ''' b by implicit Date-to-String conversion, so its layout follows the current culture rather
    ''' than formato.
    ''' </summary>
    Private strFecha As String
    ''' <summary>
    ''' es-PY culture used only to parse the text form of Now back into b.
    ''' </summary>
    Private formato As New System.Globalization.CultureInfo("es-PY", True)
    Private fecha As Date
    Private b As Date
#End Region
    Public Function Insertar(ByVal Codigo_De_Empresa As Long, ByVal Descripcion_De_Usuario As String, _
                             ByVal Contraseña As String, ByVal Nivel As Integer, _
                             ByVal Usuario_De_Grabación As String) As Long

        ' The new SqlConnection is discarded at once; the connection from Abrir is used instead.
        ' That connection must already be open, or BeginTransaction below throws.
        cnn = New SqlConnection
        cnn = ser.Abrir()
        ' This local cmd hides the cmd field, and the local myTrans below hides that field too, so
        ' the transaction work never touches shared state.
        Dim cmd As SqlCommand = cnn.CreateCommand
        ' Now is first turned into text by the current culture, and that text is then parsed with
        ' the es-PY rules. strFecha then holds b as text and is quoted straight into the SQL.
        b = DateTime.Parse((Now), formato)
        strFecha = b
        ' Taken outside the transaction, from the value MaximoMas1 returns for CODUSUARIO. If it
        ' returns 0, the user gets code 1 instead, so code 0 is never inserted.
        tempUsuario = sentFuncion.MaximoMas1("CODUSUARIO", "USUARIO", cnn)
        If tempUsuario = 0 Then
            tempUsuario = 1
        End If
        Dim myTrans As SqlTransaction
        ' The name given here is the one Rollback uses in the Catch block; the two strings must
        ' stay identical.
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarUsuario")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Numbers are concatenated into the SQL text, while the three strings go in as
            ' parameters. If(x, "") turns Nothing into an empty string, so AddWithValue always
            ' gets a value.
            sql = "INSERT INTO USUARIO(CODUSUARIO, CODEMPRESA, DESUSUARIO, PASSUSUARIO, " & _
            "NIVELCUENTA, USUGRA, FECGRA) " & _
            " VALUES (" & tempUsuario & ", " & Codigo_De_Empresa & ", @DESUSUARIO" & _
             ", @PASSUSUARIO, " & Nivel & ", @USUGRA, '" & strFecha & "')"
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@DESUSUARIO", If(Descripcion_De_Usuario, ""))
            cmd.Parameters.AddWithValue("@PASSUSUARIO", If(Contraseña, ""))
            cmd.Parameters.AddWithValue("@USUGRA", If(Usuario_De_Grabación, ""))
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            ' The new code is returned only after Commit. Because codes start at 1, a result of 0
            ' can only mean failure.
            Return tempUsuario
        Catch e As Exception
            Try
                myTrans.Rollback("InsertarUsuario")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return 0
                End If
            End Try
            Return 0
        Finally
            ' Runs on every path, including the Return statements inside Try, so the connection is
            ' always handed back to Cerrar.
            ser.Cerrar(cnn)
        End Try
    End Function
    ''' <summary>
    ''' Deletes the row that matches both company and user. It returns True once the statement
    ''' commits, even when no row matched, because the row count from ExecuteNonQuery is not
    ''' checked.
    ''' </summary>
    Public Function Eliminar(ByVal Codigo_De_Usuario As Long, ByVal Codigo_De_Empresa As Long) As Boolean
        cnn = New System.Data.SqlClient.SqlConnection
        cnn = ser.Abrir()
        Dim cmd As SqlCommand = cnn.CreateCommand
        b = DateTime.Parse((Now), formato)
        strFecha = b
        Dim myTrans As SqlTransaction
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarUsuario")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM USUARIO WHERE CODEMPRESA = " & Codigo_De_Empresa & _
            " AND CODUSUARIO = " & Codigo_De_Usuario & ""

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch e As Exception
            Try
                myTrans.Rollback("EliminarUsuario")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function
    ''' <summary>
    ''' Unlike Insertar, this method receives the recording user as a Long and puts it unquoted into
    ''' USUGRA. Description and password go in as parameters. It returns True once the statement
    ''' commits, even if no row matched.
    ''' </summary>
    Public Function Modificar(ByVal Codigo_De_Usuario As Long, _
                              ByVal Codigo_De_Empresa As Long, ByVal Descripcion_De_Usuario As String, _
                              ByVal Contrasena As String, ByVal Nivel As Integer, _
                              ByVal Usuario_De_Grabacion As Long) As Boolean


        cnn = New System.Data.SqlClient.SqlConnection
        cnn = ser.Abrir()
        Dim cmd As SqlCommand = cnn.CreateCommand

        b = DateTime.Parse((Now), formato)
        strFecha = b

        Dim myTrans As SqlTransaction
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarUsuario")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' FECGRA is overwritten with the current time on every update, using the same quoted
            ' strFecha text as Insertar.
            sql = "UPDATE USUARIO SET DESUSUARIO = @DESUSUARIO" & _
            ", PASSUSUARIO = @PASSUSUARIO, NIVELCUENTA = " & Nivel & _
            ", USUGRA = " & Usuario_De_Grabacion & ", FECGRA = '" & strFecha & _
            "' WHERE CODEMPRESA  = " & Codigo_De_Empresa & _
            " AND CODUSUARIO = " & Codigo_De_Usuario & ""

            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@DESUSUARIO", If(Descripcion_De_Usuario, ""))
            cmd.Parameters.AddWithValue("@PASSUSUARIO", If(Contrasena, ""))
            cmd.ExecuteNonQuery()
            myTrans.Commit()

            Return True
        Catch e As Exception
            Try
                myTrans.Rollback("ModificarUsuario")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(cnn)
        End Try

    End Function
    ''' <summary>
    ''' Returns the user codes of one company. da.Fill puts the rows into a table named "Table",
    ''' which is ds.Tables(0).
    ''' </summary>
    Public Function DsRecorrerUsuario(ByVal Codigo_De_Empresa As Long) As DataSet
        cnn = New System.Data.SqlClient.SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        sql = ""
        sql = "SELECT CODUSUARIO FROM USUARIO WHERE CODEMPRESA = " & Codigo_De_Empresa & ""
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)
        Return ds
    End Function
    ''' <summary>
    ''' Filters by user code alone, with no company condition. RTRIM strips trailing spaces and also
    ''' turns NIVELCUENTA into text, so callers read it as a string.
    ''' </summary>
    Public Function DsRecorrerUsuarioDescripcion(ByVal Codigo_De_Usuario As Long) As DataSet
        cnn = New System.Data.SqlClient.SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        sql = ""
        sql = "SELECT RTRIM(U.DESUSUARIO) AS DESUSUARIO, RTRIM(U.PASSUSUARIO) AS PASSUSUARIO, " & _
        "RTRIM(U.NIVELCUENTA)AS NIVELCUENTA " & _
        "FROM USUARIO U " & _
        "WHERE U.CODUSUARIO = " & Codigo_De_Usuario & " ORDER BY DESUSUARIO"
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)
        Return ds
    End Function
    ''' <summary>
    ''' Lists every system of a company, sorted by the trimmed NUMSISTEMAS text, so the order is
    ''' alphabetical: "10" sorts before "9".
    ''' </summary>
    Public Function DsRecorrerSistemas(ByVal Codigo_De_Empresa As Long) As DataSet
        cnn = New System.Data.SqlClient.SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        sql = ""
        sql = "SELECT CODSISTEMAS, RTRIM(NUMSISTEMAS) AS NUMSISTEMAS, RTRIM(DESSISTEMAS) AS " & _
            "DESSISTEMAS FROM SISTEMAS WHERE  CODEMPRESA = " & Codigo_De_Empresa & _
            " ORDER BY NUMSISTEMAS "
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)
        Return ds
    End Function
    ''' <summary>
    ''' Same columns as DsRecorrerSistemas, narrowed to one system code, so the table holds at most
    ''' the rows for that code.
    ''' </summary>
    Public Function DsRecorrerSistemas1(ByVal Codigo_De_Empresa As Long, ByVal Codigo_Sistema As Long) As DataSet
        cnn = New System.Data.SqlClient.SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        sql = ""
        sql = "SELECT CODSISTEMAS, RTRIM(NUMSISTEMAS) AS NUMSISTEMAS, RTRIM(DESSISTEMAS) AS " & _
            "DESSISTEMAS FROM SISTEMAS WHERE  CODEMPRESA = " & Codigo_De_Empresa & _
            " AND CODSISTEMAS = " & Codigo_Sistema & " ORDER BY NUMSISTEMAS "
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)
        Return ds
    End Function
    ''' <summary>
    ''' Trimmed module codes and descriptions for one system of one company, with no ORDER BY, so
    ''' row order is whatever the server returns.
    ''' </summary>
    Public Function DsRecorrerModulos(ByVal Codigo_De_Sistemas As Long, ByVal Codigo_De_Empresa As Long) As DataSet
        cnn = New System.Data.SqlClient.SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        sql = ""
        sql = "SELECT RTRIM(CODMODULO) As CODMODULO, " & _
        "RTRIM(DESMODULO) AS DESMODULO " & _
        "FROM MODULOS " & _
        "WHERE CODSISTEMAS = " & Codigo_De_Sistemas & _
        " AND CODEMPRESA = " & Codigo_De_Empresa & _
        " "
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)
        Return ds
    End Function
    ''' <summary>
    ''' Looks up one module by code and joins it to its system on CODSISTEMAS alone. Every column
    ''' comes back as trimmed text, including the codes.
    ''' </summary>
    Public Function DsRecorrerModulosDescripcion(ByVal Codigo_De_Modulo As Long) As DataSet
        cnn = New System.Data.SqlClient.SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        sql = ""
        sql = "SELECT RTRIM(M.CODMODULO)AS CODMODULO, RTRIM(M.DESMODULO) AS DESMODULO, " & _
            "RTRIM(S.DESSISTEMAS)AS DESSISTEMAS, RTRIM(M.CODSISTEMAS)AS CODSISTEMAS, " & _
            "RTRIM(S.NUMSISTEMAS) AS NUMSISTEMAS, RTRIM(M.USUARIO)AS USUARIO " & _
            "FROM MODULOS M, SISTEMAS S " & _
            " WHERE M.CODSISTEMAS=S.CODSISTEMAS AND  M.CODMODULO = " & Codigo_De_Modulo & _
            " "
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)
        Return ds
    End Function
    ''' <summary>
    ''' Returns the permission flags one user holds on one module of one system in one company. Rows
    ''' come from the join of MODULOS and MODULOUSUARIO on CODMODULO.
    ''' </summary>
    Public Function DsRecorrerModulosUsuarios(ByVal Codigo_De_Sistemas As Long, ByVal Codigo_De_Usuario As Long, _
            ByVal Codigo_De_Modulo As Long, ByVal Codigo_De_Empresa As Long) As DataSet
        cnn = New System.Data.SqlClient.SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        sql = ""
        ' Columns named like SQL keywords need brackets, and they are aliased with a trailing S
        ' (SELECTS, INSERTS, DESCS…). Callers must use these alias names.
        sql = "SELECT RTRIM(MU.CODMODULO)AS CODMODULO, RTRIM(MU.[SELECT])AS SELECTS, " & _
            "RTRIM(MU.[INSERT])AS INSERTS, RTRIM(MU.[UPDATE])AS UPDATES, " & _
            "RTRIM(MU.[DELETE])AS DELETES, RTRIM(MU.[PRINT])AS PRINTS, " & _
            "RTRIM(MU.LIMITECREDITO)AS LIMITECREDITO, RTRIM(MU.[DESC])AS DESCS, " & _
            "RTRIM(MU.VENCIDAS)AS VENCIDAS, RTRIM(MU.ANULAR)AS ANULAR, " & _
            "RTRIM(M.DESMODULO)AS DESMODULO " & _
            "FROM MODULOS M, MODULOUSUARIO MU " & _
            "WHERE M.CODSISTEMAS = " & Codigo_De_Sistemas & _
            " AND MU.CODMODULO = M.CODMODULO AND MU.CODUSUARIO = " & Codigo_De_Usuario & _
            " AND MU.CODMODULO = " & Codigo_De_Modulo & " AND MU.CODEMPRESA = " & _
            Codigo_De_Empresa & " "
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)
        Return ds
    End Function
    ''' <summary>
    ''' Returns a SqlDataReader that is still open on the connection held in cnn. This method closes
    ''' neither the reader nor the connection, so the caller owns them both.
    ''' </summary>
    Public Function TodosLosUsuarios(ByVal Codigo_De_Empresa As Long) As SqlClient.SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        ' DISTINCT and GROUP BY over the same three columns both collapse users that share a
        ' description, password and level into one row.
        sql = "SELECT DISTINCT DESUSUARIO AS Descripcion, RTRIM(PASSUSUARIO) AS PASSWORD, " & _
           "NIVELCUENTA AS NIVEL " & _
            "FROM USUARIO WHERE CODEMPRESA = @CODEMPRESA GROUP BY DESUSUARIO, PASSUSUARIO, NIVELCUENTA ORDER BY DESUSUARIO "
        Try
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@CODEMPRESA", Codigo_De_Empresa)
            dr = cmd.ExecuteReader()
            Return dr


        Finally

        End Try
    End Function
    ''' <summary>
    ''' Works because MAX always yields exactly one row. If nothing matches, maximo is DBNull, and
    ''' converting it to Long throws; the Catch turns that into False. For example, a wrong password
    ''' gives NULL and therefore False, while any matching row gives True.
    ''' </summary>
    Public Function ExisteUsuario(ByVal Descripcion As String, _
                ByVal Contrasenha As String, ByVal Codigo_De_Empresa As Long) As Boolean
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        sql = "select max(codusuario) as maximo from usuario where desusuario = @DESUSUARIO" & _
            " AND passusuario = @PASSUSUARIO and codempresa = " & Codigo_De_Empresa & ""
        Try
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@DESUSUARIO", If(Descripcion, ""))
            cmd.Parameters.AddWithValue("@PASSUSUARIO", If(Contrasenha, ""))
            dr = cmd.ExecuteReader()
            Try
                dr.Read()
                Dim maximo As Long = dr("maximo")
                Return True
            Catch ex As Exception
                Return False
            Finally
                dr.Close()
                ' The inner Finally closes the reader first and then the connection, on both the
                ' True and the False path.
                ser.Cerrar(cnn)
            End Try
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Same columns as DsRecorrerModulosUsuarios, but it returns every module of the system that
    ''' the user has a MODULOUSUARIO row for, whatever the company.
    ''' </summary>
    Public Function DsRecorrerModulos1(ByVal Codigo_De_Sistemas As Long, ByVal Codigo_De_Usuario As Long) As DataSet

        cnn = New System.Data.SqlClient.SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        sql = ""
        sql = "SELECT RTRIM(MU.CODMODULO)AS CODMODULO, RTRIM(MU.[SELECT])AS SELECTS, " & _
            "RTRIM(MU.[INSERT])AS INSERTS, RTRIM(MU.[UPDATE])AS UPDATES, " & _
            "RTRIM(MU.[DELETE])AS DELETES, RTRIM(MU.[PRINT])AS PRINTS, " & _
            "RTRIM(MU.LIMITECREDITO)AS LIMITECREDITO, RTRIM(MU.[DESC])AS DESCS, " & _
            "RTRIM(MU.VENCIDAS)AS VENCIDAS, RTRIM(MU.ANULAR)AS ANULAR, " & _
            "RTRIM(M.DESMODULO)AS DESMODULO " & _
            "FROM MODULOS M, MODULOUSUARIO MU " & _
            "WHERE M.CODSISTEMAS = " & Codigo_De_Sistemas & _
            " AND MU.CODMODULO = M.CODMODULO AND MU.CODUSUARIO = " & Codigo_De_Usuario & _
            " "
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)
        Return ds
    End Function
    ''' <summary>
    ''' Adds one permission row. Every flag is an Integer placed directly into the SQL, and FECGRA
    ''' comes from strFecha. Returns True once the insert commits.
    ''' </summary>
    Public Function InsertarModulosUsuario(ByVal Codigo_De_Modulo As Long, ByVal Codigo_De_Usuario As Long, _
            ByVal ModSelect As Integer, ByVal ModInsert As Integer, _
            ByVal ModUpdate As Integer, ByVal ModDelete As Integer, _
            ByVal ModPrint As Integer, ByVal ModVencidas As Integer, ByVal ModLimiteCredito As Integer, _
            ByVal ModDesc As Integer, ByVal ModAnular As Integer, ByVal Codigo_De_Empresa As Long) As Boolean

        cnn = New System.Data.SqlClient.SqlConnection
        cnn = ser.Abrir()
        Dim cmd As SqlCommand = cnn.CreateCommand

        b = DateTime.Parse((Now), formato)
        strFecha = b

        Dim myTrans As SqlTransaction
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarModuloUsuario")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = "INSERT INTO MODULOUSUARIO(CODUSUARIO, CODEMPRESA, CODMODULO, [SELECT], " & _
                "[INSERT], [UPDATE], [DELETE], [PRINT], VENCIDAS, LIMITECREDITO, [DESC], ANULAR, " & _
                "FECGRA) " & _
            "VALUES (" & Codigo_De_Usuario & ", " & Codigo_De_Empresa & ", " & _
                Codigo_De_Modulo & ", " & _
                ModSelect & ", " & ModInsert & ", " & ModUpdate & ", " & _
                ModDelete & ", " & ModPrint & ", " & ModVencidas & ", " & _
                ModLimiteCredito & ", " & ModDesc & ", " & ModAnular & ", " & _
            "'" & strFecha & "') "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' Unlike the user methods, this one shows the error in a message box before it rolls
            ' back and returns False, so it blocks the calling thread until the box is dismissed.
            MsgBox("Error" & vbNewLine & ex.Message)
            Try
                myTrans.Rollback("InsertarModuloUsuario")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function
    ''' <summary>
    ''' Rewrites all nine flags of the row that matches module and user. It does not filter by
    ''' company and does not change FECGRA. It returns True once the update commits, even if no row
    ''' matched.
    ''' </summary>
    Public Function ModificarModulosUsuario(ByVal Codigo_De_Modulo As Long, ByVal Codigo_De_Usuario As Long, _
            ByVal ModSelect As Integer, ByVal ModInsert As Integer, _
            ByVal ModUpdate As Integer, ByVal ModDelete As Integer, _
            ByVal ModPrint As Integer, ByVal ModVencidas As Integer, ByVal ModLimiteCredito As Integer, _
            ByVal ModDesc As Integer, ByVal ModAnular As Integer, ByVal Codigo_De_Empresa As Long) As Boolean

        cnn = New System.Data.SqlClient.SqlConnection
        cnn = ser.Abrir()
        Dim cmd As SqlCommand = cnn.CreateCommand

        b = DateTime.Parse((Now), formato)
        strFecha = b

        Dim myTrans As SqlTransaction
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "UpdateModuloUsuario")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = "UPDATE MODULOUSUARIO SET [SELECT] = " & ModSelect & _
                ", [INSERT] = " & ModInsert & ", [UPDATE] = " & ModUpdate & _
                ", [DELETE] = " & ModDelete & ", [PRINT] = " & ModPrint & _
                ", VENCIDAS = " & ModVencidas & ", LIMITECREDITO = " & ModLimiteCredito & _
                ", [DESC] = " & ModDesc & ", ANULAR = " & ModAnular & " WHERE CODMODULO = " & _
                Codigo_De_Modulo & " AND CODUSUARIO = " & Codigo_De_Usuario & ""

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox("Error" & vbNewLine & ex.Message)
            Try
                myTrans.Rollback("UpdateModuloUsuario")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same MAX trick as ExisteUsuario: True when some MODULOUSUARIO row matches this
    ''' module and user, and False when MAX returns NULL and the conversion fails.
    ''' </summary>
    Public Function ExisteModuloUsuario(ByVal Codigo_De_Sistemas As Long, ByVal Codigo_De_Usuario As Long, ByVal Codigo_De_Modulo As Long, ByVal Codigo_De_Empresa As Long) As Boolean
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        sql = "select max(codmodulo) as maximo from modulousuario WHERE CODMODULO = " & _
            Codigo_De_Modulo & " AND CODUSUARIO = " & Codigo_De_Usuario & ""
        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader()
            Try
                dr.Read()
                Dim maximo As Long = dr("maximo")
                Return True
            Catch ex As Exception
                Return False
            Finally
                dr.Close()
                ser.Cerrar(cnn)
            End Try

        Finally

        End Try

    End Function
    ''' <summary>
    ''' The description is a LIKE pattern, so % and _ in it act as wildcards. Only the first row
    ''' that is read gets checked.
    ''' </summary>
    Public Function ExisteModulo(ByVal Descripcion_De_Modulo As String, ByVal codigo_De_Sistema As Long, ByVal Codigo_De_Empresa As Long) As Boolean
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = "SELECT CODMODULO AS CODIGO FROM MODULOS WHERE DESMODULO Like(@DESMODULO" & _
             ") AND CODSISTEMAS = " & codigo_De_Sistema & _
             " AND CODEMPRESA = " & Codigo_De_Empresa & ""
        Try
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@DESMODULO", If(Descripcion_De_Modulo, ""))
            dr = cmd.ExecuteReader()
            Try
                dr.Read()

                ' If no row exists, Read returns False and this lookup throws. The empty Catch
                ' swallows the error, so the function falls through to its end and returns the
                ' default False. A CODIGO of 0 also gives False.
                If dr("Codigo") > 0 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
            Finally
                dr.Close()
                ser.Cerrar(cnn)
            End Try

        Finally

        End Try

    End Function
    ''' <summary>
    ''' The new module code comes from MaximoMas1 with no 0-to-1 adjustment, and FECGRA is set by
    ''' the server through GETDATE(). The method returns only True/False, not the new code.
    ''' </summary>
    Public Function InsertarModulo(ByVal Descripcion_De_Modulo As String, ByVal Codigo_De_Sistemas As Long, _
        ByVal Codigo_De_Usuario As Long, ByVal Codigo_De_Empresa As Long) As Boolean

        cnn = New System.Data.SqlClient.SqlConnection
        cnn = ser.Abrir()

        Dim cmd As SqlCommand = cnn.CreateCommand
        Dim tempModulo As Long
        tempModulo = sentFuncion.MaximoMas1("CODMODULO", "MODULOS", cnn)
        Dim myTrans As SqlTransaction
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarModulos")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "INSERT INTO MODULOS(CODMODULO, CODSISTEMAS, CODEMPRESA, DESMODULO, USUARIO, FECGRA) " & _
            " VALUES (" & tempModulo & ", " & Codigo_De_Sistemas & ", " & Codigo_De_Empresa & _
            ", @DESMODULO, " & Codigo_De_Usuario & ", " & "GETDATE())"

            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@DESMODULO", If(Descripcion_De_Modulo, ""))
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch e As Exception
            Try
                myTrans.Rollback("InsertarModulos")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(cnn)
        End Try

    End Function
End Class
