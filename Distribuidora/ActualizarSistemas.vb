Option Explicit On 

Imports System.IO
Imports SentClientes
Imports BD
Imports SentImport
Imports SentExportar
Imports Funcion
Imports System.Net
Imports System.Threading

''' <summary>
''' Form that exports selected sales data kinds to tab-separated text files and uploads them over
''' FTP. For each export kind in turn it queries rows, names a file with a timestamp, writes one
''' line per row and then uploads the file. It also keeps the window state, the two gradient colours
''' and the output folder in ElriVo.xml next to the executable.
''' </summary>
Public Class ActualizarSistemas
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' URL that Procesar requests to check that the update server answers before a selected system
    ''' is processed.
    ''' </summary>
    Private direccionPagina As String
    ''' <summary>
    ''' Total number of CheckBox controls on the form, counted by Verificar whether checked or not.
    ''' RecorrerSistemas uses it as the progress bar maximum, and Limpiar sets it back to 0.
    ''' </summary>
    Private aux As Integer
    Private direccionSistema As String

#Region "#Propiedades extras"

    Private CargarDatos As Boolean = True

#End Region

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

#Region "Variables"
    ''' <summary>
    ''' Full path of the file being written. generar_nombre_archivo sets it to the chosen folder and
    ''' then appends the file name. Crear_Archivo opens it and GenerarInterfaz uploads it.
    ''' </summary>
    Private Ubicación As String
    Private SentImport As New SentImport.SentImports
    Dim funcionCadena As New Funcion.Cadenas
    ''' <summary>
    ''' dtDescripcion holds the rows of the export kind being processed. Each CARGAR_* call replaces
    ''' it with a new table, and Crear_Archivo reads it column by column.
    ''' </summary>
    Private dtCodigo, dtDescripcion, Cantlineas As DataTable
    ''' <summary>
    ''' FECHA is the yyyyMMddHHmmss stamp built by generar_fecha for file names. condiciones is the
    ''' SQL filter fragment built by armar_condiciones for the current kind.
    ''' </summary>
    Dim AA, MM, DD, HH, MIN, SS, FECHA, condiciones As String
    Dim cantidad_registros As Integer
    ''' <summary>
    ''' Set to 1 as soon as Crear_Archivo handles a row of a selected kind. It is reset only at the
    ''' start of Crear_Archivo, and GenerarInterfaz uploads only when it is 1.
    ''' </summary>
    Private TxtGenerado As Integer
    Private FechaDesde As String
    Private FechaHasta As String
    ''' <summary>
    ''' Budget and sale keys of the current order row. Crear_Archivo uses them to look up the line
    ''' count and the sold quantity.
    ''' </summary>
    Private PRESUPUESTO, CODIGOVENTA As String
    'Variables para las visitas
    Dim horatxt As String
