imports BD
imports Funcion
Imports System.Data.Sql
Imports System.Data.SqlClient


''' <summary>
''' Builds a fixed-width stock listing for one company's products across branches. CARGAR_DATOS
''' clears the shared result table, opens the connection through ABD, fills the table from a query
''' that joins branch stock to products and branches, and then closes the connection. Each call
''' returns the same DataTable instance, so a new call clears rows a caller still holds.
''' </summary>
Public Class Stock

    Private funcion As New Funcion.Funcion
    Private ser As New ABD
    Private sqlc As SqlConnection
    Private cmd As SqlCommand
    Private myTrans As SqlTransaction
    Private sql As String

    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dr As SqlDataReader
    Private da As SqlDataAdapter

    Public Sub New()

        Me.cmd = New SqlCommand
        Me.sqlc = New SqlConnection
    End Sub

    ''' <summary>
    ''' condiciones is added as raw SQL right after the company filter, so it must begin with a
    ''' connector such as AND; an empty value keeps only the company filter.
    ''' </summary>
    Function CARGAR_DATOS(ByVal codempresa As Long, Optional ByVal condiciones As String = "") As DataTable
        Me.dtDescripcion.Rows.Clear()
        ser.Abrir(Me.sqlc)
        sql = ""

        ' Barcodes are cut to 15 characters and right-padded with spaces to exactly 15. FECHAINV
        ' is yyyyMMdd, so 2023-03-05 gives '20230305' and a null date gives '20070101'.
        sql = " SELECT '10005057'+REPLICATE(' ',(15 - LEN(LTRIM(RTRIM('10005057'))))) AS CODIGOSAP, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(PRO.CODIGOBARRA,1,15))),'')+ISNULL(REPLICATE(' ',(15 - LEN(ISNULL(LTRIM(RTRIM(SUBSTRING(PRO.CODIGOBARRA,1,15))),'')))),REPLICATE(' ',15)) AS CODPRODUCTO, " & _
              " ISNULL(LTRIM(RTRIM(SUBSTRING(PRO.CODIGOBARRA,1,15))),'')+ISNULL(REPLICATE(' ',(15 - LEN(ISNULL(LTRIM(RTRIM(SUBSTRING(PRO.CODIGOBARRA,1,15))),'')))),REPLICATE(' ',15)) AS EAN13, " & _
              " ISNULL(PS.CANTIDAD,0) AS CANTIDAD, " & _
              " ISNULL(CONVERT(VARCHAR(4),YEAR(PS.ULTIMOINVENTARIO)),'2007')+REPLICATE('0', 2 - ISNULL(LEN(CONVERT(VARCHAR(2), MONTH(PS.ULTIMOINVENTARIO))),2))+ISNULL(CONVERT(VARCHAR(2), MONTH(PS.ULTIMOINVENTARIO)),'01')+REPLICATE('0', 2 - ISNULL(LEN(CONVERT(VARCHAR(2),DAY(PS.ULTIMOINVENTARIO))),2))+ISNULL(CONVERT(VARCHAR(2),DAY(PS.ULTIMOINVENTARIO)),'01') AS FECHAINV " & _
              " FROM PRODUCTOSUCURSAL PS " & _
              " INNER JOIN PRODUCTOS PRO ON PRO.CODPRODUCTO = PS.CODPRODUCTO " & _
              " INNER JOIN SUCURSAL S ON S.CODSUCURSAL = PS.CODSUCURSAL " & _
              " WHERE PRO.CODEMPRESA = " & codempresa & " " & condiciones & " " & _
              " ORDER BY PRO.CODIGOBARRA "

        Try
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.da = New SqlDataAdapter(Me.cmd)
            Me.da.Fill(Me.dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(Me.sqlc)
        End Try
        Return Me.dtDescripcion
    End Function

End Class
