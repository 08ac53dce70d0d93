''' <summary>
''' Reports the folder and file name of two assemblies found by reflection: the one whose code
''' called these methods, and the one that contains this class. Each value comes from the assembly's
''' Location, and an optional flag either adds a trailing backslash or returns the full path.
''' </summary>
Public Class Sistema

    Public Function AppPath(Optional ByVal backSlash As Boolean = False) As String 'd/app_path/[\]
        ' GetCallingAssembly means the caller of this method, so a library calling it gets its own
        ' folder, not necessarily the executable's.
        Dim ruta As String = _
            System.IO.Path.GetDirectoryName( _
            System.Reflection.Assembly.GetCallingAssembly().Location)
        If (backSlash = True) Then
            ruta = ruta & "\"
        End If
        Return ruta
    End Function

    Public Function AppExeName(Optional ByVal fullPath As Boolean = False) As String 'nombre_app.exe 
        Dim nombre As String = System.Reflection.Assembly.GetCallingAssembly().Location
        Dim fi As New System.IO.FileInfo(nombre)
        ' For a Location of C:\app\x.exe, True gives C:\app\x.exe and False gives x.exe.
        If (fullPath = True) Then
            nombre = fi.FullName
        Else
            nombre = fi.Name
        End If
        Return nombre
    End Function

    Public Function DLLPath(Optional ByVal backSlash As Boolean = False) As String 'd/app_path/[\] en el cual esta mi DLL
        ' GetExecutingAssembly means the assembly holding Sistema, whoever calls.
        Dim rutaDLL As String = _
           System.IO.Path.GetDirectoryName( _
           System.Reflection.Assembly.GetExecutingAssembly().Location)
        If (backSlash = True) Then
            rutaDLL = rutaDLL & "\"
        End If
        Return rutaDLL
    End Function

    Public Function DLLName(Optional ByVal fullPath As Boolean = False) As String 'nombre_dll.dll
        Dim nombreDLL As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        Dim fiDLL As New System.IO.FileInfo(nombreDLL)
        If (fullPath = True) Then
            nombreDLL = fiDLL.FullName
        Else
            nombreDLL = fiDLL.Name
        End If
        Return nombreDLL
    End Function

End Class
