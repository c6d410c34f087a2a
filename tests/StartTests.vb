Public Class StartTests
    Const PolicyKey As String = "Software\Microsoft\Windows\CurrentVersion\Policies\Explorer"

    <Theory>
    <InlineData(1, "当前状态:锁定")>
    <InlineData(0, "当前状态:未锁定")>
    <InlineData(Nothing, "当前状态:未锁定")>
    <InlineData(2, "只允许运行--")>
    Public Sub TitleShowsTheRestrictRunValue(value As Object, title As String)
        Using key = Registry.CurrentUser.CreateSubKey(PolicyKey)
            If value Is Nothing Then key.DeleteValue("RestrictRun", False) Else key.SetValue("RestrictRun", value, RegistryValueKind.DWord)
        End Using
        Using form As New gpedit.FormMMC
            form.Show()
            Assert.Equal(title, form.Text)
        End Using
    End Sub
End Class
