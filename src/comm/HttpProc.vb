Namespace comm
    ''' <summary>
    ''' Fetches one page: set strRefUrl and encoding before calling Proc, which sends strRefUrl as
    ''' the Referer and uses encoding to decode the whole response body into one string.
    ''' </summary>
    Public Class HttpProc
        Public encoding As System.Text.Encoding = System.Text.Encoding.Default
        Public strRefUrl As String = ""
        Dim strUrl As String

        Public Sub New(ByVal Url As String)
            strUrl = Url
        End Sub

        Public Function Proc() As String
            Dim request As System.Net.HttpWebRequest = CType(System.Net.HttpWebRequest.Create(strUrl), System.Net.HttpWebRequest)
            request.Referer = strRefUrl
            Using response As System.Net.WebResponse = request.GetResponse()
                ' Disposing the reader and then the response closes the connection even when
                ' ReadToEnd throws.
                Using reader As New System.IO.StreamReader(response.GetResponseStream(), encoding)
                    Return reader.ReadToEnd()
                End Using
            End Using
        End Function
    End Class
End Namespace
