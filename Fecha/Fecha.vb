''' <summary>
''' The project's own date text box. The text is a date laid out dd/MM/yyyy with Separador between
''' the parts (or yyyyMMdd, the form FechaANSI gives back); the other members are read from it.
''' </summary>
Public Class Fecha
    Inherits TextBox

    Private vSeparador As String = "/"
    ''' <summary>
    ''' Stands for "no date": FechaDate gives it back for blank or unreadable text, and assigning it
    ''' empties the box.
    ''' </summary>
    Private ReadOnly FechaVacia As New Date(1900, 1, 1)

    Public Property Separador() As String
        Get
            Return vSeparador
        End Get
        Set(ByVal value As String)
            vSeparador = value
        End Set
    End Property

    Private Function Leer(ByRef dia As Date) As Boolean
        Dim s As String = vSeparador
        ' The separator is quoted so it is taken literally; with Separador "-", the texts
        ' "05-03-2026", "05/03/2026" and "20260305" all read as the same day, whatever the
        ' machine's culture.
        Dim formatos() As String = {"dd'" & s & "'MM'" & s & "'yyyy", "dd'/'MM'/'yyyy", "yyyyMMdd"}
        Return Date.TryParseExact(Text.Trim, formatos, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dia)
    End Function

    Public Property FechaDate() As Date
        Get
            Dim dia As Date
            If Leer(dia) Then Return dia
            Return FechaVacia
        End Get
        Set(ByVal value As Date)
            ' Only the date part is compared, so 1 January 1900 at any time of day also clears the
            ' text.
            If value.Date = FechaVacia Then
                Text = ""
            Else
                Text = value.ToString("dd'" & vSeparador & "'MM'" & vSeparador & "'yyyy")
            End If
        End Set
    End Property

    Public ReadOnly Property FechaCadena() As String
        Get
            Dim dia As Date
            ' Always slash-separated, whatever Separador holds.
            If Leer(dia) Then Return dia.ToString("dd'/'MM'/'yyyy")
            Return ""
        End Get
    End Property

    Public ReadOnly Property FechaANSI() As String
        Get
            Dim dia As Date
            If Leer(dia) Then Return dia.ToString("yyyyMMdd")
            Return ""
        End Get
    End Property

    Public ReadOnly Property Mensaje() As String
        Get
            Dim dia As Date
            ' "0" means no error, and a blank box counts as valid.
            If Text.Trim = "" OrElse Leer(dia) Then Return "0"
            Return "La fecha ingresada no es válida (dd" & vSeparador & "MM" & vSeparador & "yyyy)"
        End Get
    End Property

End Class
