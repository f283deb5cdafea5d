Imports softupdate.comm

Public Class frmMain
    Dim ErrStr As String = ""
    Dim LabelMemoText As String = ""
    Dim t As System.Threading.Thread

    ''' <summary>
    ''' Each Set* handler is queued onto the UI thread with BeginInvoke, and the value to show
    ''' travels in the sender argument, so UpdateSoft can update controls from its worker thread.
    ''' </summary>
    Private Sub SetStatusText(ByVal sender As Object, ByVal e As EventArgs)
        StatusStrip1.Items(0).Text = sender.ToString
    End Sub
    Private Sub SetLabel_AssemblyVersionText(ByVal sender As Object, ByVal e As EventArgs)
        Label_AssemblyVersion.Text = sender.ToString
    End Sub
    Private Sub SetMessageText(ByVal sender As Object, ByVal e As EventArgs)
        Label_Message.Text = sender.ToString
    End Sub
    Private Sub SetProgressBarValue(ByVal sender As Object, ByVal e As EventArgs)
        ' The value arrives as text already rounded to a whole percent by DownLoadFile, e.g. "50",
        ' which CInt turns back into an integer.
        ProgressBar1.Value = CInt(sender.ToString)
    End Sub
    ''' <summary>
    ''' After a successful update this caption is what Button1_Click compares against, so the next
    ''' click starts the program instead of updating.
    ''' </summary>
    Private Sub Set_Button1_Enable(ByVal sender As Object, ByVal e As EventArgs)
        Button1.Text = "启动程序"
        Button1.Enabled = True
    End Sub
    Private Sub Set_Button1_Disable(ByVal sender As Object, ByVal e As EventArgs)
        Button1.Enabled = False
    End Sub
    ''' <summary>
    ''' This re-enables the button but leaves its caption unchanged, so the next click runs the
    ''' update again.
    ''' </summary>
    Private Sub Set_Button1_Retry(ByVal sender As Object, ByVal e As EventArgs)
        Button1.Enabled = True
    End Sub
    ''' <summary>
    ''' The base path gets exactly one trailing separator, so a sibling such as "C:\App\Update2" is
    ''' not treated as inside "C:\App\Update". Paths that GetFullPath rejects, e.g. those with
    ''' invalid characters, count as outside.
    ''' </summary>
    Private Function IsPathInFolder(ByVal baseFolder As String, ByVal filePath As String) As Boolean
        Try
            Dim basePath As String = System.IO.Path.GetFullPath(baseFolder).TrimEnd(System.IO.Path.DirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
            Dim fullPath As String = System.IO.Path.GetFullPath(filePath)
            Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' This runs on the update thread and streams the response to Filename in 1024-byte chunks,
    ''' posting progress to the UI after each chunk. It returns False on an exception, when no
    ''' positive Content-Length is reported, or on the slow-speed abort.
    ''' </summary>
    Public Function DownLoadFile(ByVal DownLoadUrl As String, ByVal Filename As String) As Boolean
        Dim request As System.Net.HttpWebRequest = CType(System.Net.HttpWebRequest.Create(DownLoadUrl), System.Net.HttpWebRequest)
        Dim response As System.Net.HttpWebResponse = Nothing
        Dim DownLoad_File_Success As Boolean = True
        ' PreviousTime is never reset, so the speed check below measures the average since the
        ' download began, not recent throughput.
        Dim PreviousTime As DateTime = Now
        Dim TotalDownLoad As Long = 0
        Dim DownLoadSpeed As Long = 0
        Dim DownLoad_File_Size As Long = 0
        ErrStr = ""
        LabelMemoText = "正在下载" & System.IO.Path.GetFileName(Filename)
        Label_Message.BeginInvoke(New EventHandler(AddressOf SetMessageText), LabelMemoText, EventArgs.Empty)
        Dim fso As System.IO.FileStream = Nothing
        Try
            Dim stream As System.IO.Stream
            response = CType(request.GetResponse(), System.Net.HttpWebResponse)
            ' OpenOrCreate does not truncate an existing file, which is why UpdateSoft deletes any
            ' earlier copy before calling this.
            fso = New System.IO.FileStream(Filename, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite, System.IO.FileShare.ReadWrite)
            DownLoad_File_Size = response.ContentLength
            If DownLoad_File_Size > 0 Then
                Dim bArr(1023) As Byte
                stream = response.GetResponseStream()
                While (True)
                    Dim size As Integer
                    size = stream.Read(bArr, 0, bArr.Length)
                    If size > 0 Then
                        TotalDownLoad = TotalDownLoad + size
                        ' Once more than 30 seconds have passed, the average rate is checked on
                        ' every chunk. For example, 20000 bytes after 31 s gives about 645
                        ' bytes/s, which is under 1024, so the loop stops and the download fails.
                        If Now.Subtract(PreviousTime).TotalSeconds > 30 Then
                            DownLoadSpeed = CType(TotalDownLoad / Now.Subtract(PreviousTime).TotalSeconds, Long)
                            If DownLoadSpeed < 1024 Then
                                DownLoad_File_Success = False
                                ErrStr = "下载速度小于1KB "
                                Exit While
                            End If
                        End If
                        fso.Write(bArr, 0, size)
                        ' DownLoadTime is a field that UpdateSoft sets just before each call, so
                        ' the displayed speed depends on that order.
                        Dim seconds As Integer = CInt(DateDiff(DateInterval.Second, DownLoadTime, Now))
                        Dim Speed As Decimal = 0
                        Dim SpeedText As String = ""
                        If seconds > 0 Then
                            ' The speed is shown in KB per second. For example, 204800 bytes after
                            ' 4 s gives 204800/4/1024 = 50.00.
                            Speed = CType(TotalDownLoad / seconds / 1024, Decimal)
                            SpeedText = FormatNumber(Speed, 2) & "K/秒"
                        End If
                        LabelMemoText = TotalDownLoad & "/" & DownLoad_File_Size & "字节(" & FormatNumber(DownLoad_File_Size / 1024 / 1024, 2) & "M)"
                        If SpeedText <> "" Then
                            LabelMemoText = LabelMemoText & " 下载速度：" & SpeedText
                        End If
                        StatusStrip1.BeginInvoke(New EventHandler(AddressOf SetStatusText), LabelMemoText, EventArgs.Empty)
                        ' The percentage is rounded to a whole number, e.g. 512000 of 1024000
                        ' bytes gives "50".
                        ProgressBar1.BeginInvoke(New EventHandler(AddressOf SetProgressBarValue), FormatNumber(TotalDownLoad / DownLoad_File_Size * 100, 0), EventArgs.Empty)
                    Else
                        Exit While
                    End If
                End While
            Else
                ErrStr = "服务器无法访问，请稍后再试！"
                DownLoad_File_Success = False
            End If
        Catch ex As Exception
            ErrStr = ex.ToString
            ErrStr = "服务器无法访问，请稍后再试！"
            DownLoad_File_Success = False
        Finally
            ' Both handles are closed whether the loop finished, aborted or threw an exception.
            If fso IsNot Nothing Then fso.Close()
            If response IsNot Nothing Then response.Close()
        End Try
        If DownLoad_File_Success Then
            LabelMemoText = System.IO.Path.GetFileName(Filename) & "下载完成"
            StatusStrip1.BeginInvoke(New EventHandler(AddressOf SetStatusText), LabelMemoText, EventArgs.Empty)
            Label_Message.BeginInvoke(New EventHandler(AddressOf SetMessageText), LabelMemoText, EventArgs.Empty)
        Else
            LabelMemoText = System.IO.Path.GetFileName(Filename) & "下载失败"
            StatusStrip1.BeginInvoke(New EventHandler(AddressOf SetStatusText), LabelMemoText, EventArgs.Empty)
        End If
        Return DownLoad_File_Success
    End Function
    Dim DownLoadTime As DateTime
    Dim AssemblyVersion As String = ""
    Dim NewVersion As String = ""
    ''' <summary>
    ''' This is started on a separate thread by Button1_Click. It downloads every listed file into
    ''' the Update subfolder and, only if all of them succeed, moves each one over its counterpart
    ''' in the startup folder. The button is disabled for the whole run.
    ''' </summary>
    Public Sub UpdateSoft()
        Dim UpdateFileSavePath As String
        Dim DownLoad_File_Success As Boolean
        Button1.BeginInvoke(New EventHandler(AddressOf Set_Button1_Disable), "", EventArgs.Empty)
        Dim DownLoadFullUrl As String = ""
        UpdateFileSavePath = System.Windows.Forms.Application.StartupPath & "\Update\"
        Dim DownLoadFileName As String = ""
        If Not System.IO.Directory.Exists(UpdateFileSavePath) Then
            My.Computer.FileSystem.CreateDirectory(UpdateFileSavePath)
        End If
        DownLoad_File_Success = False
        ' Entry 0 of UpdateList holds the version number, so the files start at index 1. Each
        ' entry reads "remote name,local name".
        For i As Integer = 1 To UBound(UpdateList)
            Dim AUpDateFile() As String = Split(UpdateList(i), ",")
            DownLoadFullUrl = "http://www.mp3update.example/mybaidu/Update/" + AUpDateFile(0)
            DownLoadFileName = UpdateFileSavePath & AUpDateFile(1)
            ' Both the download target and the final destination must stay inside their folders. A
            ' local name such as "..\x.dll" stops the whole update before anything is downloaded.
            If Not IsPathInFolder(UpdateFileSavePath, DownLoadFileName) OrElse _
                Not IsPathInFolder(System.Windows.Forms.Application.StartupPath, System.Windows.Forms.Application.StartupPath & "\" & AUpDateFile(1)) Then
                DownLoad_File_Success = False
                LabelMemoText = "下载更新失败，请稍后再试！"
                StatusStrip1.BeginInvoke(New EventHandler(AddressOf SetStatusText), LabelMemoText, EventArgs.Empty)
                ' The first failure stops the loop and leaves DownLoad_File_Success False, so no
                ' file is replaced unless every download succeeded.
                Exit For
            End If
            If System.IO.File.Exists(DownLoadFileName) Then
                System.IO.File.Delete(DownLoadFileName)
            End If
            DownLoadTime = Now
            DownLoad_File_Success = DownLoadFile(DownLoadFullUrl, DownLoadFileName)

            If Not DownLoad_File_Success Then
                LabelMemoText = "下载更新失败，请稍后再试！"
                StatusStrip1.BeginInvoke(New EventHandler(AddressOf SetStatusText), LabelMemoText, EventArgs.Empty)
                Exit For
            End If
        Next
        If DownLoad_File_Success Then

            LabelMemoText = "正在更新文件..."
            StatusStrip1.BeginInvoke(New EventHandler(AddressOf SetStatusText), LabelMemoText, EventArgs.Empty)
            ' This is the second pass, reached only after all downloads succeeded, and it replaces
            ' the installed files in list order.
            For i As Integer = 1 To UBound(UpdateList)
                Dim AUpDateFile() As String = Split(UpdateList(i), ",")
                Dim FilePath As String = System.Windows.Forms.Application.StartupPath & "\" & AUpDateFile(1)
                Dim FilePath_newUp As String = System.Windows.Forms.Application.StartupPath & "\Update\" & AUpDateFile(1)
                Try
                    If System.IO.File.Exists(FilePath) Then
                        System.IO.File.Delete(FilePath)
                    End If
                Catch ex As Exception
                    If System.IO.File.Exists(FilePath_newUp) Then
                        Dim ii As Integer = 1
                        ' Dots in the name become underscores and the first unused ".oldN" suffix
                        ' is appended. For example, app.dll becomes app_dll.old1, or app_dll.old2
                        ' if app_dll.old1 already exists.
                        Dim OldPath As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(FilePath), Replace(System.IO.Path.GetFileName(FilePath), ".", "_"))
                        While (True)
                            If System.IO.File.Exists(OldPath & ".old" & ii) Then
                                ii = ii + 1
                            Else
                                System.IO.File.Move(FilePath, OldPath & ".old" & ii)
                                Exit While
                            End If
                        End While
                    End If
                End Try
                Try
                    ' If the move fails, it is silently skipped, and the loop goes on with the
                    ' next file.
                    If System.IO.File.Exists(FilePath_newUp) Then System.IO.File.Move( _
                        FilePath_newUp, FilePath)
                Catch ex As Exception
                End Try
            Next
            LabelMemoText = "更新完成！"
            StatusStrip1.BeginInvoke(New EventHandler(AddressOf SetStatusText), LabelMemoText, EventArgs.Empty)
            ' The version label is re-read from the executable on disk, so it shows the version
            ' actually installed.
            AssemblyVersion = System.Diagnostics.FileVersionInfo.GetVersionInfo(Application.StartupPath & "\mp3download.exe").FileVersion
            Label_AssemblyVersion.BeginInvoke(New EventHandler(AddressOf SetLabel_AssemblyVersionText), AssemblyVersion, EventArgs.Empty)
            Button1.BeginInvoke(New EventHandler(AddressOf Set_Button1_Enable), "", EventArgs.Empty)
        Else
            Button1.BeginInvoke(New EventHandler(AddressOf Set_Button1_Retry), "", EventArgs.Empty)
        End If

    End Sub

    ''' <summary>
    ''' UpdateList is filled by frmMain_Load. It stays Nothing if the server returned nothing or the
    ''' request failed.
    ''' </summary>
    Dim UpdateList() As String
    Private Sub frmMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' The installed executable's file version is sent to the server as the query value, and
        ' Button1_Click later compares it with NewVersion.
        AssemblyVersion = System.Diagnostics.FileVersionInfo.GetVersionInfo(Application.StartupPath & "\mp3download.exe").FileVersion
        Label_AssemblyVersion.Text = AssemblyVersion
        Dim hp As HttpProc
        Dim RequestUrl As String = ""

        Dim strHtml As String = ""
        Try
            RequestUrl = "http://www.mp3update.example/mybaidu/Update_txt.asp?SoftVerson=" & AssemblyVersion
            hp = New HttpProc(RequestUrl)
            ' The release-notes text is decoded with the system default code page, while the
            ' update list below is decoded as UTF-8.
            hp.encoding = System.Text.Encoding.Default
            hp.strRefUrl = RequestUrl
            strHtml = hp.Proc
            TB_UpdateTxt.Text = strHtml
        Catch ex As Exception
        End Try

        ' Any failure here leaves NewVersion empty, so Button1_Click reports the server as
        ' unreachable instead of starting an update.
        Try
            RequestUrl = "http://www.mp3update.example/mybaidu/Update.asp?SoftVerson=" & AssemblyVersion
            hp = New HttpProc(RequestUrl)
            hp.encoding = System.Text.Encoding.UTF8
            hp.strRefUrl = RequestUrl
            strHtml = hp.Proc
            If strHtml <> "" Then
                ' Trailing CR/LF are trimmed first, so splitting on CRLF yields no empty final
                ' entry, and the first line becomes the new version.
                UpdateList = Split(strHtml.TrimEnd(ControlChars.Cr, ControlChars.Lf), vbCrLf)
                NewVersion = UpdateList(0)
                Label_NewVersion.Text = NewVersion
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Close()
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        ' The caption doubles as state. It becomes the launch text only after a completed update
        ' (see Set_Button1_Enable).
        If Button1.Text <> "启动程序" Then

            ' The versions are compared as plain strings, so any difference from the server's
            ' value, newer or not, starts an update.
            If AssemblyVersion <> NewVersion And NewVersion <> "" Then


                ' The update runs off the UI thread so the form keeps repainting. All control
                ' changes go back through BeginInvoke.
                t = New System.Threading.Thread(AddressOf UpdateSoft)
                t.Start()

            ElseIf NewVersion = "" Then
                MsgBox("服务器无法访问，请稍后再试！")
            Else
                MsgBox("您现在已经是最新版本，无需更新！")
            End If
        Else
            ' The program is started by file name alone, so it is resolved against the current
            ' working directory, after which this window closes.
            Process.Start("mp3download.exe", "")
            Close()

        End If
    End Sub
    Private Sub LinkLabel1_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' The help page is opened explicitly in Internet Explorer rather than through the default
        ' browser.
        Process.Start("IEXPLORE.EXE", "http://www.mp3update.example/mybaidu/help.html")
    End Sub

End Class
