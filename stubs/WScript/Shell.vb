' Stand-in for Windows Script Host's WScript.Shell, a COM object that is not here. CreateObject
' finds it by its ProgId; it has the two members that CalneDex calls.

<System.Runtime.InteropServices.ProgId("WScript.Shell")>
Public Class Shell

    ''' <summary>
    ''' The Windows folder and name: WINDIR, or else the Windows folder that the build lays beside
    ''' the program.
    ''' </summary>
    Public Function SpecialFolders(ByVal Name As String) As String
        Dim windows As String = Environment.GetEnvironmentVariable("WINDIR")
        If String.IsNullOrEmpty(windows) Then windows = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Windows")
        Return windows & "\" & Name
    End Function

    ''' <summary>
    ''' Writes a value such as "HKEY_CURRENT_USER\Software\Key\value" into the registry.
    ''' </summary>
    Public Sub RegWrite(ByVal Name As String, ByVal Value As Object, ByVal Type As String)
        Dim parts() As String = Name.Split("\"c)
        If parts(0) <> "HKEY_CURRENT_USER" Then Throw New NotSupportedException(parts(0))
        If Type <> "REG_SZ" Then Throw New NotSupportedException(Type)
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(String.Join("\", parts, 1, parts.Length - 2))
            key.SetValue(parts(parts.Length - 1), CStr(Value), RegistryValueKind.String)
        End Using
    End Sub
End Class
