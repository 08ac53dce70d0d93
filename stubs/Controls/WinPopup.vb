' Stands in for WinPopup.WinPopup (an outside control that cannot be had). The control itself
' stays hidden on its form; setting WinPopupAutoShow = True shows WinPopupTitulo and
' WinPopupMensaje in a small window at the bottom right of the screen, which WinPopupAutoHide
' closes after a few seconds. WinPopupGosth and WinPopupGosthSpeed are only kept.
Namespace WinPopup

    Public Class WinPopup
        Inherits Control

        Public WinPopupTitulo As String = ""
        Public WinPopupMensaje As String = ""
        Public WinPopupAutoHide As Boolean
        Public WinPopupGosth As Boolean
        Public WinPopupGosthSpeed As Integer
        Private vAutoShow As Boolean
        Private Ventana As Form
        Private WithEvents Reloj As New Timer

        Public Sub New()
            Visible = False
            Reloj.Interval = 4000
        End Sub

        Public Property WinPopupAutoShow() As Boolean
            Get
                Return vAutoShow
            End Get
            Set(ByVal value As Boolean)
                vAutoShow = value
                If value Then Mostrar()
            End Set
        End Property

        Private Sub Mostrar()
            Reloj.Stop()
            If Ventana IsNot Nothing Then Ventana.Close()
            Ventana = New Form
            Ventana.FormBorderStyle = FormBorderStyle.FixedToolWindow
            Ventana.Text = WinPopupTitulo
            Ventana.ShowInTaskbar = False
            Ventana.TopMost = True
            Ventana.StartPosition = FormStartPosition.Manual
            Ventana.BackColor = BackColor
            Ventana.Size = New Size(250, 110)
            Dim area As Rectangle = Screen.PrimaryScreen.WorkingArea
            Ventana.Location = New Point(area.Right - Ventana.Width - 4, area.Bottom - Ventana.Height - 4)
            Dim texto As New Label
            texto.Dock = DockStyle.Fill
            texto.TextAlign = ContentAlignment.MiddleCenter
            texto.Text = WinPopupMensaje
            Ventana.Controls.Add(texto)
            Ventana.Show()
            If WinPopupAutoHide Then Reloj.Start()
        End Sub

        Private Sub Reloj_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Reloj.Tick
            Reloj.Stop()
            If Ventana IsNot Nothing Then Ventana.Close()
            Ventana = Nothing
        End Sub

    End Class

End Namespace
