Namespace My

    ''' <summary>
    ''' My.Computer.Network on Mono: Mono's UploadFile with showUI:=True always throws a
    ''' NullReferenceException (its progress dialog is built without its controls), so the upload
    ''' runs without that dialog; errors still reach the caller as on Windows.
    ''' </summary>
    Partial Friend Class MyComputer

        Private red As New RedMono

        Public Shadows ReadOnly Property Network() As RedMono
            Get
                Return red
            End Get
        End Property

    End Class

    Friend Class RedMono
        Inherits Microsoft.VisualBasic.Devices.Network

        Public Shadows Sub UploadFile(ByVal sourceFileName As String, ByVal address As String, ByVal userName As String, ByVal password As String, _
            ByVal showUI As Boolean, ByVal connectionTimeout As Integer, ByVal onUserCancel As Microsoft.VisualBasic.FileIO.UICancelOption)
            MyBase.UploadFile(sourceFileName, address, userName, password, showUI And Type.GetType("Mono.Runtime") Is Nothing, connectionTimeout, onUserCancel)
        End Sub

    End Class

End Namespace
