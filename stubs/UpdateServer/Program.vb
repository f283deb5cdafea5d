' Stand-in for the update site http://www.mp3update.example/mybaidu/, which can't be reached here.
' Usage: mono UpdateServer.exe FOLDER PORT; softupdate reaches it through http_proxy=http://127.0.0.1:PORT.
' FOLDER/Update.txt is the release notes; FOLDER/Update holds the files of the newest version,
' whose number is the FileVersion of FOLDER/Update/mp3download.exe. Update.asp ends each line with CRLF.
Module Program
    Sub Main(ByVal args() As String)
        Dim Folder As String = System.IO.Path.GetFullPath(args(0))
        Dim UpdateFolder As String = System.IO.Path.Combine(Folder, "Update")
        Dim listener As New System.Net.HttpListener
        listener.Prefixes.Add("http://*:" & args(1) & "/")
        listener.Start()
        While True
            Dim context As System.Net.HttpListenerContext = listener.GetContext()
            Dim Path As String = context.Request.Url.AbsolutePath
            Dim Name As String = Uri.UnescapeDataString(Mid(Path, Len("/mybaidu/Update/") + 1))
            Dim UpdateFiles As New List(Of String)
            For Each FileName As String In System.IO.Directory.GetFiles(UpdateFolder)
                UpdateFiles.Add(System.IO.Path.GetFileName(FileName))
            Next
            Dim Body() As Byte = Nothing
            If Path = "/mybaidu/Update_txt.asp" Then
                Body = System.IO.File.ReadAllBytes(System.IO.Path.Combine(Folder, "Update.txt"))
            ElseIf Path = "/mybaidu/Update.asp" Then
                Dim Lines As New List(Of String)
                Lines.Add(System.Diagnostics.FileVersionInfo.GetVersionInfo(System.IO.Path.Combine(UpdateFolder, "mp3download.exe")).FileVersion)
                For Each UpdateFile As String In UpdateFiles
                    Lines.Add(UpdateFile & "," & UpdateFile)
                Next
                Body = System.Text.Encoding.UTF8.GetBytes(String.Join(vbCrLf, Lines) & vbCrLf)
            ElseIf Path.StartsWith("/mybaidu/Update/") AndAlso UpdateFiles.Contains(Name) Then
                Body = System.IO.File.ReadAllBytes(System.IO.Path.Combine(UpdateFolder, Name))
            Else
                context.Response.StatusCode = 404
            End If
            If Body IsNot Nothing Then
                context.Response.ContentLength64 = Body.Length
                context.Response.OutputStream.Write(Body, 0, Body.Length)
            End If
            context.Response.Close()
        End While
    End Sub
End Module
