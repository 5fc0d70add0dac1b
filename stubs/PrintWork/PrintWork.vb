'Stand-in for the print management system PrintWork.exe, which is not on this machine:
'a window that shows its own file version (set at build with -p:FileVersion=...).
Module PrintWork

    Sub Main()
        Application.Run(New Form With {.Text = "PrintWork " & FileVersionInfo.GetVersionInfo(Application.ExecutablePath).FileVersion})
    End Sub

End Module
