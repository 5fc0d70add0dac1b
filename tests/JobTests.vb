'One class, so that no two programs share the display at once.
Public Class JobTests

    ''' <summary>
    ''' The form's title, looked for as a window name.
    ''' </summary>
    Const MainWindow As String = "PWS更新服務員"
    ''' <summary>
    ''' Label1's text as set in Load; the label shows up as a window of that name.
    ''' </summary>
    ReadOnly Notice As String = "PWS更新服務員將協助您更新印刷管理系統。" & vbNewLine & vbNewLine &
                                "僅保固內客戶可獲取免費更新。" & vbNewLine &
                                "保固外客戶請勿更新，以免資料庫版本不同造成問題。"

    'Answers the message box with that title and waits until the program ends
    Shared Sub AnswerAndEnd(ByVal PWS As Process, ByVal Title As String, Optional ByVal MainWindowOpen As Boolean = False)
        ' The box is awaited up to 30 s, while the main window gets a single look, so
        ' MainWindowOpen tells whether the box came from Load, before the form showed, or from the
        ' button afterwards.
        Assert.NotNull(Harness.FindWindow(Title))
        Assert.Equal(MainWindowOpen, Harness.FindWindow(MainWindow, 0) IsNot Nothing)
        Harness.Click("OK")
        Assert.True(PWS.WaitForExit(30000))
    End Sub

    ''' <summary>
    ''' A valid argument shows the form; an argument without a comma is refused with the
    ''' application-titled box, and ,, with the 訊息 box, both before the form appears.
    ''' </summary>
    <Fact>
    Sub StartShowsTheNoticeAndRefusesABadArgument()
        Using H As New Harness
            Dim PWS = H.Start(H.PublicFolder, "範例印刷")
            Assert.NotNull(Harness.FindWindow(Notice))
            Assert.NotNull(Harness.FindWindow(MainWindow, 0))
            PWS.Kill()
            Assert.True(PWS.WaitForExit(30000))
            AnswerAndEnd(H.Start(H.PublicFolder), "PWS")
            AnswerAndEnd(H.Start(",,"), "訊息")
        End Using
    End Sub

    <Fact>
    Sub SecondInstanceSaysSoAndEnds()
        Using H As New Harness
            ' A process named PWS makes PrevInstance see a second copy.
            File.Copy("/bin/sleep", Path.Combine(H.Folder, "PWS"))
            H.Run(Path.Combine(H.Folder, "PWS"), "60")
            AnswerAndEnd(H.Start(H.PublicFolder, "範例印刷"), "PWS")
        End Using
    End Sub

    <Fact>
    Sub CloseButtonEndsTheProgram()
        Using H As New Harness
            Dim PWS = H.Start(H.PublicFolder, "範例印刷")
            ' The window name keeps the & of the mnemonic.
            Harness.Click("關閉(&C)")
            Assert.True(PWS.WaitForExit(30000))
        End Using
    End Sub

    <Fact>
    Sub NoNewVersionAsksNothing()
        ' With the offered version already installed, only the info file is fetched and neither a
        ' prompt nor a message appears.
        Using H As New Harness(Harness.NewPrintWork)
            H.CheckForUpdate(H.PublicFolder)
            Assert.True(Harness.WaitUntil(Function() H.Requested("Pwsinfo.txt")))
            Assert.Null(Harness.FindWindow("PWS", 5))
            Assert.Null(Harness.FindWindow("訊息", 0))
            Assert.False(H.Requested("PrintWork.gz"))
        End Using
    End Sub

    <Fact>
    Sub OutOfWarrantyCompanyIsRefused()
        Using H As New Harness(Harness.OldPrintWork)
            ' The company name is expected to match a line of the site's list; the message comes
            ' from the button, so the form is open.
            AnswerAndEnd(H.CheckForUpdate(H.PublicFolder, "過期印刷廠"), "訊息", True)
            Assert.True(H.Requested("BlackName.tmp"))
            ' The list is checked before the info file is requested.
            Assert.False(H.Requested("Pwsinfo.txt"))
        End Using
    End Sub

    <Fact>
    Sub UpdateIntoThePublicFolder()
        Using H As New Harness(Harness.OldPrintWork)
            Dim PWS = H.CheckForUpdate(H.PublicFolder)
            ' Waits until the public copy equals the new build and the temp folder is empty.
            Harness.Click("Yes")
            Dim Copy = Path.Combine(H.PublicFolder, "PrintWork.exe")
            Assert.True(Harness.WaitUntil(Function() File.Exists(Copy) AndAlso File.ReadAllBytes(Copy).SequenceEqual(File.ReadAllBytes(Harness.NewPrintWork)) AndAlso
                                                     Directory.GetFiles(H.TempFolder).Length = 0))
            'A download done within Timer1's 3 s leaves the window shown
            Threading.Thread.Sleep(4000)
            Harness.Click("關閉(&C)")
            Assert.True(PWS.WaitForExit(30000))
        End Using
    End Sub

    <Fact>
    Sub UpdateInPlaceClosesAndRestartsPrintWork()
        Using H As New Harness(Harness.OldPrintWork)
            ' A process named PrintWork is what the in-place branch finds and kills.
            File.Copy("/bin/sleep", Path.Combine(H.Folder, "PrintWork"))
            Dim Running = H.Run(Path.Combine(H.Folder, "PrintWork"), "60")
            ' The app folder plus a backslash equals the program folder as PWS forms it, selecting
            ' the in-place update.
            Dim PWS = H.CheckForUpdate(H.AppFolder & "\")
            Harness.Click("Yes")
            Assert.NotNull(Harness.FindWindow("訊息"))
            Assert.False(Running.HasExited)
            Harness.Click("OK")
            Assert.True(Running.WaitForExit(30000))
            ' The restarted program shows its file version in its title.
            Assert.NotNull(Harness.FindWindow("PrintWork 1.1.0"))
            Assert.True(PWS.WaitForExit(30000))
            Assert.Equal(File.ReadAllBytes(Harness.NewPrintWork), File.ReadAllBytes(Path.Combine(H.AppFolder, "PrintWork.exe")))
        End Using
    End Sub

    <Fact>
    Sub DeclineLeavesEverythingAsItWas()
        Using H As New Harness(Harness.OldPrintWork)
            H.CheckForUpdate(H.PublicFolder)
            Harness.Click("No")
            Assert.NotNull(Harness.FindWindow("使用者放棄。"))
            Assert.False(H.Requested("PrintWork.gz"))
        End Using
    End Sub

    <Fact>
    Sub ErrorPathsStopTheUpdate()
        Using H As New Harness(Harness.OldPrintWork)
            ' A line without commas fails parsing, so the application-titled message appears with
            ' the form open.
            File.WriteAllText(Path.Combine(H.SiteFolder, "Pwsinfo.txt"), "PrintWork 1.1.0")
            Dim PWS = H.CheckForUpdate(H.PublicFolder)
            AnswerAndEnd(PWS, "PWS", True)
        End Using
        ' No PrintWork.exe: the version message is answered, then no prompt follows and no package
        ' is fetched.
        Using H As New Harness
            H.CheckForUpdate(H.PublicFolder)
            Harness.Click("OK")
            Assert.Null(Harness.FindWindow("PWS", 3))
            Assert.False(H.Requested("PrintWork.gz"))
        End Using
        Using H As New Harness(Harness.OldPrintWork)
            ' A package that is not gzip fails decompression, so nothing reaches the public folder
            ' within 5 s.
            File.WriteAllText(Path.Combine(H.SiteFolder, "PrintWork.gz"), "not gzip")
            H.CheckForUpdate(H.PublicFolder)
            Harness.Click("Yes")
            Assert.True(Harness.WaitUntil(Function() H.Requested("PrintWork.gz")))
            Assert.False(Harness.WaitUntil(Function() Directory.GetFiles(H.PublicFolder).Length > 0, 5))
        End Using
    End Sub

End Class
