' Turns a per-user Explorer lockdown on or off by running batch scripts from the startup folder
' through a hidden cmd.exe, and reads the RestrictRun policy value to show the current state.
' status reads the registry into keyValue. ButtonLock_Click then uses keyValue to choose between
' the unlock script, which needs a code check first, and the lock script. After either script,
' Explorer is killed and restarted, and status refreshes the caption and icon.
Imports Microsoft.Win32.Registry

Public Class FormMMC

    Dim keyValue As String
    ''' <summary>
    ''' Sends Data to a hidden cmd.exe as typed input, followed by Exit, and blocks until the shell
    ''' ends. The result is always an empty string, even on failure.
    ''' </summary>
    Public Function CMD_line(ByVal Data As String) As String
        Try
            Dim myProcess As New Process
            myProcess.StartInfo.FileName = "cmd.exe"
            myProcess.StartInfo.UseShellExecute = False
            myProcess.StartInfo.RedirectStandardInput = True
            myProcess.StartInfo.RedirectStandardOutput = True
            myProcess.StartInfo.RedirectStandardError = True
            myProcess.StartInfo.CreateNoWindow = True
            myProcess.Start()
            Application.DoEvents()
            myProcess.StandardInput.WriteLine(Data)
            myProcess.StandardInput.WriteLine("Exit")
            myProcess.WaitForExit()
            myProcess.Close()
            CMD_line = ""
        Catch ex As Exception
            CMD_line = ""
        End Try
    End Function
    Private Sub ButtonLock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLock.Click
        TopMost = False
        Try
            ' keyValue holds the value read by the last status call, where 1 means locked.
            If keyValue = 1 Then
                ' A wrong code leaves through Exit Try, which skips the script, the Explorer
                ' restart and the refresh.
                If InputBox("华辰", "验证") <> My.Settings.UnlockCode Then Exit Try
                If My.Computer.FileSystem.FileExists(Application.StartupPath + "\dis_gp.bat") Then
                    ' The Explorer kill and restart lines are stripped from the script so that
                    ' Explorer restarts only once, below.
                    CMD_line(My.Computer.FileSystem.ReadAllText(Application.StartupPath + "\dis_gp.bat").Replace("Taskkill /f /im explorer.exe", "").Replace("explorer", ""))
                Else
                    MsgBox("命令文件未找到", MsgBoxStyle.Information, "命令文件")
                End If
            Else
                If My.Computer.FileSystem.FileExists(Application.StartupPath + "\en_gp.bat") Then
                    CMD_line(My.Computer.FileSystem.ReadAllText(Application.StartupPath + "\en_gp.bat").Replace("Taskkill /f /im explorer.exe", "").Replace("explorer", ""))
                Else
                    MsgBox("命令文件未找到", MsgBoxStyle.Information, "命令文件")
                End If
            End If
            CMD_line("Taskkill /f /im explorer.exe" & vbNewLine & "explorer")
            ' CMD_line waits for cmd.exe to exit, so the registry already holds the script's value
            ' when it is read below.
            System.Threading.Thread.Sleep(1000)
            Call status()
            MsgBox(Text)
        Catch ex As Exception

        End Try
        ' This sits after the Try, so the window becomes topmost again even when the code check
        ' fails or an error is caught.
        TopMost = True
    End Sub

    Private Sub FormMMC_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call status()
    End Sub

    Private Sub status()
        ' A missing value yields "00000000", which compares equal to 0, so the form reports
        ' unlocked. Any value other than 0 or 1 leaves the caption and icon unchanged.
        keyValue = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Policies\Explorer", "RestrictRun", "00000000")
        If keyValue = 1 Then
            Text = "当前状态:锁定"
            ButtonLock.Image = My.Resources.stock_lock
        ElseIf keyValue = 0 Then
            Text = "当前状态:未锁定"
            ButtonLock.Image = My.Resources.stock_lock_open
        End If
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        If My.Computer.FileSystem.FileExists(Application.StartupPath + "\ie.bat") Then
            Process.Start(Application.StartupPath + "\ie.bat")
            ' Adds iexplore.exe as a value under the RestrictRun key, and only when ie.bat exists.
            Call CMD_line("reg add HKCU\Software\Microsoft\Windows\CurrentVersion\Policies\Explorer\RestrictRun /v iexplore.exe /t reg_sz /d iexplore.exe /f")
        End If
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        CMD_line("Taskkill /f /im explorer.exe" & vbNewLine & "explorer")
    End Sub
End Class
