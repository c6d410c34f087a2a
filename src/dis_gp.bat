reg add HKCU\Software\Microsoft\Windows\CurrentVersion\Policies\Explorer /v RestrictRun /t REG_DWORD /d 0 /f
Taskkill /f /im explorer.exe
explorer
