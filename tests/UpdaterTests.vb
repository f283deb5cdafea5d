' The stand-in update site for the tests: stubs/UpdateServer serving the folder "site" beside
' the tests, reached as the program reaches the real site, through http_proxy.
Public Class Site
    Implements IDisposable
    Dim Server As Process

    Public Sub New()
        ' Set before any request is made, so the program's requests reach the server started below
        ' on port 8181.
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:8181")
        ' The folder argument is the site folder that each test rebuilds; both paths are quoted so
        ' that a space in a path keeps each one a single argument.
        Dim Info As New ProcessStartInfo("mono", """" & IO.Path.Combine(Application.StartupPath, "UpdateServer.exe") & """ """ & IO.Path.Combine(Application.StartupPath, "site") & """ 8181")
        Info.UseShellExecute = False
        Info.RedirectStandardOutput = True ' so a runner that crashes ends the run, not held open by the server
        Info.EnvironmentVariables.Remove("MONO_IOMAP") ' the site serves names as they are
        Server = Process.Start(Info)
        ' Polls up to 100 times, 100 ms apart (about ten seconds), until a TCP connection to the
        ' port succeeds; if it never does, the constructor still returns without error.
        For i As Integer = 1 To 100
            Try
                Using Client As New Net.Sockets.TcpClient("127.0.0.1", 8181)
                End Using
                Exit For
            Catch ex As Exception
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The fixture is shared by the whole class, so one server serves every test and is killed here
    ''' after the last one.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill()
    End Sub
End Class

' Each test starts frmMain beside mp3download 1.0.0.0, against a site whose newest version is 2.0.0.0.
Public Class UpdaterTests
    Implements IClassFixture(Of Site), IDisposable
    ''' <summary>
    ''' Set by Start; it stays Nothing in a test that never calls Start, which Dispose allows for.
    ''' </summary>
    Dim Window As frmMain

    Public Sub New()
        Environment.CurrentDirectory = Application.StartupPath
        For Each Name As String In {"Update", "site"}
            If IO.Directory.Exists(Name) Then IO.Directory.Delete(Name, True)
        Next
        ' File.Delete does not throw when the file is absent, so a first run needs no check.
        IO.File.Delete("mp3download.log")
        IO.File.Delete("IEXPLORE.log")
        IO.Directory.CreateDirectory(IO.Path.Combine("site", "Update"))
        IO.File.Copy(IO.Path.Combine("1.0.0.0", "mp3download.exe"), "mp3download.exe", True)
        IO.File.Copy(IO.Path.Combine("2.0.0.0", "mp3download.exe"), IO.Path.Combine("site", "Update", "mp3download.exe"))
        IO.File.WriteAllText(IO.Path.Combine("site", "Update.txt"), "2.0.0.0：修正了下载错误")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Window IsNot Nothing Then Window.Dispose()
    End Sub

    Sub Start()
        Window = New frmMain
        Window.Show()
        ' Mono's X11 queue mixes up posted messages when it grows while wrapped round: grown here
        ' first, it keeps the download's BeginInvoke calls in order.
        For i As Integer = 1 To 1000
            Window.BeginInvoke(New MethodInvoker(Sub() Return))
        Next
        Application.DoEvents()
    End Sub

    Function Find(ByVal Name As String) As Control
        ' Also searches nested controls; indexing the first match throws if no control has that
        ' name, so the test fails at once.
        Return Window.Controls.Find(Name, True)(0)
    End Function

    Sub Click(ByVal Name As String)
        CType(Find(Name), Button).PerformClick()
    End Sub

    Function Status() As String
        ' The first item of the status strip holds the text that the tests compare with the
        ' completion and failure messages.
        Return CType(Find("StatusStrip1"), StatusStrip).Items(0).Text
    End Function

    Function Log(ByVal Name As String) As String
        ' A missing log reads as empty, so WaitFor keeps polling until the program that writes it
        ' has run.
        If Not IO.File.Exists(Name) Then Return ""
        Return IO.File.ReadAllText(Name)
    End Function

    Function InstalledVersion() As String
        Return FileVersionInfo.GetVersionInfo(IO.Path.Combine(Application.StartupPath, "mp3download.exe")).FileVersion
    End Function

    ''' <summary>
    ''' Pumps messages between checks so the window can run the download's callbacks on this thread;
    ''' after 20 seconds the final Assert reports the timeout as a failure.
    ''' </summary>
    Sub WaitFor(ByVal Done As Func(Of Boolean))
        Dim Deadline As DateTime = Now.AddSeconds(20)
        While Not Done() AndAlso Now < Deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Assert.True(Done())
    End Sub

    Sub Upgrade()
        ' Waits until the same button's text becomes 启动程序, the state in which a second click
        ' starts the program.
        Click("Button1")
        WaitFor(Function() Find("Button1").Text = "启动程序")
    End Sub

    <Fact>
    Sub ExitClosesTheWindow()
        Start()
        Click("Button2")
        Assert.True(Window.IsDisposed)
    End Sub

    <Fact>
    Sub StartShowsBothVersionsAndTheNotes()
        Start()
        Assert.Equal("1.0.0.0", Find("Label_AssemblyVersion").Text)
        Assert.Equal("2.0.0.0", Find("Label_NewVersion").Text)
        Assert.Equal("2.0.0.0：修正了下载错误", Find("TB_UpdateTxt").Text)
    End Sub

    <Fact>
    Sub UpgradeReplacesMp3download()
        Start()
        Upgrade()
        Assert.Equal("更新完成！", Status())
        Assert.Equal(100, CType(Find("ProgressBar1"), ProgressBar).Value)
        Assert.Equal("2.0.0.0", Find("Label_AssemblyVersion").Text)
        Assert.Equal("2.0.0.0", InstalledVersion())
    End Sub

    <Fact>
    Sub UpgradeWhenUpToDateSaysSo()
        IO.File.Copy(IO.Path.Combine("2.0.0.0", "mp3download.exe"), "mp3download.exe", True)
        Start()
        Dim Message As String = ""
        ' A modal box opened by the click would block Click until it closes, so a UI timer finds
        ' the other open form, reads its private msgbox_text by reflection and closes it, letting
        ' Click return with Message filled.
        Dim Timer As New Timer With {.Interval = 100}
        AddHandler Timer.Tick, Sub()
                                   Dim Box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f IsNot Window)
                                   If Box Is Nothing Then Return
                                   Timer.Stop()
                                   Message = Box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Box)
                                   Box.Close()
                               End Sub
        Timer.Start()
        Click("Button1")
        Assert.Contains("您现在已经是最新版本", Message)
    End Sub

    <Fact>
    Sub UpgradeRefusesANameThatLeavesTheFolders()
        ' cp creates a name with a backslash and two dots, which the site lists and serves as one
        ' name; the upgrade must fail without writing x beside the program or changing the
        ' installed version.
        Process.Start("cp", "site/Update.txt 'site/Update/..\x'").WaitForExit() ' under MONO_IOMAP, File would write site/x
        Start()
        Click("Button1")
        WaitFor(Function() Status() = "下载更新失败，请稍后再试！")
        Assert.DoesNotContain("正在下载", Find("Label_Message").Text)
        Assert.False(IO.File.Exists("x"))
        Assert.Equal("1.0.0.0", InstalledVersion())
    End Sub

    <Fact>
    Sub UpgradeFailsWhenAFileHasGoneFromTheSite()
        Start()
        ' Deleted after Start has shown the new version, so a request for that file gets the
        ' site's 404.
        IO.File.Delete(IO.Path.Combine("site", "Update", "mp3download.exe"))
        Click("Button1")
        WaitFor(Function() Status() = "下载更新失败，请稍后再试！")
        Assert.Equal("1.0.0.0", InstalledVersion())
    End Sub

    <Fact>
    Sub StartProgramRunsTheUpdatedMp3download()
        Start()
        Upgrade()
        ' The button now reads 启动程序; clicking it closes the window and starts the installed
        ' mp3download, which appends its version to mp3download.log.
        Click("Button1")
        Assert.True(Window.IsDisposed)
        WaitFor(Function() Log("mp3download.log") = "mp3download 2.0.0.0" & vbLf)
    End Sub

    <Fact>
    Sub HelpLinkOpensTheHelpPage()
        Start()
        Dim Link As LinkLabel = Find("LinkLabel1")
        ' Invokes the protected OnLinkClicked by reflection, as a user's click would, then waits
        ' for the help address to appear in IEXPLORE.log.
        GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Link, {New LinkLabelLinkClickedEventArgs(Link.Links(0))})
        WaitFor(Function() Log("IEXPLORE.log") = "http://www.mp3update.example/mybaidu/help.html" & vbLf)
    End Sub
End Class
