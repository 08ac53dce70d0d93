Public Class Cadenas

    ''' <summary>The text repeated veces times; "" when veces is 0 or less.</summary>
    Public Function Replicate(ByVal texto As String, ByVal veces As Integer) As String
        Dim resultado As String = ""
        For i As Integer = 1 To veces
            resultado = resultado & texto
        Next
        Return resultado
    End Function

End Class
