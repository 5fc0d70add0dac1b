Imports System.Net
Imports System.Text
Imports System.IO
''' <summary>
''' Drives one update of PrintWork.exe from a command line of public path, info address and company
''' name: Load only checks and stores these, and Button2 runs the whole check, download, decompress
''' and copy sequence on the UI thread.
''' </summary>
Public Class Frm_PWS更新服務員

    Dim DownloadUrl As String
    Dim destinationFileName As String
    Dim CurrentVersionInfo As String = ""
    Dim NewVersionInfo As String = ""
    Dim NewFileDownloadPath As String = ""
    ''' <summary>
    ''' The download address's file name without extension, e.g. an address ending in PrintWork.gz
    ''' gives PrintWork; the package is saved under TempPath by that name.
    ''' </summary>
    Dim DownLoadCompressFile As String
    ''' <summary>
    ''' Joined directly to PrintWork.exe, so it must end with a separator; an exact match with the
    ''' program folder plus a backslash selects the in-place update.
    ''' </summary>
    Dim PublicPath As String = ""
    Dim ExeFilePathName As String
    Dim m_ZipUtility As ZipUtility
    Dim Enterkey As String = vbNewLine
    Dim TempPath As String
    Dim AllSpecialDirectory(7) As EverySpecialDirectory
    Dim CompanyNameA As String
    Dim ProgramName As String

    Private Sub Frm_PWS更新服務員_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' PrevInstance counts this process too, so it is true only when another process of the
        ' same name runs; End stops the application at once.
        If Mod_PWS更新管理員.PrevInstance Then
            MsgBox("PWS更新服務員已經在執行中。")
            End
        End If

        m_ZipUtility = New ZipUtility

        Label1.Text = "PWS更新服務員將協助您更新印刷管理系統。" & Enterkey & Enterkey &
                      "僅保固內客戶可獲取免費更新。" & Enterkey &
                      "保固外客戶請勿更新，以免資料庫版本不同造成問題。"

        Try
            'Parameter must be PublicPath,DownloadUrl,CompanyName
            Dim StrInput As String = Command()

            If InStr(StrInput, ",") = 0 Then
                MsgBox("參數錯誤。")
                Me.Close()
                Me.Dispose()
                Exit Sub
            End If

            Dim StrInputArray() As String = Split(StrInput, ",")

            ' With one comma the array has two elements and reading index 2 throws into this
            ' catch; fields past the third are ignored.
            Try
                PublicPath = StrInputArray(0).Trim
                DownloadUrl = StrInputArray(1).Trim
                CompanyNameA = StrInputArray(2).Trim
            Catch ex As Exception
                MsgBox("參數錯誤。")
                Me.Close()
                Exit Sub
            End Try

            TempPath = My.Computer.FileSystem.SpecialDirectories.Temp
            ' Without this, names appended to TempPath would land beside the temp folder rather
            ' than in it.
            If Strings.Right(TempPath, 1) <> "\" Then TempPath = TempPath + "\"

            ' An argument of ,, passes both earlier checks as three empty fields, so only this
            ' test refuses it.
            If PublicPath.Trim = "" Or DownloadUrl.Trim = "" Or CompanyNameA.Trim = "" Then
                MsgBoxA("參數錯誤。" & Enterkey &
                "請由印刷管理系統啟動更新管理員以確保版本一致性。", "訊息")
                Me.Close()
            End If

            destinationFileName = TempPath & "Pwsinfo.txt"
            ' Appending a backslash and collapsing a doubled one gives the right path whether or
            ' not the folder ends in a separator, e.g. C:\ gives C:\PrintWork.exe.
            ExeFilePathName = Replace(My.Application.Info.DirectoryPath & "\", "\\", "\") & "PrintWork.exe"

        Catch ex As Exception
            MsgBoxA(ex.Message, "訊息")
            Me.Close()
            Me.Dispose()
        End Try
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        下載更新()
    End Sub
    ''' <summary>
    ''' Steps run in order: network, company check, info download and parse, local version,
    ''' comparison, confirmation, package download, decompression, copy. All of them block the UI
    ''' thread; DoEvents lets the list repaint between steps, and a failing step adds a list line
    ''' and returns.
    ''' </summary>
    Sub 下載更新()
        Dim Errorstr As String = ""
        With ListBox1.Items
            Try
                .Clear()
                NewVersionInfo = ""
                CurrentVersionInfo = ""
                Application.DoEvents()
                Dim myWebClient As WebClient
                myWebClient = New WebClient()
                .Add("請稍候，正在從網站上檢查更新版本。")
                .Add("這個動作將會連上網際網路")
                .Add("您若有安裝防火牆，防火牆必須放行。")
                .Add("")
                .Add("開始檢查更新")
                My.Application.DoEvents()
                ' Returns before any download and leaves the button enabled for another try.
                If Not Me.測試本機網路(Errorstr) Then
                    .Add("")
                    .Add("目前無法連線網際網路，當可以連線時再試一次")
                    ListBox1.SelectedIndex = .Count - 1

                    Exit Sub
                End If

                ' Runs before the info file is fetched, so a refused company never downloads it.
                If CheckBlackName(CompanyNameA) Then
                    Me.Close()
                    Me.Dispose()
                    Exit Sub
                End If
                My.Application.DoEvents()

                myWebClient.DownloadFile(DownloadUrl, destinationFileName)

                解析記錄檔()

                DownLoadCompressFile = Path.GetFileNameWithoutExtension(NewFileDownloadPath)
                CurrentVersionInfo = 取得應用程式版本號碼(ExeFilePathName)
                ' Empty means the local exe could not be read; 取得應用程式版本號碼 has already shown why.
                If CurrentVersionInfo = "" Then
                    Beep()
                    .Add("更新失敗，請連繫原廠。")
                    Exit Sub
                End If

                Dim NewVersion As Version = Nothing
                Dim CurrentVersion As Version = Nothing
                Dim HasNewVersion As Boolean
                ' As Version values 1.10.0 ranks above 1.9.0; only when either string fails to
                ' parse does string comparison decide, where 1.10.0 ranks below 1.9.0.
                If Version.TryParse(NewVersionInfo, NewVersion) AndAlso Version.TryParse(CurrentVersionInfo, CurrentVersion) Then
                    HasNewVersion = NewVersion > CurrentVersion
                Else
                    HasNewVersion = NewVersionInfo > CurrentVersionInfo
                End If

                If HasNewVersion Then
                    .Add("搜尋到有新版本。")
                    If MsgBox("有新版本是否下載? ", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        ' Disabled so a click processed by the DoEvents calls cannot start a
                        ' second run; the decline branch and the catch enable it again.
                        Button2.Enabled = False
                        If PublicPath.Trim = Replace(My.Application.Info.DirectoryPath.Trim & "\", "\\", "\") Then .Add("預設下載存放路徑與主程式執行檔路徑相同")

                        .Add("正在開始下載更新" & Enterkey &
                            "下載的同時，您可以繼續您的工作。")
                        ' Timer1 hides the window on its first tick during the download; it is
                        ' disabled right after, so a download ending before that tick leaves the
                        ' window shown.
                        Timer1.Enabled = True
                        NotifyIcon1.Text = "PWS 更新服務員/下載更新中..."
                        Application.DoEvents()

                        ' Progress dialog on, no credentials, 100 ms connection timeout,
                        ' overwrite; cancelling in the dialog throws into the catch below.
                        My.Computer.Network.DownloadFile(
                            NewFileDownloadPath,
                            TempPath & DownLoadCompressFile, "", "", True, 100, True, FileIO.UICancelOption.ThrowException)

                        .Add("下載完成，正在解壓縮檔案，請稍候。")
                        Timer1.Enabled = False
                        Show()

                        Cursor = Cursors.WaitCursor
                        Application.DoEvents()

                        ' The compressed file is deleted inside 解壓縮檔案 either way, and on failure
                        ' ZipUtility has already removed any partial PrintWork.exe.
                        Dim UnzipError = 解壓縮檔案(TempPath & DownLoadCompressFile, TempPath & "PrintWork.exe")

                        If System.IO.File.Exists(TempPath & DownLoadCompressFile) Then System.IO.File.Delete(TempPath & DownLoadCompressFile)

                        Cursor = Cursors.Default

                        ' A failed decompression does not return here: the copy below then finds
                        ' no temporary PrintWork.exe, reports the copy failure and returns.
                        If UnzipError = "" Then
                            .Add("解壓完成。")
                            NotifyIcon1.Text = "PWS 更新服務員"
                            ListBox1.SelectedIndex = .Count - 1
                            My.Application.DoEvents()
                            Show()

                        Else
                            Beep()
                            Beep()
                            .Add("更新檔解壓縮失敗" & Enterkey & UnzipError & Enterkey & "請重新下載或是連繫原廠。")
                            NotifyIcon1.Text = "PWS 更新服務員"
                            Show()
                        End If

                        ListBox1.SelectedIndex = .Count - 1
                        My.Application.DoEvents()

                        ' The public path is the program folder itself, so a running PrintWork
                        ' must end before its exe is overwritten.
                        If PublicPath.Trim = Replace(My.Application.Info.DirectoryPath.Trim & "\", "\\", "\") Then
                            Do
                                ' PWS關閉即將結束
                                Dim FoundId = ShowProcess("PrintWork")
                                If FoundId = 0 Then Exit Do

                                MsgBoxA("更新管理員偵測到有一個印刷管理系統正在執行中，請先儲存您的工作並結束印刷管理系統" & Enterkey &
                                        "直接按下確定鍵，由系統直接關閉並更新到新版本。", "訊息")

                                ' Killed as soon as the message is answered; saving is left to the
                                ' user before pressing OK.
                                CloseProcess(FoundId)

                                Application.DoEvents()
                            Loop
                            .Add("正在複製檔案。")
                            ListBox1.SelectedIndex = .Count - 1
                            My.Application.DoEvents()
                            Errorstr = FileCopy(TempPath & "PrintWork.exe", PublicPath & "PrintWork.exe")

                            If Not Errorstr = "" Then
                                ListBox1.Items.Add("複製檔案失敗。")
                                ListBox1.Items.Add(Errorstr)
                                Exit Sub
                            Else
                                .Add("複製完成")
                                .Add("正在刪除暫存檔...")
                                ListBox1.SelectedIndex = .Count - 1
                                My.Application.DoEvents()

                                If System.IO.File.Exists(TempPath & "PrintWork.exe") Then System.IO.File.Delete(TempPath & "PrintWork.exe")

                                .Add("更新完畢，重新啟動印刷管理系統。")
                                My.Application.DoEvents()
                                ' Starts the new exe minimized with focus; closing the form then
                                ' ends this program.
                                Shell(Replace(My.Application.Info.DirectoryPath.Trim & "\", "\\", "\") & "PrintWork.exe", AppWinStyle.MinimizedFocus)
                                NotifyIcon1.Text = "PWS 更新服務員"
                                Me.Close()
                                Exit Sub
                            End If

                        End If

                        ' Any other public path only receives the new exe; the program folder's
                        ' copy is left as it is.
                        Errorstr = FileCopy(TempPath & "PrintWork.exe", PublicPath & "PrintWork.exe")
                        ListBox1.SelectedIndex = .Count - 1
                        My.Application.DoEvents()

                        If Not Errorstr = "" Then
                            .Add("複製檔案失敗。")
                            .Add(Errorstr)

                            Exit Sub
                        Else
                            .Add("複製完成")
                            .Add("正在刪除暫存檔...")
                            ListBox1.SelectedIndex = .Count - 1
                            My.Application.DoEvents()

                            If System.IO.File.Exists(TempPath & "PrintWork.exe") Then System.IO.File.Delete(TempPath & "PrintWork.exe")

                        End If

                        .Add("更新完畢。")
                        .Add("更新程式已經放置於公用資料夾，當您下次啟動印刷管理系統時，將會更新到新版。")
                        ListBox1.SelectedIndex = .Count - 1
                        My.Application.DoEvents()
                        NotifyIcon1.Text = "PWS 更新服務員"

                        Show()

                    Else
                        Label1.Text = "使用者放棄。"
                        ListBox1.Items.Add("使用這放棄。")
                        ListBox1.SelectedIndex = .Count - 1
                        My.Application.DoEvents()
                        NotifyIcon1.Text = "PWS 更新服務員"
                        Button2.Enabled = True
                    End If

                Else
                    Beep()
                    .Add("沒有新版本，您目前的版本已經是最新的了。")
                End If
                ListBox1.SelectedIndex = ListBox1.Items.Count - 1
            Catch ex As Exception
                Button2.Enabled = True
                Label1.Text = "更新並未完成。"
                Timer1.Enabled = False
                Show()
                MsgBox("例外狀況: " & Enterkey & ex.Message)
                ListBox1.Items.Add("更新並未完成。")
                ListBox1.Items.Add("例外狀況: " & Enterkey & ex.Message)
                ListBox1.SelectedIndex = ListBox1.Items.Count - 1
                NotifyIcon1.Text = "PWS 更新服務員"
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Each line is name,version,package address and overwrites the three fields, so the last line
    ''' wins, e.g. two lines give the second line's version.
    ''' </summary>
    Sub 解析記錄檔()
        Try
            Using sr As StreamReader = File.OpenText(destinationFileName)
                Dim s As String
                Dim StrInputArray() As String
                s = sr.ReadLine()
                While (Not s Is Nothing)
                    StrInputArray = Split(s, ",")
                    ' A line with fewer than three fields closes the form and returns normally, so
                    ' 下載更新 goes on with the fields it has and the info file stays on disk.
                    Try
                        ProgramName = StrInputArray(0).Trim
                        NewVersionInfo = StrInputArray(1).Trim
                        NewFileDownloadPath = StrInputArray(2).Trim
                    Catch ex As Exception
                        MsgBox("記錄檔內容錯誤。")
                        Me.Close()
                        Exit Sub
                    End Try


                    s = sr.ReadLine()
                End While

            End Using
            ' Deleted only after the Using has closed the reader; the next check downloads a fresh
            ' copy.
            If System.IO.File.Exists(destinationFileName) Then
                System.IO.File.Delete(destinationFileName)
            End If

        Catch E As Exception
            MessageBox.Show("檔案無法開啟或讀取。" &
                            System.Environment.NewLine &
                            "請確認檔案名稱是否正確，以及您是否有讀取權限。" &
                            System.Environment.NewLine & System.Environment.NewLine &
                            "例外狀況：" & E.Message)
            Throw
        End Try
    End Sub


    Private Sub Button1_Click_1(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Hides at most once per download: the tick disables the timer, which only 下載更新 enables again.
    ''' </summary>
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        If Timer1.Enabled = True Then
            Hide()
        End If
        Timer1.Enabled = False
    End Sub

    ''' <summary>
    ''' Returns an empty string on success or an error text, refusing empty paths; both outcomes
    ''' delete the compressed source.
    ''' </summary>
    Function 解壓縮檔案(ByVal SourceFile As String, ByVal DestinationFile As String) As String
        If (SourceFile.Length > 0 AndAlso DestinationFile.Length > 0) Then

            Try
                m_ZipUtility.DecompressFile(SourceFile, DestinationFile)

                If System.IO.File.Exists(SourceFile) Then
                    System.IO.File.Delete(SourceFile)

                End If
                DestinationFile = ""
                SourceFile = ""
                解壓縮檔案 = ""
            Catch ex As Exception
                If System.IO.File.Exists(SourceFile) Then System.IO.File.Delete(SourceFile)
                解壓縮檔案 = "解壓縮檔案過程中發生錯誤!" & System.Environment.NewLine & ex.Message
            End Try

        Else
            Return "路徑為空，解壓縮失敗。"

        End If
    End Function

    Public Function 取得應用程式版本號碼(ByVal FileName As String) As String
        Try
            Dim MyVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(FileName)
            Return MyVersion.FileMajorPart & "." & MyVersion.FileMinorPart & "." & MyVersion.FilePrivatePart
        Catch ex As Exception
            MsgBoxA("無法取得印刷管理系統版本號碼，程式可能不存在。" & vbCrLf &
                  "錯誤訊息: " & ex.Message, "訊息")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Copies with overwrite and returns the exception message instead of throwing, an empty string
    ''' on success; inside this class it is called instead of the VB runtime's FileCopy.
    ''' </summary>
    Public Function FileCopy(ByVal SourceFile As String, ByVal DestinationFile As String) As String
        Try
            System.IO.File.Copy(SourceFile, DestinationFile, True)
        Catch ex As Exception
            Return ex.Message
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Returns True when any line of the downloaded UTF-8 list occurs anywhere in CompanyName, e.g.
    ''' a line 過期 matches a name containing it; the list file is deleted on each exit. On failure it
    ''' reports, closes the form and returns False, the Boolean default.
    ''' </summary>
    Function CheckBlackName(CompanyName As String) As Boolean
        Dim MyWebClient As New WebClient
        Dim strArray() As String

        Try
            MyWebClient.DownloadFile("http://vendor.example/download/Upinfo/BlackName.tmp", TempPath & "BlackName.tmp")
            MyWebClient = Nothing
            strArray = File.ReadAllLines(TempPath & "BlackName.tmp", System.Text.Encoding.UTF8)
            For Each item As String In strArray
                If InStr(CompanyName, item) Then
                    MsgBoxA("抱歉，您已經過了保固期，無法獲得免費更新。" & Enterkey & Enterkey &
                            "目前，您可以以一個優惠的價格購買昇級版本，並同時享有壹年的維護保固與免費更新服務。" & Enterkey & Enterkey &
                            "範例軟體工作室" & Enterkey &
                            "http://vendor.example", "訊息")
                    File.Delete(TempPath & "BlackName.tmp")
                    Return True
                End If
            Next

            If IO.File.Exists(TempPath & "BlackName.tmp") Then System.IO.File.Delete(TempPath & "BlackName.tmp")
            Return False

        Catch ex As Exception
            If IO.File.Exists(TempPath & "BlackName.tmp") Then IO.File.Delete(TempPath & "BlackName.tmp")
            MsgBoxA("更新遇到例外狀況，請連繫原廠。" & Enterkey & ex.Message, "訊息")
            Me.Close()
        End Try

    End Function

    ''' <summary>
    ''' IsAvailable only reports a network connection, not that the download site answers; Message
    ''' is set only if checking throws, and the function then returns False.
    ''' </summary>
    Function 測試本機網路(ByRef Message As String) As Boolean
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            Message = ""

            Application.DoEvents()

            If My.Computer.Network.IsAvailable Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Message = ex.Message
        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try

    End Function

End Class
