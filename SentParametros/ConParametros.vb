''' <summary>
''' The company's accounting parameters (table PARAMETROS).
''' </summary>
Public Class ConParametros

    Dim ser As New BD.ABD
    Dim sql As String
    Dim cmd As SqlCommand
    Dim cnn As SqlConnection

    'Cuentas contables de la empresa; el lector cierra la conexión al cerrarse
    Public Function BuscarParametro(ByVal Codigo_Empresa As Long) As SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT CUENTACOMPRA, CUENTATEMPORAL1, CUENTATEMPORAL2, CUENTATEMPORAL3, CUENTATEMPORAL4 " & _
            "FROM PARAMETROS WHERE CODEMPRESA = @CODEMPRESA"
        cmd = New SqlCommand(sql, cnn)
        cmd.Parameters.AddWithValue("@CODEMPRESA", Codigo_Empresa)
        Return cmd.ExecuteReader(CommandBehavior.CloseConnection)
    End Function

End Class
