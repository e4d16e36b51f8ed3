Imports System.IO

Public Class Form1

    ''' <summary>
    ''' Only a trailing ".exe", in any case, becomes ".bat", so C:\Tools\JalmeLia.EXE becomes
    ''' C:\Tools\JalmeLia.bat.
    ''' </summary>
    Dim fpath As String = System.Text.RegularExpressions.Regex.Replace(Application.ExecutablePath, "\.exe$", ".bat", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' opening the service file in the StreamWriter
        Dim fWriter As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(fpath, False, System.Text.Encoding.GetEncoding(1252))

        ' Print some info
        fWriter.WriteLine("echo " & StrDup(40, "-"))
        fWriter.WriteLine("echo Created by soltezo.example")
        fWriter.WriteLine("echo " & StrDup(40, "-"))

        ' Retrieve all the services on the system.
        Dim serviceList() As System.ServiceProcess.ServiceController = System.ServiceProcess.ServiceController.GetServices

        ' Traversing all the services on the computer.
        For Each serviceController In serviceList

            ' Retrieve the service name
            Dim serviceName = serviceController.ServiceName

            Try

                ' Open registry key for this service
                Dim rKey = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\" & serviceName, False)

                ' Extract the startup type for this service
                Dim startupType As String
                ' A missing service key throws here, and a Start value that is absent or not numeric
                ' throws on the comparisons below; either way the Catch skips that service.
                startupType = rKey.GetValue("Start", "")
                rKey.Close()

                ' Evaluate and adjust int to string
                If startupType = 0 Then
                    startupType = "boot"
                ElseIf startupType = 1 Then
                    startupType = "system"
                ElseIf startupType = 2 Then
                    startupType = "auto"
                ElseIf startupType = 3 Then
                    startupType = "demand"
                ElseIf startupType = 4 Then
                    startupType = "disabled"
                Else
                    startupType = "N.A"
                End If

                ' stop disabled service (only if running)
                If startupType = "disabled" Then
                    ' The stop line is written before the config line of the same service.
                    fWriter.WriteLine("sc stop " & ControlChars.Quote & serviceName & ControlChars.Quote)
                End If

                ' Print the service name and startup type in command line format
                fWriter.WriteLine("sc config " & ControlChars.Quote & serviceName & ControlChars.Quote & " start= " & startupType)

            Catch ex As Exception

            End Try

        Next

        ' close file and open in notepad
        fWriter.Close()
        ' The writer is closed first so every buffered line is on disk before the editor opens the
        ' file.
        Shell("notepad.exe " & ControlChars.Quote & fpath & ControlChars.Quote, AppWinStyle.NormalFocus)

        ' close program
        Timer1.Enabled = True

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        ' close program
        Timer1.Enabled = False
        ' Kill ends the process at once, so normal shutdown handlers do not run.
        System.Diagnostics.Process.GetCurrentProcess().Kill()

    End Sub

End Class
