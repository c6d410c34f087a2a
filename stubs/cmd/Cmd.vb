' Stand-in for Windows' cmd.exe with just what gpedit and its command files use: it runs the
' commands read from standard input (until "exit") or from the file given as /c FILE, one a line.
' Known commands: reg add, reg delete, taskkill /im and explorer (which starts the shell stand-in).
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

Module Cmd
    Sub Main(args As String())
        Dim input As TextReader = If(args.Length = 2 AndAlso args(0).ToLower() = "/c", New StreamReader(args(1)), Console.In)
        Dim line = input.ReadLine()
        Do Until line Is Nothing OrElse line.Trim().ToLower() = "exit"
            line = Regex.Replace(line, "%([^%]+)%", Function(m) If(Environment.GetEnvironmentVariable(m.Groups(1).Value), m.Value)).Trim()
            If line <> "" Then
                Try
                    Run(Regex.Matches(line, """[^""]*""|\S+").Cast(Of Match)().Select(Function(m) m.Value.Trim(""""c)).ToList())
                Catch ex As Exception
                    Console.Error.WriteLine("ERROR: " & ex.Message)
                End Try
            End If
            line = input.ReadLine()
        Loop
    End Sub

    Sub Run(words As List(Of String))
        Select Case words(0).ToLower()
            Case "reg"
                Reg(words(1).ToLower(), words(2), Switch(words, "/v"), Switch(words, "/t"), Switch(words, "/d"))
            Case "taskkill"
                Dim image = Switch(words, "/im")
                For Each p In Process.GetProcesses()
                    If image.Equals(ImageName(p.Id), StringComparison.OrdinalIgnoreCase) Then p.Kill()
                Next
            Case "explorer"
                Process.Start(New ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "explorer.exe")) With {.UseShellExecute = False})
            Case Else
                ' Any command other than reg, taskkill and explorer gets this message here, unlike
                ' cmd.exe, which also runs its other built-in commands and programs found on PATH.
                Console.Error.WriteLine("'" & words(0) & "' is not recognized as an internal or external command," & vbCrLf & "operable program or batch file.")
        End Select
    End Sub

    ''' <summary>The word after the switch name (any case), or Nothing.</summary>
    Function Switch(words As List(Of String), name As String) As String
        Dim at = words.FindIndex(Function(w) w.ToLower() = name)
        Return If(at >= 0 AndAlso at + 1 < words.Count, words(at + 1), Nothing)
    End Function

    Sub Reg(verb As String, keyPath As String, name As String, type As String, data As String)
        Dim root = keyPath.Split("\"c)(0).ToUpper()
        If root <> "HKCU" AndAlso root <> "HKEY_CURRENT_USER" Then Throw New ArgumentException("Invalid key name.")
        Dim subKey = keyPath.Substring(root.Length).TrimStart("\"c)
        If verb = "add" Then
            Using key = Registry.CurrentUser.CreateSubKey(subKey)
                If name IsNot Nothing OrElse data IsNot Nothing Then
                    If String.Equals(type, "REG_DWORD", StringComparison.OrdinalIgnoreCase) Then
                        key.SetValue(If(name, ""), CInt(data), RegistryValueKind.DWord)
                    Else
                        key.SetValue(If(name, ""), If(data, ""), RegistryValueKind.String)
                    End If
                End If
                key.Flush()
            End Using
        ElseIf verb = "delete" AndAlso name Is Nothing Then
            ' Here a missing key is passed over without an error and there is no confirmation
            ' prompt, whereas Windows' reg delete asks before deleting unless /f is given, and
            ' reports an error for a key that does not exist.
            Registry.CurrentUser.DeleteSubKeyTree(subKey, False)
        ElseIf verb = "delete" Then
            Using key = Registry.CurrentUser.OpenSubKey(subKey, True)
                ' A missing key or value is passed over silently here, unlike Windows' reg, which
                ' reports that it could not find it.
                key?.DeleteValue(name, False)
                key?.Flush()
            End Using
        Else
            Throw New ArgumentException("Invalid syntax.")
        End If
    End Sub

    ''' <summary>The image (file name) a process runs; for a managed program under mono, its .exe.</summary>
    Function ImageName(id As Integer) As String
        Try
            Dim args = File.ReadAllText("/proc/" & id & "/cmdline").Split(ChrW(0))
            Dim image = Path.GetFileName(args(0))
            If image.StartsWith("mono") Then image = Path.GetFileName(args.FirstOrDefault(Function(a) a.EndsWith(".exe", StringComparison.OrdinalIgnoreCase)))
            Return image
        Catch ex As IOException
            Return Nothing
        End Try
    End Function
End Module
