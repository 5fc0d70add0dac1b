''' <summary>
''' Helpers the update form calls: detecting another running copy by process name, an OK-only
''' message box with a title, and finding and killing a process by name or id, which the in-place
''' update repeats until none remains.
''' </summary>
Module Mod_PWS更新管理員

    Function PrevInstance() As Boolean
        Return Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1
    End Function

    Sub MsgBoxA(ByVal Prompt As String, ByVal Title As String)
        MsgBox(Prompt, MsgBoxStyle.OkOnly, Title)
    End Sub

    Function ShowProcess(ByVal ProcessName As String) As Integer
        For Each p As Process In Process.GetProcessesByName(ProcessName)
            Return p.Id
        Next
        Return 0
    End Function

    Sub CloseProcess(ByVal ProcessId As Integer)
        Try
            Using p As Process = Process.GetProcessById(ProcessId)
                p.Kill()
                p.WaitForExit()
            End Using
        Catch ex As ArgumentException
            '程序已經結束
        End Try
    End Sub

End Module
