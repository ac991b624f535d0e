' Stand-in for the outside library ShareLibriay (not the real one): file download (issue 8).

Namespace ShareLibriay

    Public Class Network
        Public Shared Sub DownloadFile(ByVal url As String, ByVal target As String, ByVal user As String, ByVal password As String, ByVal showProgress As Boolean, ByVal timeout As Integer, ByVal overwrite As Boolean)
            Throw New NotImplementedException("issue 8")
        End Sub
    End Class

End Namespace
