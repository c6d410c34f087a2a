Imports System.IO
Imports System.Reflection

''' <summary>
''' The window's jobs, each through its real control, with the stand-ins of stubs/ on PATH. A timer
''' answers the code prompt and closes each message box as a user would, keeping what it showed.
''' </summary>
Public Class FormMMCTests
    Implements IDisposable

    Const PolicyKey As String = "Software\Microsoft\Windows\CurrentVersion\Policies\Explorer"
    ReadOnly form As New gpedit.FormMMC
    ReadOnly messages As New List(Of String)
    ''' <summary>
    ''' A WinForms timer ticks on the UI thread, and modal message loops keep pumping its ticks, so
    ''' it can answer dialogs that the form's click handlers show modally.
    ''' </summary>
    ReadOnly dialogs As New Timer With {.Interval = 100, .Enabled = True}
    ''' <summary>
    ''' The text AnswerDialogs types into the code prompt; tests set it before the click that shows
    ''' the prompt.
    ''' </summary>
    Dim code As String

    ''' <summary>The program reads its command files from Application.StartupPath, here the test
    ''' host's folder: the build's copies go there for each test and are taken away after it.</summary>
    ReadOnly commandFiles As String() = Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.bat")
    Const AllowList As String = PolicyKey & "\RestrictRun"
    Const Restrictions As String = "Software\Policies\Microsoft\Internet Explorer\Restrictions"
    ''' <summary>The program's My.Settings, where the unlock code is kept.</summary>
    ReadOnly settings As Configuration.ApplicationSettingsBase = GetType(gpedit.FormMMC).Assembly.GetType("gpedit.My.MySettings").GetProperty("Default").GetValue(Nothing)

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own form, timer and
    ''' message list.
    ''' </summary>
    Public Sub New()
        AddHandler dialogs.Tick, AddressOf AnswerDialogs
        ' Passing False ignores keys that are already gone, so each test starts without allow-list
        ' entries or restrictions left by an earlier test.
        Registry.CurrentUser.DeleteSubKeyTree(AllowList, False)
        Registry.CurrentUser.DeleteSubKeyTree(Restrictions, False)
        For Each script In commandFiles
            File.Copy(script, Path.Combine(Application.StartupPath, Path.GetFileName(script)), True)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        dialogs.Dispose()
        form.Dispose()
        ' Reload drops in-memory values that were never saved, such as the UnlockCode one test
        ' assigns.
        settings.Reload()
        For Each script In commandFiles
            ' File.Delete ignores a file that is already gone, as en_gp.bat is after
            ' LockWithoutItsCommandFileSaysSo.
            File.Delete(Path.Combine(Application.StartupPath, Path.GetFileName(script)))
        Next
        For Each id In Shells()
            Process.GetProcessById(id).Kill()
        Next
    End Sub

    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        ' ToList takes a snapshot first, because closing a dialog changes Application.OpenForms
        ' while it is being walked.
        For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form AndAlso f.Visible).ToList()
            ' A dialog with a TextBox is treated as the code prompt; any other visible form is
            ' treated as a message box.
            Dim prompt = dialog.Controls.OfType(Of TextBox)().FirstOrDefault()
            If prompt Is Nothing Then
                ' Reads the non-public instance field msgbox_text of the dialog's type; a dialog
                ' type without that field makes GetField return Nothing and this line throw.
                messages.Add(CStr(dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog)))
                dialog.Close()
            Else
                prompt.Text = code
                ' Submits the code as Enter would; it needs the prompt to have an AcceptButton
                ' set.
                dialog.AcceptButton.PerformClick()
            End If
        Next
    End Sub

    Private Sub Click(control As String)
        ' Looks the control up by name among the form's direct children only.
        Dim target = form.Controls(control)
        If TypeOf target Is Button Then
            CType(target, Button).PerformClick()
        Else
            Dim link = CType(target, LinkLabel)
            ' LinkLabel has no PerformClick, so its protected OnLinkClicked is invoked for the
            ' first link, which raises LinkClicked as a real click does.
            GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
        End If
    End Sub

    ''' <summary>Opens the key, reads and closes it, so that what cmd.exe wrote is seen.</summary>
    Private Shared Function Read(key As String, name As String) As Object
        Using opened = Registry.CurrentUser.OpenSubKey(key)
            Return opened?.GetValue(name)
        End Using
    End Function

    Private Shared Sub SetRestrictRun(value As Object)
        Using key = Registry.CurrentUser.CreateSubKey(PolicyKey)
            ' Nothing removes the value, so the form sees RestrictRun missing rather than set to
            ' some number.
            If value Is Nothing Then key.DeleteValue("RestrictRun", False) Else key.SetValue("RestrictRun", value, RegistryValueKind.DWord)
            key.Flush()
        End Using
    End Sub

    ''' <summary>The process ids of the running shell stand-ins.</summary>
    Private Shared Function Shells() As List(Of Integer)
        ' -f matches against the full command line, which for a managed program under mono holds
        ' explorer.exe; pgrep prints one id per line and nothing when none match, which gives an
        ' empty list.
        Using pgrep = Process.Start(New ProcessStartInfo("pgrep", "-f explorer.exe") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return pgrep.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(AddressOf Integer.Parse).ToList()
        End Using
    End Function

    Private Shared Function Eventually(condition As Func(Of Boolean)) As Boolean
        Dim deadline = Date.Now.AddSeconds(10)
        Do Until condition() OrElse Date.Now > deadline
            Threading.Thread.Sleep(100)
        Loop
        Return condition()
    End Function

    ''' <summary>
    ''' A missing RestrictRun is shown like 0 as unlocked, and 2 gets a different title again.
    ''' </summary>
    <Theory>
    <InlineData(1, "当前状态:锁定")>
    <InlineData(0, "当前状态:未锁定")>
    <InlineData(Nothing, "当前状态:未锁定")>
    <InlineData(2, "只允许运行--")>
    Public Sub StartShowsTheStateInTheTitle(value As Object, title As String)
        SetRestrictRun(value)
        form.Show()
        Assert.Equal(title, form.Text)
    End Sub

    <Fact>
    Public Sub LockTurnsThePolicyOnAndRestartsTheShell()
        SetRestrictRun(0)
        form.Show()
        Click("ButtonLock")
        Assert.Equal(Of Object)(1, Read(PolicyKey, "RestrictRun"))
        Assert.Equal(Of Object)("gpedit.exe", Read(AllowList, "1"))
        Assert.Equal("当前状态:锁定", form.Text)
        Assert.Equal({"当前状态:锁定"}, messages)
        Assert.True(Eventually(Function() Shells().Count = 1))
    End Sub

    ''' <summary>
    ''' With no UnlockCode set, 3330 opens the lock; once it is set to 2468, 3330 is refused and
    ''' only 2468 works.
    ''' </summary>
    <Theory>
    <InlineData(Nothing, "1234", "3330")>
    <InlineData("2468", "3330", "2468")>
    Public Sub UnlockRunsOnlyWithTheCode(configured As String, wrong As String, right As String)
        If configured IsNot Nothing Then settings("UnlockCode") = configured
        SetRestrictRun(1)
        form.Show()
        code = wrong
        Click("ButtonLock")
        Assert.Equal(Of Object)(1, Read(PolicyKey, "RestrictRun"))
        Assert.Equal("当前状态:锁定", form.Text)
        ' A wrong code changes nothing: no message appears and no shell is started.
        Assert.Empty(messages)
        Assert.Empty(Shells())

        code = right
        Click("ButtonLock")
        Assert.Equal(Of Object)(0, Read(PolicyKey, "RestrictRun"))
        Assert.Equal("当前状态:未锁定", form.Text)
        Assert.Equal({"当前状态:未锁定"}, messages)
    End Sub

    <Fact>
    Public Sub LockWithoutItsCommandFileSaysSo()
        SetRestrictRun(0)
        form.Show()
        ' Only the copy in the startup folder is removed, so the program should report the missing
        ' command file and leave RestrictRun at 0.
        File.Delete(Path.Combine(Application.StartupPath, "en_gp.bat"))
        Click("ButtonLock")
        Assert.Equal("命令文件未找到", messages(0))
        Assert.Equal(Of Object)(0, Read(PolicyKey, "RestrictRun"))
    End Sub

    <Fact>
    Public Sub RestrictIESetsItsPolicyAndAllowsIExplore()
        form.Show()
        Click("LinkLabel1")
        Assert.True(Eventually(Function() 1.Equals(Read(Restrictions, "NoBrowserOptions"))))
        Assert.True(Eventually(Function() "iexplore.exe".Equals(Read(AllowList, "iexplore.exe"))))
    End Sub

    <Fact>
    Public Sub ApplyRestartsTheShell()
        Dim running = Process.Start(New ProcessStartInfo("explorer.exe") With {.UseShellExecute = False}).Id
        Assert.True(Eventually(Function() Shells().Contains(running)))
        form.Show()
        Click("LinkLabel2")
        Assert.True(Eventually(Function() Shells().Count = 1 AndAlso Not Shells().Contains(running)))
    End Sub
End Class
