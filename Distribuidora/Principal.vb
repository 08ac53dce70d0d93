' Starts the stock application and keeps its shared state in module-wide fields: the user, the
' company, the display settings and the accounting accounts. Main picks the lowest company code,
' reads the XML file beside the executable and loads that company's settings from the database. It
' then shows the export dialog and the login form, and opens the main MDI window only if Entrar is
' nonzero afterwards. The loaded sizes, colours and date format drive AsignarEventos, which
' restyles controls by type name, and ActualizaFormulario, which reapplies it to every open child
' window. Mensaje shows notices in the main window's popup, and VerificarModulos registers the
' modules listed in the XML file.
Imports Funcion.Funcion
Imports Fecha.Fecha
Imports System.Data.SqlClient
Imports SentClientes.CliWin
Imports System.Xml
Imports SentVendedor.Vendedor
Imports SentParametros.ConParametros

Module Principal

    Dim sentconfiguracion As New SentConfiguracion.Configuracion
    Dim SentParametros As New SentParametros.ConParametros


    ''' <summary>
    ''' One reader shared by CargarConfiguraciones and CargarParametrosContables; each closes it in
    ''' its Finally block before returning.
    ''' </summary>
    Private dr As SqlDataReader
    ''' <summary>
    ''' Backspace (Chr 8), carriage return (Chr 13) and a space are added with concatenation because
    ''' they cannot be typed into the literal.
    ''' </summary>
    Public StringCadena As String = ",.-; :_´ç¨Ç`+^*¡ºª!·$%&/()=?¿¡\|@#~€¬[]{}<>abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ@0123456789*" & Chr(8) & Chr(13) & " "

    Public codigodistribuidor As String = "10005057"
    Public UsuCodigo As Long
    Public UsuDescripcion As String
    Public UsuNivel As Int32
    Public UsuPassword As String
    Public EmpCodigo As Long
    Public EmpDescripcion As String
    Public SucCodigo As Long
    Public SucDescripcion As String
    Public Entrar As Long
    Public CodBuscar As Long
    Public CodBuscarCuenta As Long
    Public NumBuscarCuenta As Long
    Public nomImpresora As String
    Public IpMaquina As String
    Public CodigoBus As String
    Public NumCodigoBus As String
    Public DescripcionBus As String
    Public NombretablaBus As String
    Public DesModulo As String
    Public NumSistemas As String
    Public ModuloCodigo As String
    Public HoraGenerar As String
    Public UbicaciónTxt As String
    Public codEmpresaAJ As Long

    ''' <summary>
    ''' Replaced by a new instance in Main once the login succeeds.
    ''' </summary>
    Public funcion As New Funcion.Funcion

    Public CUEDIFCAMPAGO As String
    Public NUMCUEDIFCAMPAGO As String
    Public DESCUEDIFCAMPAGO As String
    Public CUEDIFCAMCOBRO As String
    Public NUMCUEDIFCAMCOBRO As String
    Public DESCUEDIFCAMCOBRO As String
    Public CANDECIMALESIMPORTE As String
    Public CANDECIMALESCANTIDAD As String
    Public MONEDA1 As String
    Public MONEDA2 As String
    Public PRODUCTO1 As String
    Public PRODUCTO2 As String
    Public PRODUCTO3 As String
    Public PRODUCTO4 As String
    Public PRODUCTO5 As String
    Public CALCIVA As String
    Public CALCDESC As String
    Public PORCENDESC As String
    Public COSTOPP As String
    Public COSTOUC As String
    Public CONCOLOR1 As String
    Public CONCOLOR2 As String
    Public CONCOLOR3 As String
    Public CONCOLOR4 As String
    Public CONCOLOR5 As String
    Public CONCOLOR6 As String
    Public CONCOLOR7 As String
    Public CONCOLOR8 As String
    Public CONCOLOR9 As String
    Public CONCOLOR10 As String
    Public TAMANO1 As String
    Public TAMANO2 As String
    Public TAMANO3 As String
    Public TAMANO4 As String
    Public TAMANO5 As String
    Public TAMANO6 As String
    Public FORMATOFECHA As String
    Public FECGRA As String
    Public CONCOMPRAS As String
    Public CONVENTAS As String
    Public CONCAJA As String
    Public CONCOBROS As String
    Public CONPAGOS As String
    Public CONBANCOS As String
    Public CONDEVO As String
    Public CONTRANSFER As String
    Public CONAJUSTE As String
    Public CONTARJE As String
    Public CONNDEBITO As String
    Public CONNCREDITO As String
    Public CONRETENPRO As String
    Public CONRETENCLI As String
    Public CUENTAMERCADERIA As String
    Public CUENTACOSTO As String
    Public CUENTAVENTA As String
    Public CUENTAPROVEEDOR As String
    Public CUENTACLIENTE As String
    Public AUDITAR As Byte
    Public informe As TalnoTec.Informes
    Private Acceso As Acceso
    Public Ver As VerInformes
    Public reporte As Object

    ''' <summary>
    ''' Created when the module loads and again in Main just before it is shown; Mensaje and
    ''' ActualizaFormulario act on whichever instance this field holds at the time.
    ''' </summary>
    Public MDI As New MDIStock
    Private ExportarVentas As New ExportarTransaccionesGestion
    Private ExportarDatos As New ExportarDatosBase

    Public FAMILIA As Long

    Public Sub Main()


        ' Assigning the number to a String field stores "10"; VerificarModulos passes this text to
        ' the SISTEMAS lookup.
        NumSistemas = 10
        Entrar = 0
        ' The subquery selects the smallest company code, so the program always starts with that
        ' company; it must be set before CargarConfiguraciones, which reads the settings by this
        ' code.
        EmpCodigo = funcion.Validar_Tabla("CODEMPRESA", "EMPRESA", "CODEMPRESA = (select min(CODEMPRESA) from EMPRESA) --", "", "")
        Configuraciones()
        CargarConfiguraciones()

        ExportarDatos = New ExportarDatosBase
        ExportarDatos.Tag = 0
        ' Entrar was set to 0 just above; the login form Acceso sets it when it accepts a user, so
        ' the program ends at the check below only when the login is cancelled.
        ExportarDatos.ShowDialog()
        Acceso = New Acceso
        Acceso.ShowDialog()

        If Entrar = 0 Then
            End
        End If


        ' These objects are rebuilt only after a successful login, and the report object gets the
        ' company code and description as they stand at that point.
        funcion = New Funcion.Funcion
        informe = New TalnoTec.Informes
        MDI = New MDIStock
        informe.empCodigo = EmpCodigo
        informe.empDescripcion = EmpDescripcion
        ' ShowDialog blocks until the main window closes, after which Main returns and the program
        ' ends.
        MDI.ShowDialog()

    End Sub

    ''' <summary>
    ''' Each row read overwrites every field, so the last row wins; with no rows the fields keep
    ''' their earlier values. Some columns differ from the field names, for example COLOR1 fills
    ''' CONCOLOR1 and NUMDIFCAMPAGO fills NUMCUEDIFCAMPAGO.
    ''' </summary>
    Public Sub CargarConfiguraciones()
        Try
            dr = sentconfiguracion.BuscarConfiguracion(EmpCodigo)
            Try
                While dr.Read
                    MONEDA1 = dr("MONEDA1")
                    MONEDA2 = dr("MONEDA2")
                    CANDECIMALESIMPORTE = dr("CANDECIMALESIMPORTE")
                    CANDECIMALESCANTIDAD = dr("CANDECIMALESCANTIDAD")
                    FORMATOFECHA = dr("FORMATOFECHA")
                    PRODUCTO1 = dr("PRODUCTO1")
                    PRODUCTO2 = dr("PRODUCTO2")
                    PRODUCTO3 = dr("PRODUCTO3")
                    CALCIVA = dr("CALCIVA")
                    CALCDESC = dr("CALCDESC")
                    COSTOPP = dr("COSTOPP")

                    CONCOLOR1 = dr("COLOR1")
                    CONCOLOR2 = dr("COLOR2")
                    CONCOLOR3 = dr("COLOR3")
                    CONCOLOR4 = dr("COLOR4")
                    CONCOLOR5 = dr("COLOR5")
                    CONCOLOR6 = dr("COLOR6")
                    CONCOLOR7 = dr("COLOR7")
                    CONCOLOR8 = dr("COLOR8")
                    CONCOLOR9 = dr("COLOR9")
                    CONCOLOR10 = dr("COLOR10")

                    TAMANO1 = dr("TAMANO1")
                    TAMANO2 = dr("TAMANO2")
                    TAMANO3 = dr("TAMANO3")
                    TAMANO4 = dr("TAMANO4")
                    TAMANO5 = dr("TAMANO5")
                    TAMANO6 = dr("TAMANO6")

                    CONCOMPRAS = dr("CONCOMPRAS")
                    CONVENTAS = dr("CONVENTAS")
                    CONCAJA = dr("CONCAJA")
                    CONCOBROS = dr("CONCOBROS")
                    CONPAGOS = dr("CONPAGOS")
                    CONBANCOS = dr("CONBANCOS")
                    CONDEVO = dr("CONDEVO")
                    CONTRANSFER = dr("CONTRANSFER")
                    CONAJUSTE = dr("CONAJUSTE")
                    CONTARJE = dr("CONTARJE")
                    CONNDEBITO = dr("CONNDEBITO")
                    CONNCREDITO = dr("CONNCREDITO")
                    CONRETENPRO = dr("CONRETENPRO")
                    CONRETENCLI = dr("CONRETENCLI")

                    CUEDIFCAMPAGO = dr("CUEDIFCAMPAGO")
                    CUEDIFCAMCOBRO = dr("CUEDIFCAMCOBRO")
                    NUMCUEDIFCAMPAGO = dr("NUMDIFCAMPAGO")
                    NUMCUEDIFCAMCOBRO = dr("NUMDIFCAMCOBRO")
                    DESCUEDIFCAMPAGO = dr("DESDIFCAMPAGO")
                    DESCUEDIFCAMCOBRO = dr("DESDIFCAMCOBRO")

                End While
            Catch ex As Exception
                ' A failed conversion, such as a DBNull in a column, stops the loop here; fields
                ' assigned before it keep their new values.
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            Finally
                dr.Close()
            End Try

        Catch ex As Exception
            ' Catches a failure of the query call itself, which happens before the inner Try is
            ' entered.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub AsignarEventos(ByVal elControl As Control)
        Dim vFuncion As New Funcion.Funcion

        ' Each configured size gets a quarter point added: a TAMANO1 of "8" gives 8.25 points.
        ' CDbl follows the current culture's decimal separator, and empty or non-numeric text
        ' throws, uncaught here.
        Dim vTamano1 As Single = CDbl(TAMANO1) + 0.25
        Dim vTamano2 As Single = CDbl(TAMANO2) + 0.25
        Dim vTamano3 As Single = CDbl(TAMANO3) + 0.25
        Dim vTamano4 As Single = CDbl(TAMANO4) + 0.25

        ' Only the direct children of elControl are visited; controls nested deeper are reached
        ' only when ActualizaFormulario passes their container in.
        For Each ctl As Control In elControl.Controls
            ' Matching is by exact type name, so a control of a derived type with another name is
            ' left unchanged. A Fecha matches here and again in the last block.
            If ctl.GetType.Name = "TextBox" Or ctl.GetType.Name = "Fecha" Or ctl.GetType.Name = "TxtConta" Or _
                ctl.GetType.Name = "TxtMoneda" Or ctl.GetType.Name = "ComboBox" Or ctl.GetType.Name = "FlatComboBox" Then
                ctl.Font = New Font("Microsoft Sans Serif", vTamano1, FontStyle.Regular, _
                                       GraphicsUnit.Point, CType(0, Byte))
                ' Each colour part goes through CByte, so a value outside 0 to 255 throws an
                ' overflow exception.
                ctl.ForeColor = Color.FromArgb(CByte(vFuncion.ColorRed(CONCOLOR1)), CByte(vFuncion.ColorGreen(CONCOLOR1)), CByte(vFuncion.ColorBlue(CONCOLOR1)))

            End If

            If ctl.GetType.Name = "Label" Or ctl.GetType.Name = "GroupBox" Or ctl.GetType.Name = "RadioButton" _
                   Or ctl.GetType.Name = "Panel" Or ctl.GetType.Name = "DataGrid" Then
                ctl.Font = New Font("Microsoft Sans Serif", vTamano2, FontStyle.Regular, _
                                       GraphicsUnit.Point, CType(0, Byte))
                ctl.ForeColor = Color.FromArgb(CByte(vFuncion.ColorRed(CONCOLOR2)), CByte(vFuncion.ColorGreen(CONCOLOR2)), CByte(vFuncion.ColorBlue(CONCOLOR2)))
            End If
            ' Check boxes share size 1 with the input controls but take colour 4; buttons below
            ' use size 3 and colour 3.
            If ctl.GetType.Name = "CheckBox" Or ctl.GetType.Name = "FlatCheckBox" Then
                ctl.Font = New Font("Microsoft Sans Serif", vTamano1, FontStyle.Regular, _
                                       GraphicsUnit.Point, CType(0, Byte))
                ctl.ForeColor = Color.FromArgb(CByte(vFuncion.ColorRed(CONCOLOR4)), CByte(vFuncion.ColorGreen(CONCOLOR4)), CByte(vFuncion.ColorBlue(CONCOLOR4)))

            End If
            If ctl.GetType.Name = "Button" Then
                ctl.Font = New Font("Microsoft Sans Serif", vTamano3, FontStyle.Regular, _
                                       GraphicsUnit.Point, CType(0, Byte))
                ctl.ForeColor = Color.FromArgb(CByte(vFuncion.ColorRed(CONCOLOR3)), CByte(vFuncion.ColorGreen(CONCOLOR3)), CByte(vFuncion.ColorBlue(CONCOLOR3)))
            End If

            If ctl.GetType.Name = "Fecha" Then

                ' The separator is the third character of the date format: "dd/MM/yyyy" gives "/".
                ' A format shorter than three characters makes Substring throw.
                CType(ctl, Fecha.Fecha).Separador = FORMATOFECHA.Substring(2, 1)
                ctl.Refresh()
            End If
        Next

    End Sub

    Public Sub ActualizaFormulario()

        ' For a child form holding a GroupBox that holds a TextBox, the first call styles the
        ' GroupBox and the inner call styles the TextBox; a TextBox inside a Panel inside that
        ' GroupBox is not reached.
        For y As Integer = 0 To MDI.MdiChildren.Length - 1
            AsignarEventos(MDI.MdiChildren(y))
            For Z As Integer = 0 To MDI.MdiChildren(y).Controls.Count - 1
                AsignarEventos(MDI.MdiChildren(y).Controls(Z))
            Next
        Next
        

    End Sub

    Public Sub Mensaje(ByVal mensaje_desplegar As String)
        ' The text "0" means no message and shows nothing.
        If mensaje_desplegar = "0" Then Exit Sub
        MDI.WinPopup1.WinPopupTitulo = "ElriVo"
        MDI.WinPopup1.WinPopupMensaje = mensaje_desplegar
        MDI.WinPopup1.WinPopupAutoHide = True
        MDI.WinPopup1.WinPopupGosthSpeed = 25
        MDI.WinPopup1.WinPopupAutoShow = True
        MDI.WinPopup1.WinPopupGosth = True
    End Sub

    ''' <summary>
    ''' Rebuilds a form colour saved by its Name: a known name such as Moccasin, or the hex ARGB
    ''' text that Name gives a colour without one, such as ff8040c0.
    ''' </summary>
    Public Function ColorDesdeNombre(ByVal nombre As String) As Color
        ' For a name that is not a known colour, FromName returns a colour with an ARGB of zero,
        ' so only the hex check below can recover its value.
        Dim c As Color = Color.FromName(nombre)
        Dim argb As Integer
        ' An 8-digit hex value parses as a two's-complement Integer, so "ff8040c0" becomes alpha
        ' 255, red 128, green 64, blue 192. Text that is neither known nor hex keeps the zero
        ' colour.
        If Not c.IsKnownColor AndAlso Integer.TryParse(nombre, Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, argb) Then c = Color.FromArgb(argb)
        Return c
    End Function

    ''' <summary>
    ''' Reads the add entries under configuration/Usuario and stores the four keys it recognises,
    ''' ignoring the rest; a repeated key keeps its last value. Nothing is caught here, so a missing
    ''' file or a missing section stops Main.
    ''' </summary>
    Public Sub Configuraciones()

        Dim Config As Reflection.Assembly 'Represents an assembly, which is a reusable, versionable, and self-describing building block of a common language runtime application.
        Dim ConfigFile As IO.FileInfo 'Provides properties and instance methods for the creation, copying, deletion, moving, and opening of files, and aids in the creation of FileStream objects
        Dim ConfigFileName As String 'represent the path of Config.
        Dim xmlDoc As XmlDocument 'represents an XML document according to .the World Wide Web Consortium (W3C).
        Dim xmlNode As XmlNode 'represents a single node in the XML document.

        Config = Reflection.Assembly.GetExecutingAssembly
        ConfigFileName = Config.Location

        ConfigFileName = ConfigFileName
        ConfigFileName = IO.Path.GetDirectoryName(ConfigFileName)

        ConfigFile = New System.IO.FileInfo(ConfigFileName + "\ElriVo.XML")
        xmlDoc = New XmlDocument
        ' With no resolver, external DTDs and entities named in the file are not fetched.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(ConfigFile.FullName)

        For Each xmlNode In xmlDoc.Item("configuration").Item("Usuario")

            If xmlNode.Name = "add" Then
                If xmlNode.Attributes.GetNamedItem("key").Value = "IpMaquina" Then
                    IpMaquina = xmlNode.Attributes.GetNamedItem("value").Value
                End If
                If xmlNode.Attributes.GetNamedItem("key").Value = "HoraGenerar" Then
                    HoraGenerar = xmlNode.Attributes.GetNamedItem("value").Value
                End If
                If xmlNode.Attributes.GetNamedItem("key").Value = "UbicaciónTxt" Then
                    UbicaciónTxt = xmlNode.Attributes.GetNamedItem("value").Value
                End If
                If xmlNode.Attributes.GetNamedItem("key").Value = "FAMILIA" Then
                    ' The text is converted implicitly to Long, so "12" gives 12 and non-numeric
                    ' text throws.
                    FAMILIA = xmlNode.Attributes.GetNamedItem("value").Value
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Main does not call this, so the caller must run it after EmpCodigo is set.
    ''' </summary>
    Public Sub CargarParametrosContables()
        Try
            dr = SentParametros.BuscarParametro(EmpCodigo)
            Try
                ' As with the general settings, the last row wins and any failure is reported
                ' to the user.
                While dr.Read
                    ' The temporary account columns map out of order: 1 is cost, 2 supplier, 3
                    ' client and 4 sales.
                    CUENTAMERCADERIA = dr("CUENTACOMPRA")
                    CUENTACOSTO = dr("CUENTATEMPORAL1")
                    CUENTAVENTA = dr("CUENTATEMPORAL4")
                    CUENTAPROVEEDOR = dr("CUENTATEMPORAL2")
                    CUENTACLIENTE = dr("CUENTATEMPORAL3")
                End While
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            Finally
                dr.Close()
            End Try

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Registers, for UsuCodigo and EmpCodigo as they stand, each module key listed under
    ''' configuration/Modulos; with an empty section it goes straight to the success notice.
    ''' </summary>
    Public Sub VerificarModulos()

        Dim Config As Reflection.Assembly 'Represents an assembly, which is a reusable, versionable, and self-describing building block of a common language runtime application.
        Dim ConfigFile As IO.FileInfo 'Provides properties and instance methods for the creation, copying, deletion, moving, and opening of files, and aids in the creation of FileStream objects
        Dim ConfigFileName As String 'represent the path of Config.
        Dim xmlDoc As XmlDocument 'represents an XML document according to .the World Wide Web Consortium (W3C).
        Dim xmlNode As XmlNode 'represents a single node in the XML document.

        Dim CodigosModulos As String
        Dim usuario As New sentUsuario.Usuario
        Dim codSistema As Long

        Config = Reflection.Assembly.GetExecutingAssembly
        ConfigFileName = Config.Location

        ConfigFileName = ConfigFileName
        ConfigFileName = IO.Path.GetDirectoryName(ConfigFileName)

        ConfigFile = New System.IO.FileInfo(ConfigFileName + "\ElriVo.xml")
        xmlDoc = New XmlDocument
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(ConfigFile.FullName)


        For Each xmlNode In xmlDoc.Item("configuration").Item("Modulos")

            If xmlNode.Name = "add" Then
                CodigosModulos = xmlNode.Attributes.GetNamedItem("key").Value.ToString()
                ' The lookup depends only on NumSistemas and EmpCodigo, so it gives the same code
                ' on every pass.
                codSistema = funcion.Validar_Tabla("CODSISTEMAS", "SISTEMAS", "NUMSISTEMAS", NumSistemas, EmpCodigo)
                ' Stops at the first module that fails; modules handled before it stay inserted,
                ' and the success notice below is not shown.
                If Not usuario.InsertarModulo(CodigosModulos, codSistema, UsuCodigo, EmpCodigo) Then
                    Mensaje("Ha ocurrido un error en el proceso")
                    Exit Sub
                End If
            End If

        Next

        Mensaje("Módulos verificados correctamente")
    End Sub
End Module
