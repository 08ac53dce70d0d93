''' <summary>
''' Opens a modal search grid over a given table and, when the user confirms a row, leaves that
''' row's code, number, description and up to four extra fields in this module's public strings.
''' Callers read those strings after Buscar_Tabla returns, and the optional arguments pass the
''' filter, grouping, column and title settings straight to the grid.
''' </summary>
Module MdBuscador
    Public Campo_clave_tablas As String
    Public Campo_numero_tablas As String
    Public Campo_descripcion_tablas As String
    Public Campo1_clave As String
    Public Campo2_clave As String
    Public Campo3_clave As String
    Public Campo4_clave As String

    Public Sub Buscar_Tabla(ByVal nombre_tabla As String, ByVal nombre_campo_descripcion As String, ByVal nombre_campo_codigo As String, ByVal nombre_campo_numcodigo As String, Optional ByVal Titulo_Buscador As String = "", Optional ByVal sentencia_where As String = "", Optional ByVal group_by As String = "", Optional ByVal having As String = "", Optional ByVal opCampo1 As String = "", Optional ByVal opCampo1Text As String = "", Optional ByVal opCampo2 As String = "", Optional ByVal opCampo2Text As String = "", Optional ByVal opCampo3 As String = "", Optional ByVal opCampo3Text As String = "", Optional ByVal opCampo4 As String = "", Optional ByVal opCampo4Text As String = "", Optional ByVal PrimerasPalabras As String = "")
        Dim winbuscador As New BuscadoresGrilla
        Dim winResultadoBusqueda As parametros
        ' Integer 0 converts implicitly to the string "0", and these values stay in place if the
        ' dialog is not confirmed, so a cancelled search reads as "0" in every result field.
        Campo_clave_tablas = 0
        Campo_numero_tablas = 0
        Campo_descripcion_tablas = 0
        Campo1_clave = 0
        Campo2_clave = 0
        Campo3_clave = 0
        Campo4_clave = 0
        ' The table and field names are stored on Principal before the dialog is shown, so they
        ' are already set while it runs.
        Principal.CodigoBus = nombre_campo_codigo
        Principal.NumCodigoBus = nombre_campo_numcodigo
        Principal.DescripcionBus = nombre_campo_descripcion
        Principal.NombretablaBus = nombre_tabla

      
        winbuscador.Titulo_Buscador = Titulo_Buscador
        winbuscador.sentencia_where = sentencia_where
        winbuscador.group_by = group_by
        winbuscador.having = having

        winbuscador.opCampo1 = opCampo1
        winbuscador.opCampo2 = opCampo2
        winbuscador.opCampo3 = opCampo3
        winbuscador.opCampo4 = opCampo4

        winbuscador.opCampo1Text = opCampo1Text
        winbuscador.opCampo2Text = opCampo2Text
        winbuscador.opCampo3Text = opCampo3Text
        winbuscador.opCampo4Text = opCampo4Text


        winbuscador.PrimerasPalabras = PrimerasPalabras

        ' ShowDialog blocks until the grid closes, and only an OK result copies the selection out
        ' of ResultadoBusqueda.
        winbuscador.ShowDialog()
        If winbuscador.DialogResult = DialogResult.OK Then
            winResultadoBusqueda = winbuscador.ResultadoBusqueda
            Campo_clave_tablas = winResultadoBusqueda.CodigoBuscar
            Campo_numero_tablas = winResultadoBusqueda.NumeroBuscar
            Campo_descripcion_tablas = winResultadoBusqueda.DescripcionBuscar
            Campo1_clave = winResultadoBusqueda.Campo1
            Campo2_clave = winResultadoBusqueda.Campo2
            Campo3_clave = winResultadoBusqueda.Campo3
            Campo4_clave = winResultadoBusqueda.Campo4
        End If
        ' Dispose comes after the results have been read, because they are taken from this dialog
        ' instance.
        winbuscador.Dispose()
    End Sub

End Module
