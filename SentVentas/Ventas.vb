Imports Funcion
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports BD


''' <summary>
''' Exports the sales lines of one company as a table of fixed-width text columns, refilling the
''' same DataTable instance on each call.
''' </summary>
Public Class Ventas

    Dim objFuncion As New Funcion.Funcion
    Dim ser As New BD.ABD
    Dim dtCodigo As New System.Data.DataTable("CODIGO")
    ''' <summary>
    ''' Only dtDescripcion is filled. CARGAR_DATOS clears and returns this same instance, so a table
    ''' taken from an earlier call changes when the method runs again.
    ''' </summary>
    Dim dtDescripcion As New System.Data.DataTable("DESCRIPCION")

    Dim cmd As New SqlCommand
    Dim sqlc As New SqlConnection
    Dim myTrans As SqlTransaction
    Dim sql As String
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter

    Public Function CARGAR_DATOS(ByVal codempresa As Long, ByVal fecha As String, Optional ByVal condiciones As String = "") As System.Data.DataTable
        dtDescripcion.Rows.Clear()

        Call ser.Abrir(sqlc)

        ' An empty date falls back to 01/01/2007. CDate parses the string with the current
        ' culture's date format.
        If fecha = "" Then fecha = "01/01/2007"

        sql = ""
        ' Codes are right-padded to 15 characters, and a NULL value becomes 15 spaces: NUMCLIENTE
        ' 'C12' becomes 'C12' plus 12 spaces. Dates come out as yyyymmdd with zero-padded month
        ' and day, so 5 March 2008 gives '20080305'. FECHAINICIO and FECHAFIN are built the same
        ' way from FECHAVENTA. Detail lines whose DESC equals 100 are left out.
        sql = " SELECT " & _
        "'10005057'+REPLICATE(' ',(15 - LEN(LTRIM(RTRIM('10005057'))))) AS CODIGOSAP, " & _
        " ISNULL(RTRIM(CLI.NUMCLIENTE)+REPLICATE(' ',(15 - LEN(LTRIM(RTRIM(CLI.NUMCLIENTE))))),REPLICATE(' ',15)) AS NUMCLIENTE, " & _
        " 'N' AS PROMOCION, " & _
        " ISNULL(RTRIM(VEN.NUMVENDEDOR)+REPLICATE(' ',(15 - LEN(LTRIM(RTRIM(VEN.NUMVENDEDOR))))),REPLICATE(' ',15)) AS NUMVENDEDOR, " & _
        " ISNULL(LTRIM(RTRIM(SUBSTRING(PRO.CODIGOBARRA,1,15)))+REPLICATE(' ',(15 - LEN(LTRIM(RTRIM(SUBSTRING(PRO.CODIGOBARRA,1,15)))))),REPLICATE(' ',15)) AS NUMPRODUCTO, " & _
        " ISNULL(LTRIM(RTRIM(SUBSTRING(PRO.CODIGOBARRA,1,15)))+REPLICATE(' ',(15 - LEN(LTRIM(RTRIM(SUBSTRING(PRO.CODIGOBARRA,1,15)))))),REPLICATE(' ',15)) AS EAN13, " & _
        " VD.CANTIDADVENTA AS CANTIDAD, " & _
        " (VD.CANTIDADVENTA * VD.PRECIOVENTANETO) AS VENTANPS, " & _
        " ISNULL(CONVERT(VARCHAR(4),YEAR(V.FECHAVENTA)),'2007')+REPLICATE('0', 2 - ISNULL(LEN(CONVERT(VARCHAR(2), MONTH(V.FECHAVENTA))),2))+ISNULL(CONVERT(VARCHAR(2), MONTH(V.FECHAVENTA)),'01')+REPLICATE('0', 2 - ISNULL(LEN(CONVERT(VARCHAR(2),DAY(V.FECHAVENTA))),2))+ISNULL(CONVERT(VARCHAR(2),DAY(V.FECHAVENTA)),'01') AS FECHAINICIO, " & _
        " ISNULL(CONVERT(VARCHAR(4),YEAR(V.FECHAVENTA)),'2007')+REPLICATE('0', 2 - ISNULL(LEN(CONVERT(VARCHAR(2), MONTH(V.FECHAVENTA))),2))+ISNULL(CONVERT(VARCHAR(2), MONTH(V.FECHAVENTA)),'01')+REPLICATE('0', 2 - ISNULL(LEN(CONVERT(VARCHAR(2),DAY(V.FECHAVENTA))),2))+ISNULL(CONVERT(VARCHAR(2),DAY(V.FECHAVENTA)),'01') AS FECHAFIN " & _
        " FROM VENTAS V " & _
        " INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " & _
        " INNER JOIN CLIENTES CLI ON CLI.CODCLIENTE = V.CODCLIENTE " & _
        " INNER JOIN VENDEDOR VEN ON VEN.CODVENDEDOR = V.CODVENDEDOR " & _
        " INNER JOIN PRODUCTOS PRO ON PRO.CODPRODUCTO = VD.CODPRODUCTO " & _
        " WHERE V.CODEMPRESA = " & codempresa & _
        " AND VD.[DESC] <> 100 " & _
        " AND V.FECHAVENTA >= @FECHA " & _
        condiciones & " "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@FECHA", CDate(fecha))
            da = New SqlDataAdapter(cmd)
            ' A failure is shown in a message box and not raised. The connection is still closed,
            ' so the caller may get an empty or partly filled table.
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Call ser.Cerrar(sqlc)
        End Try

        Return Me.dtDescripcion
    End Function
End Class
