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

        UsuCodigo = funcion.Validar_Tabla("CODUSUARIO", "USUARIO", "DESUSUARIO", cboUsuario.Text, EmpCodigo)
        UsuNivel = funcion.Descripcion_Tabla("NIVELCUENTA", "USUARIO", "DESUSUARIO", cboUsuario.Text, EmpCodigo)
        UsuDescripcion = cboUsuario.Text
        UsuPassword = txtPassword.Text
        Entrar = 1
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

End Class
