' Stand-in for the Windows shell (explorer.exe): it starts and stays running until it is ended.
Module Explorer
    Sub Main()
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