#End Region


    Dim Color1, Color2 As String
    ''' <summary>
    ''' Field buffers for one output line. They are class-level, so any buffer a branch does not
    ''' assign keeps its value from the previous row or from the previous export kind.
    ''' </summary>
    Dim temp01, temp02, temp03, temp04, temp05, temp06, temp07, temp08, temp09, temp10, temp11, temp12, temp13, temp14, temp15, temp16 As String
    ''' <summary>
    ''' Tab-separated line assembled for the current row and written by PrintLine.
    ''' </summary>
    Dim AUX10 As String
    ''' <summary>
    ''' nombreArchivo is the bare file name used as the remote FTP name. nombreArchivo2 is the item
    ''' file name prepared at d = 6 and reused at d = 7, so the order file and the item file share
    ''' one timestamp.
    ''' </summary>
    Dim direccionDescarga, nombreArchivo, nombreArchivo2 As String
    ''' <summary>
    ''' Full local paths of each generated file, one field per export kind. The quota file path is
    ''' also stored in ImportStore.
    ''' </summary>
    Dim ImportRegionUser As String
    Dim ImportStore As String
    Dim ImportStock As String
    Dim ImportVisit As String
    Dim ImportRoute As String
    'ImportOrderInvoice , ImportOrderItemInvoiceItem
    Dim ImportOrderInvoice As String
    ''' <summary>
    ''' The order path is kept separately because the order file is uploaded only at d = 7, after
    ''' Ubicación has moved on to the item file.
    ''' </summary>
    Dim ImportOrderItemInvoiceItem As String

    ''' <summary>
    ''' Repaints the gradient background when either colour picker changes. It records both colour
    ''' names so that _Closing can store them in the configuration file.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, _
    BottomRightColor.ColorChanged

        Me.Refresh()

        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString

    End Sub

    ''' <summary>
    ''' Fills the client area with a diagonal gradient from TopLeftColor to BottomRightColor.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim brush As Drawing.Brush

        ' Any drawing error is swallowed, which leaves the background unpainted. The Finally block
        ' disposes the brush only if it was created.
        Try
            brush = New Drawing2D.LinearGradientBrush(Me.ClientRectangle, _
            TopLeftColor.Color, BottomRightColor.Color, _
            Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(brush, Me.ClientRectangle)
        Catch
        Finally
            If Not brush Is Nothing Then
                brush.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' On closing, writes back to ElriVo.xml the maximized flag, the two colour names and the
    ''' output folder, all under configuration/Usuario. Entries are matched by key, and keys not
    ''' found are not added. A missing file or missing section throws out of this handler.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        Dim physicalPath As String
        Dim ass As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        physicalPath = ass.Location
        Dim directory As String = physicalPath
        directory = System.IO.Path.GetDirectoryName(physicalPath)
        'leemos le archivo de configuracion
        Dim fi As New FileInfo(directory & "\ElriVo.xml")
        Dim doc As New Xml.XmlDocument
        ' Clearing the resolver stops the loader from fetching external resources, such as DTDs,
        ' that the file may reference.
        doc.XmlResolver = Nothing
        'cargamos el archivo xml de configuracion
        doc.Load(fi.FullName)

        Dim nodo As Xml.XmlNode      'para cada nodo de la coleccion que encuentre
        ' Only "add" elements with a "key" attribute are examined. The keys are prefixed with the
        ' form's Name, so each form keeps its own entries.
        For Each nodo In doc.Item("configuration").Item("Usuario")
            If nodo.Name = "add" Then
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    ' The value is stored as "1" when the window is maximized and "0" for any
                    ' other state.
                    If Me.WindowState = FormWindowState.Maximized Then
                        nodo.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        nodo.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    nodo.Attributes.GetNamedItem("value").Value = Me.Color1
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    nodo.Attributes.GetNamedItem("value").Value = Me.Color2
                End If
                If nodo.Attributes.GetNamedItem("key").Value = "UbicaciónTxt" Then
                    nodo.Attributes.GetNamedItem("value").Value = Principal.UbicaciónTxt
                End If
            End If
        Next
        'guardamos el archivo de configuracion xml 
        doc.Save(fi.FullName)

    End Sub
    ''' <summary>
    ''' Loads the shared configuration and prepares the date boxes and tables. It then runs the full
    ''' export right away, so opening the form already generates and uploads files for any boxes
    ''' that are checked.
    ''' </summary>
    Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Principal.Configuraciones()

        ' Lets the worker thread started in GenerarInterfaz change the progress bar, the cursor
        ' and the Enabled state without the cross-thread check throwing.
        Control.CheckForIllegalCrossThreadCalls = False

        Texto()

        GenerarInterfaz()

    End Sub

    Private Sub cmdProcesar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProcesar.Click

        GenerarInterfaz()

    End Sub

    ''' <summary>
    ''' Despite their names, the first argument is passed as the local source file and the second as
    ''' the remote address. This matches the order UploadFile expects, and the callers pass the
    ''' local path first and the FTP URL second.
    ''' </summary>
    Private Sub Subir_Archivo(ByVal Url As String, ByVal Path_Archivo As String, ByVal usuario As String, ByVal password As String)
        Try
            ' Shows the upload progress dialog and uses a 2500 ms connection timeout. With
            ' DoNothing, a cancel from that dialog does not throw. Any other failure is only shown
            ' in a message box, so GenerarInterfaz carries on with the next kind.
            My.Computer.Network.UploadFile(Url, Path_Archivo, usuario, password, True, 2500, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
            Principal.Mensaje("Archivo enviado con éxito")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error de conexión", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the form after a run. It empties the current rows, puts both dates back to today,
    ''' unchecks every box and zeroes the progress bar.
    ''' </summary>
    Private Sub Limpiar()
        dtDescripcion.Rows.Clear()

        Fecha1.ResetText()
        Fecha1.Text = Now.ToShortDateString
        Fecha2.ResetText()
        Fecha2.Text = Now.ToShortDateString
        ' Me.Controls lists only direct children, so a CheckBox placed inside a container is not
        ' reached here, nor in Verificar or RecorrerSistemas.
        For Each Ctrl As Control In Me.Controls
            If Ctrl.GetType.Equals(GetType(CheckBox)) Then
                Try
                    Dim tx As CheckBox
                    tx = Ctrl
                    tx.Checked = False
                Catch ex As Exception
                End Try
            End If
        Next
        aux = 0
        ProgressBar1.Value = 0
    End Sub

    ''' <summary>
    ''' Returns True when at least one CheckBox is checked. As a side effect it stores the total
    ''' CheckBox count in aux, which RecorrerSistemas needs first, so this must run before it.
    ''' </summary>
    Private Function Verificar() As Boolean
        Dim Ctrl As Control
        Dim i As Integer = 0
        aux = 0
        For Each Ctrl In Me.Controls
            If Ctrl.GetType.Equals(GetType(CheckBox)) Then
                ' Every CheckBox counts toward aux, checked or not, because RecorrerSistemas steps
                ' the bar once per box.
                aux = aux + 1
                Try
                    Dim tx As CheckBox
                    tx = Ctrl
                    If tx.Checked Then
                        i = i + 1
                    End If
                Catch ex As Exception
                End Try
            End If
        Next
        If i = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Runs on the worker thread started by GenerarInterfaz. For each checked box it passes the
    ''' DetalleSistema held in the box's Tag to Procesar, advancing the bar once per box.
    ''' </summary>
    Private Sub RecorrerSistemas()

        Dim Ctrl As Control
        Dim dts As DataTable
        ProgressBar1.Minimum = 0
        ProgressBar1.Maximum = aux
        ProgressBar1.Step = 1
        For Each Ctrl In Me.Controls
            'Verifica si el control es de tipo checkbox
            If Ctrl.GetType.Equals(GetType(CheckBox)) Then
                Try
                    Dim Chk As CheckBox
                    Chk = CType(Ctrl, System.Windows.Forms.CheckBox)
                    If Chk.Checked Then
                        Dim d As DetalleSistema
                        ' The Tag must hold a DetalleSistema; the implicit conversion relies on
                        ' Option Strict being off.
                        d = Chk.Tag
                        Dim j As String
                        j = d.CodigoSistema & d.NombreSistema & d.Ubicacion

                        Procesar(d)
                    End If
                    ' Any exception for a box is swallowed and also skips this step, so the bar
                    ' can stop short of aux.
                    ProgressBar1.PerformStep()

                Catch ex As Exception
                End Try

            End If
        Next

    End Sub

    ''' <summary>
    ''' Checks that the server at direccionPagina answers, with the form disabled and a wait cursor
    ''' shown during the request. On failure it reports that there is no connection. The
    ''' DetalleSistema argument is not otherwise used.
    ''' </summary>
    Private Sub Procesar(ByVal d As DetalleSistema)

        Dim direcBase As String
        Dim dir As String
        dir = d.Ubicacion

        Try
            Me.Refresh()
            Dim reader As StreamReader
            Dim Des As StreamWriter
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Me.Cursor = Cursors.WaitCursor
            ' Disabling the form blocks further clicks while the request is pending. The outer
            ' Finally enables it again on every path, including the Exit Sub exits.
            Me.Enabled = False
            Try


                Dim http As HttpWebRequest
                http = HttpWebRequest.Create(direccionPagina)
                http.KeepAlive = False
                ' GetResponse throws WebException when the host cannot be reached or answers with
                ' an error status, which sends control to the Catch below.
                http.GetResponse()
                If http.HaveResponse <> True Then
                    MsgBox("No se pudo realizar la conexión con el Servidor de actualizaciones." & Chr(13) & Chr(10) & _
                    "Verfique si está conectado a Internet.", MsgBoxStyle.Information, "Generar Txt")
                    Exit Sub
                End If

            Catch ex As WebException
                MsgBox("No se pudo realizar la conexión con el Servidor de actualizaciones." & Chr(13) & Chr(10) & _
                "Verfique si está conectado a Internet.", MsgBoxStyle.Exclamation, "Generar Txt")
                Exit Sub

            Finally

            End Try
        Catch ex As Exception
            ' Errors other than WebException, such as an empty or malformed direccionPagina, end
            ' up here and are shown in full.
            MsgBox(ex.ToString)
        Finally
            Me.Enabled = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ContextMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContextMenu1.Popup

        Dim cm As ContextMenu = CType(sender, ContextMenu)
        Dim ctrl As CheckBox = CType(cm.SourceControl, CheckBox)
        Dim d As DetalleSistema = ctrl.Tag

    End Sub

    ''' <summary>
    ''' Opens the folder picker from the CheckBox context menu. The chosen folder applies to every
    ''' export kind, not only to the box clicked. The cast throws InvalidCastException if the menu
    ''' was opened on a control that is not a CheckBox.
    ''' </summary>
    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click

        Dim mi As MenuItem = CType(sender, MenuItem)
        Dim ctrl As CheckBox = CType(mi.GetContextMenu.SourceControl, CheckBox)
        buscar_direccion()

    End Sub
    ''' <summary>
    ''' Current export kind, and also the loop counter of GenerarInterfaz. The mapping is: 1 region
    ''' users (CheckBox1), 2 stores (CheckBox3), 3 routes (CheckBox7), 4 stock (CheckBox5), 5 visits
    ''' (CheckBox6), 6 orders and 7 order items (both CheckBox8), 8 quotas (CheckBox2).
    ''' </summary>
    Dim d As Integer
    ''' <summary>
    ''' Builds the date filter for the current kind from the two date boxes. Only kinds 4, 6, 7 and
    ''' 8 get a filter; for every other kind condiciones stays empty. Each fragment begins with AND
    ''' and is passed as is to the CARGAR_* call.
    ''' </summary>
    Private Sub armar_condiciones()
        condiciones = ""
        ' A date box whose trimmed text is empty drops that bound. With both boxes empty, no date
        ' filter is added at all.
        If d = 4 Or d = 6 Or d = 7 Or d = 8 Then
            If d = 4 And CheckBox5.Checked Then
                If Fecha1.Text.Trim.Length <> 0 And Fecha2.Text.Trim.Length <> 0 Then
                    ' Both dates present gives an inclusive range on PS.FECGRA, and each date is
                    ' inlined as text inside CAST(... AS DATETIME). With only Fecha1 filled, only
                    ' the lower bound is added.
                    condiciones &= "AND PS.FECGRA >= CAST('" & Fecha1.FechaCadena & "' AS DATETIME) AND PS.FECGRA <= CAST('" & Fecha2.FechaCadena & "' AS DATETIME) "
                End If
                If Fecha1.Text.Trim.Length <> 0 And Fecha2.Text.Trim.Length = 0 Then
                    condiciones &= "AND PS.FECGRA >= CAST('" & Fecha1.FechaCadena & "' AS DATETIME) "
                End If
                If Fecha1.Text.Trim.Length = 0 And Fecha2.Text.Trim.Length <> 0 Then
                    condiciones &= "AND PS.FECGRA <= CAST('" & Fecha2.FechaCadena & "' AS DATETIME) "
                End If
            End If
            ' And binds tighter than Or, so this reads d = 6 Or (d = 7 And CheckBox8.Checked). The
            ' callers reach d = 6 only when CheckBox8 is checked, so both order kinds filter on
            ' PR.FECHAPRESUPUESTO under the same box.
            If d = 6 Or d = 7 And CheckBox8.Checked Then
                If Fecha1.Text.Trim.Length <> 0 And Fecha2.Text.Trim.Length <> 0 Then
                    condiciones &= "AND PR.FECHAPRESUPUESTO >= CAST('" & Fecha1.FechaCadena & "' AS DATETIME) AND PR.FECHAPRESUPUESTO <= CAST('" & Fecha2.FechaCadena & "' AS DATETIME) "
                End If
                If Fecha1.Text.Trim.Length <> 0 And Fecha2.Text.Trim.Length = 0 Then
                    condiciones &= "AND PR.FECHAPRESUPUESTO >= CAST('" & Fecha1.FechaCadena & "' AS DATETIME) "
                End If
                If Fecha1.Text.Trim.Length = 0 And Fecha2.Text.Trim.Length <> 0 Then
                    condiciones &= "AND PR.FECHAPRESUPUESTO <= CAST('" & Fecha2.FechaCadena & "' AS DATETIME) "
                End If
            End If
            ' The quota filter needs both boxes filled, but it uses only the month and year of
            ' Fecha1 to match M.MES and M.AÑO. Fecha2's value is ignored.
            If d = 8 And CheckBox2.Checked Then
                If Fecha1.Text.Trim.Length <> 0 And Fecha2.Text.Trim.Length <> 0 Then
                    condiciones &= " AND DATEPART(MONTH,'" & Fecha1.FechaCadena & "') = M.MES AND DATEPART(YEAR,'" & Fecha1.FechaCadena & "')= M.AÑO"
                End If
            End If

        End If
    End Sub


    ''' <summary>
    ''' Lets the user pick the output folder and stores it in Principal.UbicaciónTxt, the label and
    ''' ElriVo.xml. In the same pass over the file it reads the stored gradient colours back into
    ''' the colour pickers.
    ''' </summary>
    Private Sub buscar_direccion()
        FolderBrowser.Description = "Seleccione una Direccion para el Archivo"
        FolderBrowser.ShowNewFolderButton = True
        FolderBrowser.RootFolder = Environment.SpecialFolder.Desktop
        If FolderBrowser.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Ubicación = FolderBrowser.SelectedPath
        Else
            ' Cancelling clears the folder. generar_nombre_archivo then builds no file path until
            ' a folder is chosen again.
            Ubicación = ""
        End If

        Principal.UbicaciónTxt = Ubicación
        Label7.Text = Ubicación
        '======================================================================================
        '======================================================================================
        'Para cambiar la ubuicacion en el move.
        Dim physicalPath As String
        Dim ass As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        physicalPath = ass.Location
        Dim directory As String = physicalPath
        directory = System.IO.Path.GetDirectoryName(physicalPath)
        'leemos le archivo de configuracion
        Dim fi As New FileInfo(directory & "\ElriVo.xml")
        Dim doc As New Xml.XmlDocument
        doc.XmlResolver = Nothing
        'cargamos el archivo xml de configuracion
        doc.Load(fi.FullName)

        ' Unlike _Closing, this loop reads the Color1 and Color2 entries into the pickers rather
        ' than writing them.
        For Each nodo As Xml.XmlNode In doc.Item("configuration").Item("Usuario")
            If nodo.Name = "add" Then
                If nodo.Attributes.GetNamedItem("key").Value = "UbicaciónTxt" Then
                    nodo.Attributes.GetNamedItem("value").Value = Principal.UbicaciónTxt
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    Me.TopLeftColor.Color = ColorDesdeNombre(nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    Me.BottomRightColor.Color = ColorDesdeNombre(nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If

            End If
        Next
        'guardamos el archivo de configuracion xml 
        doc.Save(fi.FullName)
        '=======================================================================================
        '=======================================================================================

    End Sub

    ''' <summary>
    ''' Checks the seven export boxes, CheckBox1 to CheckBox8 except CheckBox4, which covers every
    ''' export kind listed for d.
    ''' </summary>
    Private Sub chequearTodo()
        CheckBox1.Checked = True
        CheckBox2.Checked = True
        CheckBox3.Checked = True

        CheckBox5.Checked = True
        CheckBox6.Checked = True
        CheckBox7.Checked = True
        CheckBox8.Checked = True

    End Sub

    ''' <summary>
    ''' Sets Ubicación, and the per-kind path field, to folder\Import&lt;Kind&gt;_&lt;FECHA&gt;.txt
    ''' for the current d when that kind's box is checked. Otherwise Ubicación is left as the bare
    ''' folder. A fresh timestamp is taken on each call, so files made in one run can differ in
    ''' their seconds.
    ''' </summary>
    Private Sub generar_nombre_archivo()

        generar_fecha()
        Ubicación = Principal.UbicaciónTxt
        ' With no folder chosen, no file name is built and Ubicación stays empty.
        If Ubicación.Trim.Length > 0 Then
            If d = 1 And CheckBox1.Checked Then

                Ubicación &= "\ImportRegionUser_" & FECHA & ".txt"
                ImportRegionUser = Ubicación
                nombreArchivo = "ImportRegionUser_" & FECHA & ".txt" 'Para enviar por ftp

            End If

            ' The quota path is stored in ImportStore. Only Ubicación and nombreArchivo are used
            ' for the upload at d = 8.
            If d = 8 And CheckBox2.Checked Then
                Ubicación &= "\ImportQuota_" & FECHA & ".txt"
                ImportStore = Ubicación
                nombreArchivo = "ImportQuota_" & FECHA & ".txt" 'Para enviar por ftp
            End If

            If d = 2 And CheckBox3.Checked Then
                Ubicación &= "\ImportStore_" & FECHA & ".txt"
                ImportStore = Ubicación
                nombreArchivo = "ImportStore_" & FECHA & ".txt" 'Para enviar por ftp
            End If

            If d = 4 And CheckBox5.Checked Then
                Ubicación &= "\ImportStock_" & FECHA & ".txt"
                ImportStock = Ubicación
                nombreArchivo = "ImportStock_" & FECHA & ".txt" 'Para enviar por ftp
            End If

            If d = 5 And CheckBox6.Checked Then
                Ubicación &= "\ImportVisit_" & FECHA & ".txt"
                ImportVisit = Ubicación
                nombreArchivo = "ImportVisit_" & FECHA & ".txt" 'Para enviar por ftp
            End If

            If d = 3 And CheckBox7.Checked Then
                Ubicación &= "\ImportRoute_" & FECHA & ".txt"
                ImportRoute = Ubicación
                nombreArchivo = "ImportRoute_" & FECHA & ".txt" 'Para enviar por ftp
            End If

            ' Prepares the item file name here, with this call's timestamp, so that d = 7 can
            ' reuse it.
            If d = 6 And CheckBox8.Checked Then

                Ubicación &= "\ImportOrderInvoice_" & FECHA & ".txt"
                ImportOrderInvoice = Ubicación

                nombreArchivo = "ImportOrderInvoice_" & FECHA & ".txt" 'Para enviar por ftp
                nombreArchivo2 = "ImportOrderItemInvoiceItem_" & FECHA & ".txt"

            End If
            ' At d = 7 the path is rebuilt from the folder and nombreArchivo2, and nombreArchivo
            ' is left untouched. nombreArchivo therefore still names the order file when
            ' GenerarInterfaz uploads both files.
            If d = 7 And CheckBox8.Checked Then
                Ubicación = Principal.UbicaciónTxt & "\" & nombreArchivo2
                ImportOrderItemInvoiceItem = Ubicación
            End If

        End If
    End Sub

    ''' <summary>
    ''' Cuts the stamp from the current short date and long time by position. It assumes text of the
    ''' forms dd/MM/yyyy and HH:mm:ss, with Mid being 1-based. For a time of 14:05:09, the pieces
    ''' are HH "14", MIN "05" and SS "09", so FECHA ends in "140509".
    ''' </summary>
    Private Sub generar_fecha()
        DD = Mid(Now.ToShortDateString, 1, 2)
        MM = Mid(Now.ToShortDateString, 4, 2)
        AA = Mid(Now.ToShortDateString, 7, 4)
        HH = Mid(Now.ToLongTimeString, 1, 2)
        MIN = Mid(Now.ToLongTimeString, 4, 2)
        SS = Mid(Now.ToLongTimeString, 7, 2)
        FECHA = AA & MM & DD & HH & MIN & SS
    End Sub

    ''' <summary>
    ''' Creates the two empty tables and shows the stored output folder. Both date boxes start at
    ''' yesterday.
    ''' </summary>
    Private Sub Texto()
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")

        Label10.Text = "Para cambiar la dirección, haga click derecho"
        Label7.Text = Principal.UbicaciónTxt

        Dim hoy As DateTime
        ' Assigning the short date text back to a DateTime drops the time of day, and AddDays(-1)
        ' then gives yesterday. Fecha2 copies Fecha1's text.
        hoy = Now.ToShortDateString
        hoy = hoy.AddDays(-1)
        Fecha1.ResetText()
        Fecha1.Text = hoy
        Fecha2.Text = Fecha1.Text

    End Sub

    ''' <summary>
    ''' Loads the rows of the current kind when its box is checked. If the result is empty and d is
    ''' below 6 or equal to 8, it advances d, renames the file and tries the next kind through
    ''' Ver_tipo_Import2, which calls back here. One call can therefore skip several kinds. Because
    ''' d is also GenerarInterfaz's loop counter, the skipped kinds are not visited again in that
    ''' run.
    ''' </summary>
    Private Sub Ver_tipo_Import()
        ' Clearing first ensures that an unchecked kind leaves an empty table rather than the
        ' previous kind's rows, so no file is written for it.
        dtDescripcion.Rows.Clear()

        If d = 1 And CheckBox1.Checked Then
            dtDescripcion = SentImport.CARGAR_ImportRegionUser(Principal.EmpCodigo)
        End If
        If d = 8 And CheckBox2.Checked Then
            armar_condiciones()
            dtDescripcion = SentImport.CARGAR_ImportQuota(Principal.EmpCodigo, condiciones)
        End If
        If d = 2 And CheckBox3.Checked Then
            armar_condiciones()
            dtDescripcion = SentImport.CARGAR_ImportStore(Principal.EmpCodigo, condiciones)
        End If
        If d = 4 And CheckBox5.Checked Then
            armar_condiciones()
            dtDescripcion = SentImport.CARGAR_ImportStock(Principal.EmpCodigo, Me.Fecha1.FechaCadena, Me.Fecha2.FechaCadena, condiciones)
        End If
        If d = 5 And CheckBox6.Checked Then
            armar_condiciones()
            dtDescripcion = SentImport.CARGAR_ImportVisit(Principal.EmpCodigo, Me.Fecha1.FechaCadena, Me.Fecha2.FechaCadena, condiciones)
        End If
        If d = 3 And CheckBox7.Checked Then
            armar_condiciones()
            dtDescripcion = SentImport.CARGAR_DATOS(Principal.EmpCodigo, condiciones)
        End If
        If d = 6 And CheckBox8.Checked Then
            armar_condiciones()
            dtDescripcion = SentImport.CARGAR_ImportOrderInvoice(Principal.EmpCodigo, condiciones)
        End If

        If d = 7 And CheckBox8.Checked Then
            armar_condiciones()
            dtDescripcion = SentImport.CARGAR_ImportOrderItemInvoice(Principal.EmpCodigo, condiciones)
        End If

        ' The skipping stops at kind 6 because neither 6 nor 7 qualifies. An empty quota kind (d =
        ' 8) moves d to 9, which ends GenerarInterfaz's loop.
        If dtDescripcion.Rows.Count <= 0 Then
            If d < 6 Or d = 8 Then
                d = d + 1
                generar_nombre_archivo()
                Ver_tipo_Import2()
            End If

            If d = 8 Then
                Limpiar()
                Exit Sub
            End If
        End If
        If dtDescripcion.Rows.Count > 0 Then
            cantidad_registros = dtDescripcion.Rows.Count
            Principal.Mensaje(cantidad_registros & " - Registros a Exportar")
        End If

    End Sub

    ''' <summary>
    ''' Writes one tab-separated line per row of dtDescripcion to Ubicación, using file number 1.
    ''' The line layout depends on d. OpenMode.Output replaces any earlier content of that path. A
    ''' DBNull in any column read into a String throws, and the Catch then abandons the rest of the
    ''' file.
    ''' </summary>
    Private Sub Crear_Archivo()
        Dim DI As String
        Dim ItemOrderAnterior As String
        Dim ContadorSecuencialRenglon As Integer 'AGREGADO
        Dim ContadorSecuencialArtiulo As Integer 'AGREGADO
        Try
            '====================================================================
            'consistencia para el archivo vacío
            '====================================================================
            TxtGenerado = 0
            ' Even with no rows, the file is created, left empty and closed, and TxtGenerado stays
            ' 0.
            FileOpen(1, Ubicación, OpenMode.Output, OpenAccess.Write)
            Dim i As Long
            For i = 0 To dtDescripcion.Rows.Count - 1
                ' Region users: a code of "001" marks the top row. It gets type TERRI, the fixed
                ' name and empty user fields. Every other region becomes a ZONE with the fixed
                ' parent code and its own user.
                If d = 1 And CheckBox1.Checked Then
                    TxtGenerado = 1
                    temp01 = dtDescripcion.Rows(i)("CDREGION")
                    If temp01 = "001" Then
                        temp02 = "TERRI"
                        temp12 = ""
                        temp11 = ""
                    Else
                        temp02 = "ZONE"
                        temp12 = "EJEMPLO"
                    End If
                    If temp01 = "001" Then
                        temp03 = "EJEMPLO SA"
                    Else
                        temp03 = dtDescripcion.Rows(i)("DSREGION")
                    End If
                    ' Status 1 gives ACT and 0 gives DEACT. Any other value leaves the text from
                    ' the previous row, because the buffers are fields.
                    If dtDescripcion.Rows(i)("CDREGIONSTATUS") = 1 Then
                        temp04 = "ACT"
                    ElseIf dtDescripcion.Rows(i)("CDREGIONSTATUS") = 0 Then
                        temp04 = "DEACT"
                    End If

                    If temp01 = "001" Then
                        temp05 = ""
                    Else
                        temp05 = dtDescripcion.Rows(i)("CDUSER")
                    End If

                    temp06 = dtDescripcion.Rows(i)("NMFIRSTNAME")

                    ' An empty first or last name falls back to the region description.
                    If temp06 = "" Then
                        temp06 = dtDescripcion.Rows(i)("DSREGION")
                    End If

                    temp07 = dtDescripcion.Rows(i)("NMLASTNAME")
                    If temp07 = "" Then
                        temp07 = dtDescripcion.Rows(i)("DSREGION")
                    End If
                    temp08 = dtDescripcion.Rows(i)("NROPHONE1")
                    temp09 = dtDescripcion.Rows(i)("NROPHONE2")
                    temp10 = dtDescripcion.Rows(i)("EMAIL")
                    If temp01 = "001" Then
                        temp11 = ""
                    Else
                        If dtDescripcion.Rows(i)("CDSTATUS") = 1 Then
                            temp11 = "ACT"
                        ElseIf dtDescripcion.Rows(i)("CDSTATUS") = 0 Then
                            temp11 = "DEACT"
                        End If
                    End If

                    ' The code is renamed only after every check on "001" above has run; moving
                    ' this line earlier would send the top row down the ZONE paths.
                    If temp01 = "001" Then
                        temp01 = "EJEMPLO"
                    End If
                    ' Twelve fields, in this order: code, type, name, status, parent, user, first
                    ' name, last name, two phones, email and user status.
                    AUX10 = temp01 + vbTab + temp02 + vbTab + temp03 + vbTab + temp04 + vbTab + temp12 + vbTab + temp05 + vbTab + temp06 + vbTab + temp07 + vbTab + temp08 + vbTab + temp09 + vbTab + temp10 + vbTab + temp11
                End If

                ' Stores: fourteen fields with a fixed "LATAM" third column and fixed trailing
                ' values "0", "", "" and "". An empty address is replaced by the region code.
                If 2 = d And CheckBox3.Checked Then
                    TxtGenerado = 1
                    temp01 = dtDescripcion.Rows(i)("cdStore")
                    If dtDescripcion.Rows(i)("CDSTATUS") = 1 Then
                        temp02 = "ACT"
                    ElseIf dtDescripcion.Rows(i)("CDSTATUS") = 0 Then
                        temp02 = "DEACT"
                    End If
                    temp03 = "LATAM"
                    temp04 = dtDescripcion.Rows(i)("dsName")
                    temp05 = dtDescripcion.Rows(i)("dsCorporateName")
                    temp06 = dtDescripcion.Rows(i)("cdClass1")
                    temp07 = dtDescripcion.Rows(i)("cdClass2")
                    temp08 = dtDescripcion.Rows(i)("cdCity")
                    temp09 = dtDescripcion.Rows(i)("cdRegion")

                    temp10 = dtDescripcion.Rows(i)("nmAddress")
                    If temp10 = "" Then
                        temp10 = temp09
                    End If

                    temp11 = "0"
                    temp12 = ""
                    temp13 = ""
                    temp14 = ""

                    AUX10 = temp01 + vbTab + temp02 + vbTab + temp03 + vbTab + temp04 + vbTab + temp05 + vbTab + temp06 + vbTab + _
                            temp07 + vbTab + temp08 + vbTab + temp09 + vbTab + temp10 + vbTab + temp11 + vbTab + temp12 + vbTab + temp13 + vbTab + temp14


                End If

                ' Routes: three fields, which are code, name and ACT or DEACT status.
                If d = 3 And CheckBox7.Checked Then
                    TxtGenerado = 1
                    temp01 = dtDescripcion.Rows(i)("CDROUTE")
                    temp02 = dtDescripcion.Rows(i)("NMROUTE")
                    If dtDescripcion.Rows(i)("CDSTATUS") = 1 Then
                        temp03 = "ACT"
                    ElseIf dtDescripcion.Rows(i)("CDSTATUS") = 0 Then
                        temp03 = "DEACT"
                    End If

                    AUX10 = temp01 + vbTab + temp02 + vbTab + temp03

                End If

                ' Stock rows are filled only when CODIGO converts to an integer between 10000 and
                ' 9999999. For example, 12345 passes while 123 leaves the buffers untouched. CInt
                ' throws on a non-numeric code, which ends the file.
                If d = 4 And CheckBox5.Checked Then
                    TxtGenerado = 1

                    temp12 = dtDescripcion.Rows(i)("CODIGO")
                    Dim IntCodigo As Integer
                    IntCodigo = CInt(temp12)
                    If IntCodigo > 9999 Then
                        If IntCodigo < 10000000 Then

                            temp01 = dtDescripcion.Rows(i)("CDPRODUCT")
                            temp02 = dtDescripcion.Rows(i)("CDWAREHOUSE")
                            temp03 = dtDescripcion.Rows(i)("VLMONTHAMOUNT")
                            temp04 = dtDescripcion.Rows(i)("SADLOINICIAL")
                            temp05 = dtDescripcion.Rows(i)("VLRECEIVEDQUANTITY")
                            temp06 = dtDescripcion.Rows(i)("VLDISPATCHEDQUANTITY")
                            ' Decimal points become commas and the values are trimmed before they
                            ' are written.
                            temp03 = temp03.Replace(".", ",")
                            temp04 = temp04.Replace(".", ",")
                            temp05 = temp05.Replace(".", ",")
                            temp06 = temp06.Replace(".", ",")
                            temp03 = temp03.Trim
                            temp04 = temp04.Trim
                            temp05 = temp05.Trim
                            temp06 = temp06.Trim
                            ' When the received quantity is 0, the computed column is 0. Otherwise
                            ' it is VLMONTHAMOUNT times SADLOINICIAL, both read through Val.
                            If Val(temp05) = 0 Then
                                temp09 = 0
                            Else
                                temp09 = Val(temp03) * Val(temp04)
                            End If

                            temp10 = temp05

                            temp07 = Fecha1.Text
                            ' Reorders the dd/MM/yyyy text of Fecha1 into yyyy-MM-dd by fixed
                            ' positions, so the text must be at least 10 characters long.
                            temp07 = temp07.Substring(6, 4) + "-" + temp07.Substring(3, 2) + "-" + temp07.Substring(0, 2)

                            temp12 = "ACT"

                            temp11 = temp04
                            ' A negative initial balance, or a product code that is not 5 or 6
                            ' characters long, blanks the buffers. The write block below then
                            ' skips the row.
                            If Val(temp11) < 0 Or temp01.Length < 5 Or temp01.Length > 6 Then
                                temp01 = ""
                                temp02 = ""
                                temp03 = ""
                                temp04 = ""
                                temp05 = ""
                                temp06 = ""
                                temp07 = ""
                                temp09 = ""
                                temp12 = ""
                            End If
                        End If
                    Else
                        'si el tamaño del codigo del producto es menor al SADO requerido no procesar datos
                    End If
                End If

                ' Visits: six fields. The visit id is the region and store codes, each padded to 4
                ' digits, followed by the visit instance. The region and store columns are written
                ' unpadded, and the last field is always FINAL.
                If d = 5 And CheckBox6.Checked Then
                    TxtGenerado = 1
                    'Se agregaron los codigos de la region
                    temp01 = dtDescripcion.Rows(i)("CDVISITINSTANCE")
                    temp07 = dtDescripcion.Rows(i)("CDSTORE")

                    ' The loop runs from the current length to 3, which adds 4 minus the length
                    ' zeros. For example, "12" becomes "0012"; codes of 4 or more characters are
                    ' left as they are.
                    If temp07.Length < 4 Then
                        For pos As Integer = temp07.Length To 3 'crear hasta 4, se uso 4 por las variables
                            temp07 = "0" & temp07
                        Next
                    End If

                    temp08 = dtDescripcion.Rows(i)("CDREGION")
                    If temp08.Length < 4 Then
                        For pos As Integer = temp08.Length To 3 'crear hasta 4, se uso 4 por las variables
                            temp08 = "0" & temp08
                        Next
                    End If
                    ' With region "7", store "12" and instance "345", the id is "0007" & "0012" &
                    ' "345", which gives "00070012345".
                    temp01 = temp08 & temp07 & temp01
                    temp02 = dtDescripcion.Rows(i)("CDREGION")

                    temp03 = dtDescripcion.Rows(i)("CDSTORE")
                    temp04 = dtDescripcion.Rows(i)("CDUSER")
                    temp05 = dtDescripcion.Rows(i)("DTSTART")

                    temp06 = "FINAL"

                    AUX10 = temp01 + vbTab + temp02 + vbTab + temp03 + vbTab + temp04 + vbTab + temp05 + vbTab + temp06

                End If

                ' Orders and invoices: sixteen fields, with the fixed values APPRO and LIBER. Two
                ' columns come from extra lookups, keyed by this row's PRESUPUESTO and
                ' CODIGOVENTA.
                If d = 6 And CheckBox8.Checked Then
                    TxtGenerado = 1

                    temp01 = dtDescripcion.Rows(i)("CDORDER")
                    temp02 = dtDescripcion.Rows(i)("CDCREATIONUSER")
                    temp03 = dtDescripcion.Rows(i)("CDSTORE")
                    temp04 = dtDescripcion.Rows(i)("CDREGION")
                    temp05 = dtDescripcion.Rows(i)("DTORDER")
                    temp06 = dtDescripcion.Rows(i)("VIDISCUONTTOTAL")
                    temp06 = temp06.Trim
                    temp07 = dtDescripcion.Rows(i)("VITOTALORDER")
                    temp07 = temp07.Trim
                    temp09 = dtDescripcion.Rows(i)("CDROUTE")
                    temp10 = "APPRO"
                    temp11 = dtDescripcion.Rows(i)("CDINVOICE")
                    temp12 = dtDescripcion.Rows(i)("DSDISPLAYTEXT")
                    temp13 = dtDescripcion.Rows(i)("DTINVOICE")
                    temp14 = dtDescripcion.Rows(i)("VITOTALINVOICE")
                    temp14 = temp14.Trim
                    temp16 = "LIBER"
                    PRESUPUESTO = dtDescripcion.Rows(i)("PRESUPUESTO")
                    CODIGOVENTA = dtDescripcion.Rows(i)("CODIGOVENTA")

                    '===============================================================================
                    'AGREGADO
                    temp08 = Principal.funcion.DescripcionALVIREN_Tabla("COUNT(CODPRESUPUESTO)", "PRESUPUESTOVENTASDETALLE", "CODPRESUPUESTO", PRESUPUESTO)
                    ' The line count from PRESUPUESTOVENTASDETALLE goes through CDec and back to a
                    ' String, so a non-numeric result throws and ends the file.
                    temp08 = CDec(temp08)

                    ' The sold quantity is requested as STR(SUM(CANTIDADVENTA),20,0), which pads
                    ' it to 20 characters, so it is trimmed.
                    temp15 = Principal.funcion.DescripcionALVIREN_Tabla("STR(SUM(CANTIDADVENTA),20,0)", "VENTASDETALLE", "CODVENTA", CODIGOVENTA)
                    temp15 = temp15.Trim
                    '===============================================================================

                    temp06 = temp06.Replace(".", ",")
                    ' Only the three money values get comma decimals; temp08 and temp15 are
                    ' written as looked up.
                    temp07 = temp07.Replace(".", ",")
                    temp14 = temp14.Replace(".", ",")

                    ' The order of the fields is: order, user, store, region, order date,
                    ' discount, order total, line count, route, APPRO, invoice, text, invoice
                    ' date, invoice total, sold quantity, LIBER.
                    AUX10 = _
                        temp01 + vbTab + temp02 + vbTab + temp03 + vbTab + _
                        temp04 + vbTab + temp05 + vbTab + temp06 + vbTab + _
                        temp07 + vbTab + temp08 + vbTab + temp09 + vbTab + _
                        temp10 + vbTab + temp11 + vbTab + temp12 + vbTab + _
                        temp13 + vbTab + temp14 + vbTab + temp15 + vbTab + _
                        temp16
                End If

                ' Order items: ten fields. Two running counters number the lines, and they depend
                ' on rows with the same order and the same invoice arriving next to each other.
                If d = 7 And CheckBox8.Checked Then
                    TxtGenerado = 1
                    temp01 = dtDescripcion.Rows(i)("CDORDER")
                    temp02 = dtDescripcion.Rows(i)("CDPRODUCT")
                    temp07 = dtDescripcion.Rows(i)("CDINVOICE")

                    ' The counter restarts at 1 whenever CDINVOICE differs from the previous row.
                    ' For example, invoices A, A, B give 1, 2, 1.
                    If ItemOrderAnterior = temp07 Then
                        ContadorSecuencialArtiulo += 1
                        temp08 = CStr(ContadorSecuencialArtiulo)
                    Else
                        ContadorSecuencialArtiulo = 0
                        ItemOrderAnterior = temp07
                        ContadorSecuencialArtiulo += 1
                        temp08 = CStr(ContadorSecuencialArtiulo)
                    End If
                    ' The same rule numbers lines within each CDORDER into temp03. For example,
                    ' orders X, X, X, Y give 1, 2, 3, 1.
                    If DI = temp01 Then
                        ContadorSecuencialRenglon += 1
                        temp03 = CStr(ContadorSecuencialRenglon)
                    Else
                        ContadorSecuencialRenglon = 0
                        DI = temp01
                        ContadorSecuencialRenglon += 1
                        temp03 = CStr(ContadorSecuencialRenglon)
                    End If

                    temp04 = dtDescripcion.Rows(i)("NRQUANTITY")
                    temp05 = dtDescripcion.Rows(i)("VLDISCOUNT")
                    temp06 = dtDescripcion.Rows(i)("VlSUBTOTALORDER")
                    temp09 = dtDescripcion.Rows(i)("CODVENTAS")
                    ' Replaces the sale code in temp09 with the summed CANTIDADVENTA for that
                    ' sale, requested as a 20-character padded number and trimmed below.
                    temp09 = Principal.funcion.DescripcionALVIREN_Tabla("STR((SUM(CANTIDADVENTA)),20,0)", "VENTASDETALLE", "CODVENTA", temp09)

                    temp10 = dtDescripcion.Rows(i)("VlSUBTOTALINVOICE")

                    temp05 = temp05.Replace(".", ",")
                    temp06 = temp06.Replace(".", ",")
                    temp10 = temp10.Replace(".", ",")

                    temp04 = temp04.Trim
                    temp05 = temp05.Trim
                    temp06 = temp06.Trim
                    temp09 = temp09.Trim
                    temp10 = temp10.Trim


                    AUX10 = _
                       temp01 + vbTab + _
                       temp02 + vbTab + _
                       temp03 + vbTab + _
                       temp04 + vbTab + _
                       temp05 + vbTab + _
                       temp06 + vbTab + _
                       temp07 + vbTab + _
                       temp08 + vbTab + _
                       temp09 + vbTab + _
                       temp10
                End If

                ' Quotas: twelve fields. Which columns are filled depends on the quota definition
                ' code in CDQUOTADEF.
                If 8 = d And CheckBox2.Checked Then
                    TxtGenerado = 1
                    temp01 = dtDescripcion.Rows(i)("CDQUOTADEF")
                    temp02 = dtDescripcion.Rows(i)("CDQUOTA")

                    ' The org unit is written only for BP, ECO, LPPC and SS; every other code
                    ' writes an empty column.
                    If temp01.Trim = "BP" Or temp01.Trim = "ECO" Or temp01.Trim = "LPPC" Or temp01.Trim = "SS" Then
                        temp03 = dtDescripcion.Rows(i)("CDORGUNIT")
                    Else
                        temp03 = ""
                    End If

                    If temp01.Trim = "BP" Or temp01.Trim = "ECO" Or temp01.Trim = "LPPC" Or temp01.Trim = "SS" Then

                    Else
                        temp04 = ""
                    End If

                    temp05 = dtDescripcion.Rows(i)("CDREGION")

                    ' The fixed value "CM 00" goes only to SXPH and SXCSXPH. temp14 is empty for
                    ' every code.
                    If temp01.Trim = "SXPH" Or temp01.Trim = "SXCSXPH" Then
                        temp06 = "CM 00"
                    Else
                        temp06 = ""
                    End If

                    If temp01.Trim = "SXP" Or temp01.Trim = "SXCSXP" Then
                        temp14 = ""
                    Else
                        temp14 = "" '==========Agregado, dato no necesario para el caso ==========="

                    End If

                    temp07 = dtDescripcion.Rows(i)("VLQUOTA1")
                    ' The second and third quota values are kept only for the four SX codes, and
                    ' are empty for all others.
                    If temp01.Trim = "SXPH" Or temp01.Trim = "SXP" Or temp01.Trim = "SXCSXPH" Or temp01.Trim = "SXCSXP" Then
                        temp08 = dtDescripcion.Rows(i)("VLQUOTA2")
                        temp09 = dtDescripcion.Rows(i)("VLQUOTA3")
                    Else
                        temp08 = ""
                        temp09 = ""
                    End If

                    temp10 = dtDescripcion.Rows(i)("MES")
                    temp11 = dtDescripcion.Rows(i)("AÑO")

                    ' Builds yyyy-MM-01 from AÑO and MES, padding the month to two digits. For
                    ' example, MES 3 gives "<AÑO>-03-01". A MES outside 1 to 12 leaves only the
                    ' year.
                    Dim fechaCuota As String
                    fechaCuota = dtDescripcion.Rows(i)("AÑO")
                    If dtDescripcion.Rows(i)("MES") = "1" Then
                        fechaCuota = fechaCuota & "-" & "01" & "-01"
                    End If
                    If dtDescripcion.Rows(i)("MES") = "2" Then
                        fechaCuota = fechaCuota & "-" & "02" & "-01"
                    End If
                    If dtDescripcion.Rows(i)("MES") = "3" Then
                        fechaCuota = fechaCuota & "-" & "03" & "-01"
                    End If
                    If dtDescripcion.Rows(i)("MES") = "4" Then
                        fechaCuota = fechaCuota & "-" & "04" & "-01"
                    End If
                    If dtDescripcion.Rows(i)("MES") = "5" Then
                        fechaCuota = fechaCuota & "-" & "05" & "-01"
                    End If
                    If dtDescripcion.Rows(i)("MES") = "6" Then
                        fechaCuota = fechaCuota & "-" & "06" & "-01"
                    End If
                    If dtDescripcion.Rows(i)("MES") = "7" Then
                        fechaCuota = fechaCuota & "-" & "07" & "-01"
                    End If
                    If dtDescripcion.Rows(i)("MES") = "8" Then
                        fechaCuota = fechaCuota & "-" & "08" & "-01"
                    End If
                    If dtDescripcion.Rows(i)("MES") = "9" Then
                        fechaCuota = fechaCuota & "-" & "09" & "-01"
                    End If
                    If dtDescripcion.Rows(i)("MES") = "10" Then
                        fechaCuota = fechaCuota & "-" & "10" & "-01"
                    End If
                    If dtDescripcion.Rows(i)("MES") = "11" Then
                        fechaCuota = fechaCuota & "-" & "11" & "-01"
                    End If
                    If dtDescripcion.Rows(i)("MES") = "12" Then
                        fechaCuota = fechaCuota & "-" & "12" & "-01"
                    End If

                    temp13 = fechaCuota

                    If dtDescripcion.Rows(i)("CDSTATUS") = 1 Then
                        temp12 = "ACT"
                    ElseIf dtDescripcion.Rows(i)("CDSTATUS") = 0 Then
                        temp12 = "DEACT"
                    End If
                    temp07 = temp07.Replace(".", ",")
                    temp08 = temp08.Replace(".", ",")
                    temp09 = temp09.Replace(".", ",")
                    temp01 = temp01.Trim
                    temp02 = temp02.Trim
                    temp03 = temp03.Trim
                    temp04 = temp04.Trim
                    temp05 = temp05.Trim
                    temp06 = temp06.Trim
                    temp07 = temp07.Trim
                    ' Order of the fields: definition, quota, org unit, temp04, region, CM column,
                    ' empty column, three quota values, first-of-month date, status.
                    AUX10 = temp01 + vbTab + temp02 + vbTab + temp03 + vbTab + temp04 + vbTab + temp05 + vbTab + temp06 + vbTab + temp14 + vbTab + temp07 + vbTab + temp08 + vbTab + temp09 + vbTab + temp13 + vbTab + temp12
                End If

                ' Stock lines are written only when product, warehouse and month amount are all
                ' non-empty. Every other kind writes each row unconditionally.
                If d = 4 And CheckBox5.Checked Then
                    If temp01 <> "" And temp02 <> "" And temp03 <> "" Then
                        AUX10 = temp01 + vbTab + temp02 + vbTab + temp09 + vbTab + temp04 + vbTab + _
                        temp05 + vbTab + temp06 + vbTab + temp07 + vbTab + _
                        temp12
                        Dim tamaño As Long

                        tamaño = AUX10.Trim.Length

                        PrintLine(1, AUX10)
                        ' Clearing the warehouse after each write means that a later row which
                        ' assigns nothing fails the non-empty test, instead of repeating this
                        ' line.
                        temp02 = ""

                    End If
                Else
                    ' tamaño is computed from the line and then discarded; only PrintLine writes
                    ' output.
                    Dim tamaño As Long

                    tamaño = AUX10.Trim.Length

                    PrintLine(1, AUX10)
                    temp02 = ""
                End If

            Next
        Catch ex As Exception
            ' The message "Dirección No Válida" also covers failures that are not about the path,
            ' such as a DBNull column or a failed conversion.
            MsgBox(ex.ToString)
            Principal.Mensaje("Dirección No Válida")
        Finally
            ' Closing file number 1 on every path frees it for the next call, which opens the same
            ' number again.
            FileClose(1)
        End Try


    End Sub


    ''' <summary>
    ''' Second half of the skip-ahead recursion with Ver_tipo_Import. It loads the kind that d has
    ''' just moved to and, while the result stays empty, keeps advancing the same way. It does not
    ''' clear the table first, and it has no branch for kind 1, which can never be reached by
    ''' advancing.
    ''' </summary>
    Private Sub Ver_tipo_Import2()

        If d = 2 And CheckBox3.Checked Then
            armar_condiciones()
            dtDescripcion = SentImport.CARGAR_ImportStore(Principal.EmpCodigo, condiciones)
        End If
        If d = 4 And CheckBox5.Checked Then
            armar_condiciones()
            dtDescripcion = SentImport.CARGAR_ImportStock(Principal.EmpCodigo, Me.Fecha1.FechaCadena, Me.Fecha2.FechaCadena, condiciones)
        End If
        If d = 5 And CheckBox6.Checked Then
            armar_condiciones()
            dtDescripcion = SentImport.CARGAR_ImportVisit(Principal.EmpCodigo, Me.Fecha1.FechaCadena, Me.Fecha2.FechaCadena, condiciones)
        End If
        If d = 3 And CheckBox7.Checked Then
            armar_condiciones()
            dtDescripcion = SentImport.CARGAR_DATOS(Principal.EmpCodigo, condiciones)
        End If

        If d = 6 And CheckBox8.Checked Then
            armar_condiciones()
            dtDescripcion = SentImport.CARGAR_ImportOrderInvoice(Principal.EmpCodigo, condiciones)
        End If

        If d = 7 And CheckBox8.Checked Then
            armar_condiciones()
            dtDescripcion = SentImport.CARGAR_ImportOrderItemInvoice(Principal.EmpCodigo, condiciones)
        End If

        ' This branch does not call armar_condiciones, so it uses whatever filter condiciones last
        ' held.
        If d = 8 And CheckBox2.Checked Then
            dtDescripcion = SentImport.CARGAR_ImportQuota(Principal.EmpCodigo, condiciones)
        End If

        ' Same stopping rule as in Ver_tipo_Import: the chain ends at kind 6, and an empty kind 8
        ' moves d past the end of the loop.
        If dtDescripcion.Rows.Count <= 0 Then
            If d < 6 Or d = 8 Then
                d = d + 1
                generar_nombre_archivo()
                Ver_tipo_Import()
            End If
            If d = 8 Then
                Limpiar()
                Exit Sub
            End If
        End If

        If dtDescripcion.Rows.Count > 0 Then
            cantidad_registros = dtDescripcion.Rows.Count
            Principal.Mensaje(cantidad_registros & " - Registros a Exportar")
        End If
    End Sub

    ''' <summary>
    ''' Stock exports are filtered by the date range, so checking the box moves the cursor to the
    ''' first date.
    ''' </summary>
    Private Sub CheckBox5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox5.CheckedChanged
        Fecha1.Focus()
    End Sub


    Private Sub CheckBox8_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox8.CheckedChanged
        Fecha1.Focus()
    End Sub

    ''' <summary>
    ''' The Up and Down arrows cycle focus between the process button, Fecha1 and Fecha2. Setting
    ''' Handled stops the date control from also reacting to the key.
    ''' </summary>
    Private Sub Fecha1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                cmdProcesar.Focus()
                e.Handled = True
            Case Keys.Down
                Fecha2.Focus()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Up goes back to Fecha1 and Down goes to the process button, which closes the cycle started
    ''' in Fecha1_KeyDown.
    ''' </summary>
    Private Sub Fecha2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Me.Fecha1.Focus()
                e.Handled = True
            Case Keys.Down
                cmdProcesar.Focus()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Enter (13) copies the first date into the second, making a one-day range, and moves focus to
    ''' the process button. An asterisk (42) shows the control's Mensaje text through
    ''' Principal.Mensaje.
    ''' </summary>
    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim valor As Short
        valor = Asc(e.KeyChar)
        If valor = 13 Then
            Me.Fecha2.Text = Me.Fecha1.Text
            cmdProcesar.Focus()
        End If
        If valor = 42 Then
            Principal.Mensaje(Fecha1.Mensaje)
        End If
    End Sub

    ''' <summary>
    ''' Enter moves focus to the process button without changing either date. An asterisk shows this
    ''' control's Mensaje text.
    ''' </summary>
    Private Sub Fecha2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim valor As Short
        valor = Asc(e.KeyChar)
        If valor = 13 Then
            cmdProcesar.Focus()
        End If
        If valor = 42 Then
            Principal.Mensaje(Fecha2.Mensaje)
        End If
    End Sub

    ''' <summary>
    ''' Runs the export for kinds 1 to 8 in order. For each kind it checks the connection for each
    ''' checked system, builds the file name, loads rows, writes the file and uploads it. Because d
    ''' is a field that Ver_tipo_Import can advance, some iterations cover a later kind and skip the
    ''' ones between.
    ''' </summary>
    Private Sub GenerarInterfaz()

        ' There is no local d, so this loop drives the class field d that every helper reads.
        For d = 1 To 8
            ' If nothing is checked, for instance after Limpiar has unchecked every box, the
            ' message appears and the whole run stops.
            If Not Verificar() Then
                MsgBox("Seleccione un Informe!", MsgBoxStyle.Information, "Generar")
                Exit Sub
            End If
            Dim Hilo As Thread
            Hilo = New Thread(AddressOf RecorrerSistemas)
            Hilo.Start()
            ' Join right after Start blocks this thread until RecorrerSistemas finishes. The
            ' connection checks therefore always complete before the file for this kind is named
            ' and loaded.
            Hilo.Join()
            generar_nombre_archivo()

            Ver_tipo_Import()


            ' Skips the write when the table is empty, which happens for unchecked kinds and for
            ' kinds whose query returned no rows.
            If dtDescripcion.Rows.Count > 0 Then
                Crear_Archivo()
            End If

            ' For order items, the path is rebuilt and the rows reloaded, then written even when
            ' there are none. Output mode replaces the file written just above, so the item file
            ' ends up holding the second load.
            If d = 7 And CheckBox8.Checked Then

                Ubicación = Principal.UbicaciónTxt & "\" & nombreArchivo2
                ImportOrderItemInvoiceItem = Ubicación
                Ver_tipo_Import()

                Crear_Archivo()


            End If

            ' Uploads only if the last Crear_Archivo call wrote at least one row. At d = 7 that is
            ' the item file's write, so with no item rows neither order file is sent.
            If TxtGenerado = 1 Then
                ' Kinds 1 to 5 and 8 upload their own file. Kind 6 uploads nothing here, because
                ' its file is sent together with the item file at d = 7.
                If d < 6 Or d = 8 Then
                    Subir_Archivo(Ubicación, "ftp://ftp.example/web/archivos/EJEMPLO/" & nombreArchivo, "<FTP_USER>", "<FTP_PASSWORD>")
                End If
                ' The order file goes up under nombreArchivo, which still names it because
                ' generar_nombre_archivo at d = 7 only changes the item path. The item file
                ' follows under nombreArchivo2.
                If d = 7 And CheckBox8.Checked Then
                    Subir_Archivo(Me.ImportOrderInvoice, "ftp://ftp.example/web/archivos/EJEMPLO/" & nombreArchivo, "<FTP_USER>", "<FTP_PASSWORD>")
                    Subir_Archivo(ImportOrderItemInvoiceItem, "ftp://ftp.example/web/archivos/EJEMPLO/" & nombreArchivo2, "<FTP_USER>", "<FTP_PASSWORD>")
                End If
                ' After the quota kind, the last one, the form is reset, which unchecks every box
                ' and zeroes the progress bar.
                If d = 8 Then
                    Limpiar()

                End If
            End If
        Next
    End Sub

    Private Sub CheckBox3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox3.CheckedChanged

    End Sub

    Private Sub Label7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label7.Click

    End Sub
End Class
