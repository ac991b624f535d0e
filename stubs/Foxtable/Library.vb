' Stand-in for the host platform (not the real host): helpers of its class library (issue 8).

Namespace Foxtable

    Public Class chs2py
        Public Shared Function convert(ByVal c As Char) As String
            Throw New NotImplementedException("issue 8")
        End Function
    End Class

    Public Class RandomText
        Public Function NextString(ByVal length As Integer) As String
            Throw New NotImplementedException("issue 8")
        End Function
    End Class

    Public Class FTPClient
        Public Timeout As Integer
        Public Host, Account, Password As String

        Public Sub Connect()
            Throw New NotImplementedException("issue 8")
        End Sub

        Public Function FileExists(ByVal path As String) As Boolean
            Throw New NotImplementedException("issue 8")
        End Function

        Public Function Download(ByVal remote As String, ByVal local As String, ByVal overwrite As Boolean) As Boolean
            Throw New NotImplementedException("issue 8")
        End Function

        Public Sub Close()
        End Sub
    End Class

End Namespace
