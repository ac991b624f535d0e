' Stand-in for the outside library ShareLibriay (not the real one): file download with
' WebClient; the '\' that 008 puts into an address is turned into '/' for Mono.

Namespace ShareLibriay

    Public Class Network
        Public Shared Sub DownloadFile(ByVal url As String, ByVal target As String, ByVal user As String, ByVal password As String, ByVal showProgress As Boolean, ByVal timeout As Integer, ByVal overwrite As Boolean)
            Using client As New TimedWebClient With {.Timeout = timeout}
                client.DownloadFile(url.Replace("\", "/"), target)
            End Using
        End Sub

        Private Class TimedWebClient
            Inherits Net.WebClient
            Public Timeout As Integer

            Protected Overrides Function GetWebRequest(ByVal address As Uri) As Net.WebRequest
                Dim r = MyBase.GetWebRequest(address)
                r.Timeout = Timeout
                Return r
            End Function
        End Class
    End Class

End Namespace
