' Runs a one-shot file update for a companion program. On load it reads Update/UpFileList.xml and
' compares its /AutoUpdater/Version with the BanBen value stored in the INI through myini. If the
' list is newer, Timer1 fires once. The tick kills the running client processes, copies each
' listed file from the Update folder into the application folder with its name remapped, and
' records the new version only if no error occurred. Label6 works as a drag handle for the window,
' and PngButton1, which closes the form, is enabled once any path finishes.
Imports System
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Diagnostics

Public Class Form1
    ' 窗体拖动
    <DllImport("user32.dll", EntryPoint:="ReleaseCapture")>
    Public Shared Function ReleaseCapture() As Boolean
    End Function
    <DllImport("user32.dll", EntryPoint:="SendMessage")>
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function
    ''' <summary>
    ''' Of the hit-test codes below, only HTCAPTION is used.
    ''' </summary>
    Private Const WM_NCLBUTTONDOWN As Integer = &HA1
    Private Const HTBORDER As Integer = 18
    Private Const HTBOTTOM As Integer = 15
    Private Const HTBOTTOMLEFT As Integer = 16
    Private Const HTBOTTOMRIGHT As Integer = 17
    Private Const HTCAPTION As Integer = 2
    Private Const HTLEFT As Integer = 10
    Private Const HTRIGHT As Integer = 11
    Private Const HTTOP As Integer = 12
    Private Const HTTOPLEFT As Integer = 13
    Private Const HTTOPRIGHT As Integer = 14
    Private Sub Label6_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label6.MouseDown
        ' Dragging is skipped while the form is maximized.
        If e.Button = Windows.Forms.MouseButtons.Left And Me.WindowState <> FormWindowState.Maximized Then
            MoveForm()
        End If
    End Sub
    '移动窗体
    Private Sub MoveForm()
        ' Releasing the capture the label took on mouse down, then posing as a left-button press
        ' on the caption, makes Windows run its own move loop until the button is released.
        ReleaseCapture()
        SendMessage(Me.Handle, WM_NCLBUTTONDOWN, HTCAPTION, 0)
    End Sub

    ''' <summary>
    ''' Ends in a backslash so that file names can be appended directly.
    ''' </summary>
    Private AppPath As String = My.Application.Info.DirectoryPath & "\"
    Private XmlFilePath As String = AppPath & "UpFileList.xml"
    Private UpDateXml As System.Xml.XmlDocument = New System.Xml.XmlDocument
    Private Url As String = ""
    Private TempPath As String = ""
    ''' <summary>
    ''' dqbanben is the installed version from the INI; gengxinbanben is the list's version, written
    ''' back after a successful update.
    ''' </summary>
    Private dqbanben As String
    Private gengxinbanben As String
    Private ini As myini = New myini
    ''' <summary>
    ''' Rebuilds each backslash-separated prefix except the last segment, which is the file name,
    ''' creating missing folders. For example, C:\App\bin\a.dll ensures C:\, C:\App\ and C:\App\bin\
    ''' exist. Forward slashes are not split.
    ''' </summary>
    Private Sub CreateDirtory(ByVal path As String)
        If System.IO.File.Exists(path) = False Then
            Dim FileDir(), pp As String
            FileDir = path.Split("\")
            pp = String.Empty
            For i As Integer = 0 To FileDir.Length - 2
                pp &= FileDir(i).Trim & "\"
                If System.IO.Directory.Exists(pp) = False Then
                    System.IO.Directory.CreateDirectory(pp)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Maps a .ms target to .exe and .mid to .dll, matching case-insensitively.
    ''' </summary>
    Public Sub CopyFile(ByVal sourcePath As String, ByVal objPath As String)
        If Microsoft.VisualBasic.Right(UCase(objPath), 3) = ".MS" Then
            objPath = Replace(objPath, ".ms", ".exe", , , CompareMethod.Text)
        End If
        If Microsoft.VisualBasic.Right(UCase(objPath), 4) = ".MID" Then
            objPath = Replace(objPath, ".mid", ".dll", , , CompareMethod.Text)
        End If
        ' A missing or empty source is skipped silently and raises no error, so it does not count
        ' as a failed update.
        If FileTrue(sourcePath) = False Then
            Exit Sub
        End If
        CreateDirtory(objPath)
        File.Delete(objPath)
        File.Copy(sourcePath, objPath, True)
    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' A failing statement is skipped, so one failed file doesn't stop the loop; the version is
        ' then not written, so the next start tries the update again.
        On Error Resume Next
        ' Disabled first so the update runs only once.
        Timer1.Enabled = False
        Dim TargetName As String = ""
        Dim SourceName As String = ""
        Label1.Text = "正在关闭温文考生端全部进程..."
        If System.Diagnostics.Process.GetProcessesByName("温文考试系统考生端").Length > 0 Then
            Dim Pros As Process()
            Pros = System.Diagnostics.Process.GetProcessesByName("温文考试系统考生端")
            For i As Integer = 0 To Pros.Length - 1
                Dim h As Process = Pros(i)
                h.Kill()
                ' Its files stay locked until it has exited; bounded in case it could not be killed.
                h.WaitForExit(5000)
            Next
        End If

        ProgressBar1.Maximum = UpDateXml.SelectNodes("/AutoUpdater/Files/File").Count
        ProgressBar1.Minimum = 0
        ProgressBar1.Value = 0
        ' Discards errors from killing processes, so only errors in the copy loop decide success.
        Err.Clear()
        For m As Integer = 0 To UpDateXml.SelectNodes("/AutoUpdater/Files/File").Count - 1
            ' Copying runs on the UI thread, so this lets the label and progress bar repaint.
            Application.DoEvents()
            TargetName = UpDateXml.SelectNodes("/AutoUpdater/Files/File").Item(m).Attributes("Name").Value
            SourceName = TargetName
            ' For example, Update\bin\a.ms is read from AppPath\Update\bin\a.exe and written to
            ' AppPath\bin\a.exe. Because the source is renamed too, the Update folder must already
            ' hold .exe and .dll names.
            TargetName = TargetName.Replace("Update\", "")
            TargetName = TargetName.Replace("Update/", "")
            TargetName = Replace(TargetName, ".ms", ".exe", , , CompareMethod.Text)
            SourceName = Replace(SourceName, ".ms", ".exe", , , CompareMethod.Text)
            TargetName = Replace(TargetName, ".mid", ".dll", , , CompareMethod.Text)
            SourceName = Replace(SourceName, ".mid", ".dll", , , CompareMethod.Text)
            Label1.Text = "正在更新文件：" & TargetName
            CopyFile(AppPath & SourceName, AppPath & TargetName)
            ' After the last file, Value equals Maximum. With no File nodes the loop is skipped
            ' and the version is still recorded.
            ProgressBar1.Value = m + 1
        Next
        ' Under Resume Next, any error since the Clear leaves Err.Number nonzero.
        If Err.Number = 0 Then
            Label1.Text = "更新完成!请重新启动温文考生端!"
            ini.WriteINI("System", "BanBen", gengxinbanben)
        Else
            Label1.Text = "更新失败!"
        End If
        PngButton1.Enabled = True

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A missing or zero-length list ends loading with only the close button enabled.
        If FileTrue(AppPath & "Update/UpFileList.xml") = False Then
            PngButton1.Enabled = True
            Label1.Text = "更新配置文件获取失败!"
            Exit Sub
        End If
        UpDateXml.Load(AppPath & "Update/UpFileList.xml")
        dqbanben = ini.GetINI("System", "BanBen", "")
        gengxinbanben = UpDateXml.SelectNodes("/AutoUpdater/Version").Item(0).InnerText
        ' Val compares numbers, not dotted parts: "1.2" is above "1.10" because 1.2 > 1.1. An
        ' empty INI value gives 0, so any positive version triggers an update.
        If Val(gengxinbanben) > Val(dqbanben) Then
            Timer1.Enabled = True
            ' The tick fires about one second after loading, once the form is shown.
            Timer1.Interval = 1000
        Else
            Label1.Text = "已经是最新版本!"
            PngButton1.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Returns True only for an existing file longer than zero bytes. Only ApplicationException is
    ''' caught, so other exceptions reach the caller.
    ''' </summary>
    Public Function FileTrue(ByVal str As String) As Boolean
        Dim chk As System.IO.FileInfo
        Try
            If File.Exists(str) Then
                chk = New System.IO.FileInfo(str)
                If chk.Length <= 0 Then
                    FileTrue = False
                Else
                    FileTrue = True
                End If
                chk = Nothing
            Else
                FileTrue = False
            End If
        Catch e As ApplicationException
            FileTrue = False
        End Try
        System.GC.Collect()
    End Function
    Private Sub PngButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PngButton1.Click
        Me.Close()
    End Sub
End Class
