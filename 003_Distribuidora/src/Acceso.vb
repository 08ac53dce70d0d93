''' <summary>
''' Login, shown by Main before the Entrar check. A user and password that
''' sentUsuario.Usuario.ExisteUsuario accepts for the company set Entrar, UsuCodigo,
''' UsuDescripcion, UsuNivel and UsuPassword; Cancelar leaves Entrar at 0.
''' </summary>
Public Class Acceso

    Dim sentUsuario As New sentUsuario.Usuario

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Acceso_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dr As SqlClient.SqlDataReader = sentUsuario.TodosLosUsuarios(EmpCodigo)
        While dr.Read
            cboUsuario.Items.Add(dr("Descripcion").ToString.Trim)
        End While
        dr.Close()
    End Sub

    Private Sub cmdAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        If Not sentUsuario.ExisteUsuario(cboUsuario.Text, txtPassword.Text, EmpCodigo) Then
            MessageBox.Show("Usuario o contraseña incorrectos.", "Acceso", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtPassword.Clear()
            txtPassword.Focus()
            Exit Sub
        End If

        Dim ser As New BD.ABD
        Dim cnn As SqlClient.SqlConnection = ser.Abrir()
        Dim cmd As New SqlClient.SqlCommand("SELECT CODUSUARIO, NIVELCUENTA FROM USUARIO WHERE DESUSUARIO = @DESUSUARIO " & _
            "AND PASSUSUARIO = @PASSUSUARIO AND CODEMPRESA = @CODEMPRESA", cnn)
        cmd.Parameters.AddWithValue("@DESUSUARIO", cboUsuario.Text)
        cmd.Parameters.AddWithValue("@PASSUSUARIO", txtPassword.Text)
        cmd.Parameters.AddWithValue("@CODEMPRESA", EmpCodigo)
        Dim dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
        dr.Read()
        UsuCodigo = dr("CODUSUARIO")
        UsuNivel = dr("NIVELCUENTA")
        dr.Close()
        ser.Cerrar(cnn)

        UsuDescripcion = cboUsuario.Text
        UsuPassword = txtPassword.Text
        Entrar = 1
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

End Class
