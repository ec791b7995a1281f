Imports System.Reflection
Imports Update

' Form1 and PngButton in this process, as My.Application makes them. Form1 reads Update\UpFileList.xml
' beside Update.exe (this output folder) and System.ini beside the test host (Application.StartupPath).
Public Class FormTests
    ''' <summary>
    ''' Folder of the assembly that holds Form1; the manifest and the copy targets the tests check
    ''' are all resolved under it.
    ''' </summary>
    Private ReadOnly AppDir As String = Path.GetDirectoryName(GetType(Form1).Assembly.Location)
    Private ReadOnly Manifest As String = Path.Combine(AppDir, "Update", "UpFileList.xml")
    Private ReadOnly Ini As String = Path.Combine(Application.StartupPath, "System.ini")

    ''' <summary>
    ''' Reaches the protected On* handlers through reflection, since tests cannot call them
    ''' directly; Invoke dispatches virtually, so PngButton's overrides run rather than Control's
    ''' base versions.
    ''' </summary>
    Private Shared Sub Raise(c As Control, handler As String, e As EventArgs)
        GetType(Control).GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {e})
    End Sub

    Private Function Shown() As Form1
        Dim f As New Form1
        f.Show()
        ' Pumps queued messages so the form's load and show handlers finish before the caller
        ' asserts on control state.
        Application.DoEvents()
        Return f
    End Function

    Private Sub WriteManifest(version As String)
        Directory.CreateDirectory(Path.GetDirectoryName(Manifest))
        ' The entry names Update\t.ms while the file on disk is t.exe; as CopyRules shows, a .ms
        ' name is copied as .exe.
        File.WriteAllText(Manifest, "<AutoUpdater><Version>" & version & "</Version><Files><File Name=""Update\t.ms"" /></Files></AutoUpdater>")
        File.WriteAllText(Path.Combine(AppDir, "Update", "t.exe"), "new")
    End Sub

    <Fact>
    Public Sub StartShowsWindowAndFailsWithoutManifest()
        ' With no manifest, startup takes the failure path and the close button is expected to
        ' stay usable.
        File.Delete(Manifest)
        Dim f = Shown()
        Assert.Equal(FormBorderStyle.None, f.FormBorderStyle)
        Assert.NotNull(f.BackgroundImage)
        Assert.NotNull(f.Icon)
        Assert.Equal("更新配置文件获取失败!", f.Controls("Label1").Text)
        Assert.True(f.Controls("PngButton1").Enabled)
        f.Close()

        Directory.CreateDirectory(Path.GetDirectoryName(Manifest))
        ' An empty manifest must give the same failure text as a missing one.
        File.WriteAllText(Manifest, "")
        f = Shown()
        Assert.Equal("更新配置文件获取失败!", f.Controls("Label1").Text)
        Assert.True(f.Controls("PngButton1").Enabled)
        f.Close()
    End Sub

    <Fact>
    Public Sub UpToDateChangesNothing()
        ' "1.10" and "1.1" differ as text, but the test expects them to count as the same version,
        ' so nothing is copied.
        File.WriteAllText(Ini, "[System]" & vbLf & "BanBen=1.10" & vbLf)
        WriteManifest("1.1")
        Try
            Dim f = Shown()
            Assert.Equal("已经是最新版本!", f.Controls("Label1").Text)
            Assert.True(f.Controls("PngButton1").Enabled)
            f.Close()
            Assert.False(File.Exists(Path.Combine(AppDir, "t.exe")))
            ' The ini must come back byte for byte, so an up-to-date run writes nothing to it.
            Assert.Equal("[System]" & vbLf & "BanBen=1.10" & vbLf, File.ReadAllText(Ini))
        Finally
            File.Delete(Ini)
        End Try
    End Sub

    <Fact>
    Public Sub FailedCopyKeepsOldVersion()
        File.WriteAllText(Ini, "[System]" & vbLf & "BanBen=1.2" & vbLf)
        WriteManifest("1.5")
        ' A directory named t.exe in the target folder makes the copy of t.exe fail, which forces
        ' the error path.
        Directory.CreateDirectory(Path.Combine(AppDir, "t.exe"))
        Try
            Dim f = Shown()
            Dim deadline = DateTime.Now.AddSeconds(10)
            ' The update finishes asynchronously and the button is enabled when it ends, so this
            ' loop polls for that state, giving up after 10 seconds.
            Do Until f.Controls("PngButton1").Enabled OrElse DateTime.Now > deadline
                Application.DoEvents()
            Loop
            Assert.Equal("更新失败!", f.Controls("Label1").Text)
            f.Close()
            ' A failed copy must leave the old version 1.2 in the ini.
            Assert.Equal("[System]" & vbLf & "BanBen=1.2" & vbLf, File.ReadAllText(Ini))
        Finally
            File.Delete(Ini)
            Directory.Delete(Path.Combine(AppDir, "t.exe"))
        End Try
    End Sub

    <Fact>
    Public Sub DragOnTitleReachesUser32()
        File.Delete(Manifest)
        Dim f = Shown()
        ' Only checks that a left-button press on the title label runs its handler without
        ' throwing.
        Raise(f.Controls("Label6"), "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        f.Close()
    End Sub

    <Fact>
    Public Sub CopyRules()
        Dim d = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(d)
        File.WriteAllText(d & "\a.exe", "exe")
        File.WriteAllText(d & "\b.dll", "dll")
        File.WriteAllText(d & "\empty.exe", "")
        Dim f As New Form1
        ' The .ms target is written as a.exe, and the missing x\y folders are created on the way.
        f.CopyFile(d & "\a.exe", d & "\x\y\a.ms")
        Assert.Equal("exe", File.ReadAllText(d & "\x\y\a.exe"))
        f.CopyFile(d & "\b.dll", d & "\x\b.mid")
        Assert.Equal("dll", File.ReadAllText(d & "\x\b.dll"))
        ' Changing the source and copying again checks that an existing target is overwritten.
        File.WriteAllText(d & "\b.dll", "new")
        f.CopyFile(d & "\b.dll", d & "\x\b.mid")
        Assert.Equal("new", File.ReadAllText(d & "\x\b.dll"))
        ' A missing source and a zero-length source must both be skipped without creating their
        ' target folders.
        f.CopyFile(d & "\missing.exe", d & "\m\missing.exe")
        f.CopyFile(d & "\empty.exe", d & "\e\empty.exe")
        Assert.False(Directory.Exists(d & "\m"))
        Assert.False(Directory.Exists(d & "\e"))
        Assert.False(f.FileTrue(d & "\empty.exe"))
        Directory.Delete(d, True)
    End Sub

    <Fact>
    Public Sub CloseButtonImagesAndClick()
        File.Delete(Manifest)
        Dim f = Shown()
        ' The cast is needed to reach the button's three state images.
        Dim b = CType(f.Controls("PngButton1"), PngButton)
        Assert.NotNull(b.CBtnjinru)
        ' Expected sequence: enter shows the hover image, down shows the pressed one, up goes back
        ' to hover, and leave restores the normal image.
        Raise(b, "OnMouseEnter", EventArgs.Empty)
        Assert.Same(b.CBtnjinru, b.BackgroundImage)
        Raise(b, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        Assert.Same(b.CBtnanxia, b.BackgroundImage)
        Raise(b, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        Assert.Same(b.CBtnjinru, b.BackgroundImage)
        Raise(b, "OnMouseLeave", EventArgs.Empty)
        Assert.Same(b.CBtnzhengchang, b.BackgroundImage)
        Assert.Equal(Color.FromArgb(255, 0, 0), CType(b.CBtnanxia, Bitmap).GetPixel(0, 0))
        Raise(b, "OnClick", EventArgs.Empty)
        ' A click on the close button must close and dispose the form.
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub ButtonPaintsItsText()
        ' Solid glyphs in red on white give enough pure-red pixels; the test requires more than 20
        ' of the 2400.
        Dim b As New PngButton With {.Size = New Size(60, 40), .BackColor = Color.White, .CBtnButtonText = "■■■", .CBtnTextColor = Color.Red}
        Dim bmp As New Bitmap(60, 40)
        b.DrawToBitmap(bmp, New Rectangle(0, 0, 60, 40))
        Dim red = 0
        For x = 0 To 59
            For y = 0 To 39
                If bmp.GetPixel(x, y).ToArgb() = Color.Red.ToArgb() Then red += 1
            Next
        Next
        Assert.True(red > 20)
    End Sub
End Class
