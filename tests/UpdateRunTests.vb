Imports System.Diagnostics
Imports Update

' The update as users run it: the built Update.exe in a folder of its own, with the exam client
' running, with and without KPai (copies of sleep so named).
Public Class UpdateRunTests
    Private Shared Function Start(file As String, args As String, dir As String) As Process
        ' UseShellExecute is off so the copied binaries start directly in the given working
        ' folder.
        Return Process.Start(New ProcessStartInfo(file, args) With {.WorkingDirectory = dir, .UseShellExecute = False})
    End Function

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub UpdateCopiesFilesEndsClientAndSetsVersion(kpaiRuns As Boolean)
        Dim d = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim built = Path.GetDirectoryName(GetType(Form1).Assembly.Location)
        Directory.CreateDirectory(Path.Combine(d, "Update", "bin"))
        ' Copying the whole build output lets Update.exe run from a folder of its own, with
        ' Update\ beside it.
        For Each f In Directory.GetFiles(built)
            File.Copy(f, Path.Combine(d, Path.GetFileName(f)))
        Next
        File.WriteAllText(Path.Combine(d, "Update", "UpFileList.xml"),
            "<AutoUpdater><Version>1.5</Version><Files><File Name=""Update\client.ms"" /><File Name=""Update\bin\core.mid"" /></Files></AutoUpdater>")
        File.WriteAllText(Path.Combine(d, "Update", "client.exe"), "client 1.5")
        File.WriteAllText(Path.Combine(d, "Update", "bin", "core.dll"), "core 1.5")
        File.WriteAllText(Path.Combine(d, "System.ini"), "[System]" & vbLf & "BanBen=1.2" & vbLf)
        ' Copies of sleep under these names produce processes with the matching names; the
        ' argument 120 keeps them alive during the run.
        File.Copy("/bin/sleep", Path.Combine(d, "KPai"))
        File.Copy("/bin/sleep", Path.Combine(d, "温文考试系统考生端"))
        Dim kpai = If(kpaiRuns, Start(Path.Combine(d, "KPai"), "120", d), Nothing)
        Dim client = Start(Path.Combine(d, "温文考试系统考生端"), "120", d)
        Dim updater = Start("mono", "Update.exe", d)
        Try
            Dim ini = Path.Combine(d, "System.ini")
            Dim deadline = DateTime.Now.AddSeconds(60)
            ' Waits until the version shows 1.5, the updater exits, or 60 seconds pass.
            Do Until File.ReadAllText(ini).Contains("1.5") OrElse updater.HasExited OrElse DateTime.Now > deadline
                Threading.Thread.Sleep(200)
            Loop
            ' The whole ini must end with BanBen=1.5, ignoring case and whitespace.
            Assert.Matches("(?i)\[system\]\s*banben\s*=\s*1\.5\s*$", File.ReadAllText(ini))
            ' The files listed under Update\ must arrive one level up, at the root and in bin, as
            ' .exe and .dll.
            Assert.Equal("client 1.5", File.ReadAllText(Path.Combine(d, "client.exe")))
            Assert.Equal("core 1.5", File.ReadAllText(Path.Combine(d, "bin", "core.dll")))
            ' The update must end the exam client, while a running KPai must be left alone.
            Assert.True(client.WaitForExit(5000))
            Assert.True(kpai Is Nothing OrElse Not kpai.HasExited)
        Finally
            ' Kills whatever is still running before the temp folder is deleted, since running
            ' processes may hold files in it.
            For Each p In {updater, kpai, client}
                If p IsNot Nothing AndAlso Not p.HasExited Then p.Kill()
            Next
            Directory.Delete(d, True)
        End Try
    End Sub
End Class
