'Runs PWS.exe as PrintWork starts it: a child process with its argument, under Mono on the display of the run,
'in a folder of its own with its own TMPDIR and its own update server stand-in as http_proxy.
'Looks at the windows through xdotool, as a user would.
Public Class Harness
    Implements IDisposable

    ''' <summary>
    ''' Four levels up from the test output folder, e.g. from tests/bin/Debug/net48/ to the
    ''' repository root.
    ''' </summary>
    Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../.."))
    ''' <summary>
    ''' Installing NewPrintWork leads to no update offer and OldPrintWork to one, as the tests
    ''' expect.
    ''' </summary>
    Public Shared ReadOnly NewPrintWork As String = Path.Combine(Root, "stubs/PrintWork/bin/1.1.0/PrintWork.exe")
    Public Shared ReadOnly OldPrintWork As String = Path.Combine(Root, "stubs/PrintWork/bin/Debug/net48/PrintWork.exe")
    ''' <summary>
    ''' A random folder per harness; Dispose kills every process whose command line contains it and
    ''' then deletes it.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly AppFolder As String = Path.Combine(Folder, "app")
    Public ReadOnly TempFolder As String = Path.Combine(Folder, "temp")
    ''' <summary>
    ''' Ends with a separator because PWS appends PrintWork.exe to the public path directly.
    ''' </summary>
    Public ReadOnly PublicFolder As String = Path.Combine(Folder, "public/")
    ''' <summary>
    ''' Mirrors the URL path /download/Upinfo under site, since the server maps request paths onto
    ''' that folder.
    ''' </summary>
    Public ReadOnly SiteFolder As String = Path.Combine(Folder, "site/download/Upinfo")
    ''' <summary>
    ''' Filled from the server's output on another thread, hence the SyncLock on every access.
    ''' </summary>
    Public ReadOnly Requests As New List(Of String)
    ReadOnly Port As Integer

    ''' <summary>
    ''' Without PrintWorkExe the app folder has no PrintWork.exe, so reading the local version
    ''' fails.
    ''' </summary>
    Sub New(Optional ByVal PrintWorkExe As String = Nothing)
        For Each SubFolder In {TempFolder, PublicFolder, SiteFolder, AppFolder}
            Directory.CreateDirectory(SubFolder)
        Next
        Dim Program = Path.Combine(Root, "src/bin/Debug/net48")
        For Each Name In Directory.GetFiles(Program, "PWS.exe*").Concat(Directory.GetFiles(Program, "*.dll"))
            File.Copy(Name, Path.Combine(AppFolder, Path.GetFileName(Name)))
        Next
        If PrintWorkExe IsNot Nothing Then File.Copy(PrintWorkExe, Path.Combine(AppFolder, "PrintWork.exe"))
        For Each Name In Directory.GetFiles(Path.Combine(Root, "stubs/UpdateServer/download/Upinfo"))
            File.Copy(Name, Path.Combine(SiteFolder, Path.GetFileName(Name)))
        Next
        ' Binding port 0 lets the system pick a free port, which is released for the server to
        ' take.
        Dim Probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Probe.Start()
        Port = CType(Probe.LocalEndpoint, Net.IPEndPoint).Port
        Probe.Stop()
        Dim Server = Run("mono", Path.Combine(Root, "stubs/UpdateServer/bin/Debug/net48/UpdateServer.exe") & " " & Path.Combine(Folder, "site") & " " & Port)
        AddHandler Server.OutputDataReceived, Sub(s, e)
                                                  SyncLock Requests
                                                      If e.Data IsNot Nothing Then Requests.Add(e.Data)
                                                  End SyncLock
                                              End Sub
        Server.BeginOutputReadLine()
        ' The server prints its prefix before any request, so a first output line shows it is
        ' listening.
        Assert.True(WaitUntil(Function() Requests.Count > 0), "the update server does not start")
    End Sub

    Function Run(ByVal FileName As String, ByVal Arguments As String) As Process
        Dim Info As New ProcessStartInfo(FileName, Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        ' MONO_IOMAP=all lets Mono resolve the backslash paths PWS builds.
        Info.EnvironmentVariables("MONO_IOMAP") = "all"
        ' TMPDIR makes PWS's temp directory TempFolder, which the tests check for leftovers.
        Info.EnvironmentVariables("TMPDIR") = TempFolder
        ' Every HTTP request, including the fixed addresses in PWS, goes through the local server,
        ' which prints each request path.
        Info.EnvironmentVariables("http_proxy") = "http://127.0.0.1:" & Port & "/"
        Return Process.Start(Info)
    End Function

    Function Start(ByVal Argument As String) As Process
        ' Quoted so the whole argument reaches Command() as one value.
        Return Run("mono", Path.Combine(AppFolder, "PWS.exe") & " """ & Argument & """")
    End Function

    Function Start(ByVal PublicPath As String, ByVal CompanyName As String) As Process
        Return Start(PublicPath & ",http://vendor.example/download/Upinfo/Pwsinfo.txt," & CompanyName)
    End Function

    'Starts PWS.exe and presses 檢查更新
    Function CheckForUpdate(ByVal PublicPath As String, Optional ByVal CompanyName As String = "範例印刷") As Process
        Dim PWS = Start(PublicPath, CompanyName)
        Click("檢查更新")
        Return PWS
    End Function

    Function Requested(ByVal Name As String) As Boolean
        SyncLock Requests
            Return Requests.Contains("/download/Upinfo/" & Name)
        End SyncLock
    End Function

    ''' <summary>
    ''' Polls every 200 ms; Condition runs at least once, so Seconds 0 means a single look.
    ''' </summary>
    Shared Function WaitUntil(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Integer = 30) As Boolean
        Dim Watch = Stopwatch.StartNew()
        Do
            If Condition() Then Return True
            Threading.Thread.Sleep(200)
        Loop While Watch.Elapsed.TotalSeconds < Seconds
        Return False
    End Function

    Shared Function Xdotool(ByVal Arguments As String) As String
        Dim Info As New ProcessStartInfo("xdotool", Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Text.Encoding.UTF8}
        Using P = Process.Start(Info)
            Dim Output = P.StandardOutput.ReadToEnd()
            P.WaitForExit()
            Return Output
        End Using
    End Function

    'The id of a visible window of that name, Nothing when none comes within Seconds
    Shared Function FindWindow(ByVal Name As String, Optional ByVal Seconds As Integer = 30) As String
        Dim Found As String = Nothing
        WaitUntil(Function()
                      ' xdotool prints one window id per line; each id's name is fetched and
                      ' compared in full.
                      For Each Id In Xdotool("search --onlyvisible --name .").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                          If Xdotool("getwindowname " & Id).TrimEnd(vbLf(0)) = Name Then Found = Id : Return True
                      Next
                      Return False
                  End Function, Seconds)
        Return Found
    End Function

    Shared Sub Click(ByVal Name As String)
        Dim Id = FindWindow(Name)
        Assert.True(Id IsNot Nothing, "no window " & Name)
        ' Clicks 5 pixels in from the window's top-left corner, so the named window must be the
        ' control itself.
        Xdotool("mousemove --window " & Id & " 5 5 click 1")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' pkill -f matches the folder anywhere in a command line, ending PWS, the server and the
        ' sleep copies before the folder is deleted.
        Process.Start("pkill", "-f " & Folder).WaitForExit()
        Directory.Delete(Folder, True)
    End Sub

End Class
