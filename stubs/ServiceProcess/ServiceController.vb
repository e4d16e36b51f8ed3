' Stand-in for the Windows Service Control Manager, which this machine lacks. Its services are the
' subkeys of HKLM\SYSTEM\CurrentControlSet\Services in the machine's registry, which Mono keeps in
' files (under MONO_REGISTRY_PATH when it is set).
Namespace System.ServiceProcess

    Public Class ServiceController

        Public ReadOnly Property ServiceName As String

        Private Sub New(serviceName As String)
            Me.ServiceName = serviceName
        End Sub

        Public Shared Function GetServices() As ServiceController()
            Using services = Global.Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services", False)
                If services Is Nothing Then Return New ServiceController() {}
                Return Array.ConvertAll(services.GetSubKeyNames(), Function(name) New ServiceController(name))
            End Using
        End Function

    End Class

End Namespace
