' Stand-in for the MP3 downloader that softupdate updates and starts: it only
' appends "mp3download <its FileVersion>" to mp3download.log in the current folder.
' Its FileVersion is set at build time: dotnet build -p:FileVersion=2.0.0.0
Module Program
    Sub Main()
        Dim FileVersion As String = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion
        System.IO.File.AppendAllText("mp3download.log", "mp3download " & FileVersion & vbLf)
    End Sub
End Module
