' Stands in for LaMarvin.Windows.Forms.ColorPicker (an outside control that cannot be had): a
' colour swatch; a click lists the named colours to pick from. ColorChanged is raised whenever
' Color is set, from the list or in code.
Namespace LaMarvin.Windows.Forms

    ''' <summary>
    ''' A click opens a drop-down below the control that lists only the non-system known colours;
    ''' picking one sets Color by name, which repaints the control and raises ColorChanged, and then
    ''' closes the drop-down.
    ''' </summary>
    Public Class ColorPicker
        Inherits Control

        Public Event ColorChanged As EventHandler
        Private vColor As Color = Color.Black
        Private vTextDisplayed As Boolean = True

        Public Property Color() As Color
            Get
                Return vColor
            End Get
            Set(ByVal value As Color)
                vColor = value
                Invalidate()
                RaiseEvent ColorChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property TextDisplayed() As Boolean
            Get
                Return vTextDisplayed
            End Get
            Set(ByVal value As Boolean)
                vTextDisplayed = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Using b As New SolidBrush(vColor)
                e.Graphics.FillRectangle(b, 0, 0, Width - 1, Height - 1)
            End Using
            e.Graphics.DrawRectangle(Pens.Gray, 0, 0, Width - 1, Height - 1)
            If vTextDisplayed Then TextRenderer.DrawText(e.Graphics, vColor.Name, Font, ClientRectangle, ForeColor)
        End Sub

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            Dim lista As New ListBox
            lista.Size = New Size(160, 200)
            For Each k As KnownColor In [Enum].GetValues(GetType(KnownColor))
                If Not Color.FromKnownColor(k).IsSystemColor Then lista.Items.Add(k.ToString)
            Next
            lista.SelectedItem = vColor.Name
            Dim menu As New ToolStripDropDown
            menu.Items.Add(New ToolStripControlHost(lista))
            AddHandler lista.Click, Sub()
                                        If lista.SelectedItem IsNot Nothing Then Me.Color = Color.FromName(lista.SelectedItem)
                                        menu.Close()
                                    End Sub
            menu.Show(Me, New Point(0, Height))
        End Sub

    End Class

End Namespace
