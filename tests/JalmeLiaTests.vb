Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports Xunit

Public Class JalmeLiaTests

    <Fact>
    Public Sub WritesAStartupLineForEachServiceAndShowsTheFileInNotepad()
        ' Points Mono's registry at a new random temporary directory, so the keys created below
        ' are the only services found, and the child process inherits this variable.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()))
        ' Start codes 0 to 4, an unknown code, a missing value and a string value cover each case
        ' the program must handle, and names with a space or "é" test quoting and code page 1252.
        Dim starts As New Dictionary(Of String, Object) From {
            {"boot", 0}, {"system", 1}, {"auto", 2}, {"demand", 3}, {"disabled", 4}, {"other", 7},
            {"disabled spaced", 4}, {"café", 2}, {"no start", Nothing}, {"text start", "abc"}}
        For Each service In starts
            Dim key = Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Services\" & service.Key)
            If service.Value IsNot Nothing Then key.SetValue("Start", service.Value)
            key.Close()
        Next
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JalmeLia.exe")
        Dim bat = Path.ChangeExtension(exe, ".bat")
        ' The header check below fails if the program appends to this stale line instead of
        ' overwriting it.
        File.WriteAllText(bat, "stale line" & vbLf)

        Dim start As New ProcessStartInfo("mono", ControlChars.Quote & exe & ControlChars.Quote) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Encoding.GetEncoding(1252)}
        Dim stubs = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs"))
        start.EnvironmentVariables("PATH") = stubs & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH")
        Dim shown As String
        Using program = Process.Start(start)
            ' Output is read in the background before waiting, so a full pipe cannot stall the
            ' child while the test waits for it to exit.
            Dim output = program.StandardOutput.ReadToEndAsync()
            Assert.True(program.WaitForExit(60000), "JalmeLia did not end by itself")
            ' The read ends only when every process holding the pipe has closed it, which can be
            ' after the program itself exits.
            Assert.True(output.Wait(10000), "Notepad did not finish")
            shown = output.Result
        End Using

        Dim text = Encoding.GetEncoding(1252).GetString(File.ReadAllBytes(bat))
        Dim lines = text.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim rule = "echo " & StrDup(40, "-")
        Assert.Equal({rule, "echo Created by soltezo.example", rule}, lines.Take(3))
        Dim body = lines.Skip(3).ToList()
        Dim configs = body.Where(Function(line) line.StartsWith("sc config ")).ToList()
        ' Code 7 maps to "N.A", and services with no numeric Start value get no config line at
        ' all.
        Dim types As New Dictionary(Of String, String) From {
            {"boot", "boot"}, {"system", "system"}, {"auto", "auto"}, {"demand", "demand"}, {"disabled", "disabled"},
            {"other", "N.A"}, {"disabled spaced", "disabled"}, {"café", "auto"}}
        Dim expected = types.Select(Function(service) "sc config " & ControlChars.Quote & service.Key & ControlChars.Quote & " start= " & service.Value)
        ' Sorting both sides ignores the order in which services are listed.
        Assert.Equal(expected.OrderBy(Function(line) line), configs.OrderBy(Function(line) line))
        ' Each disabled service, and no other, has its stop line directly before its config line.
        Assert.Equal(configs.SelectMany(Function(line) If(line.EndsWith(" start= disabled"),
            {line.Replace(" start= disabled", "").Replace("sc config ", "sc stop "), line}, {line})), body)
        ' The shown text must equal the whole file.
        Assert.Equal(text, shown)
    End Sub

End Class
