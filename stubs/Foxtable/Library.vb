' Stand-in for the host platform (not the real host): helpers of its class library.
' Pinyin and Chinese script conversion hand on to ICU's uconv (Debian's icu-devtools); FTPClient uses
' System.Net's FTP.
Imports System.Net

Namespace Foxtable

    Public Class chs2py
        ''' <summary>The pinyin of one character in capitals.</summary>
        Public Shared Function convert(ByVal c As Char) As String
            Return Transliterate("Han-Latin; Latin-ASCII; Upper", c)
        End Function

        ''' <summary>Runs text through an ICU transform.</summary>
        Friend Shared Function Transliterate(ByVal transform As String, ByVal value As String) As String
            Dim info As New Diagnostics.ProcessStartInfo("uconv", "-f utf-8 -t utf-8 -x """ & transform & """") With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .StandardOutputEncoding = Text.Encoding.UTF8}
            Using p = Diagnostics.Process.Start(info)
                Dim bytes = Text.Encoding.UTF8.GetBytes(value)
                p.StandardInput.BaseStream.Write(bytes, 0, bytes.Length)
                p.StandardInput.Close()
                Dim result = p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                Return result
            End Using
        End Function
    End Class

    Public Class RandomText
        Private ReadOnly random As New Random

        Public Function NextString(ByVal length As Integer) As String
            Const chars = "abcdefghijklmnopqrstuvwxyz0123456789"
            Return New String(Enumerable.Range(0, length).Select(Function(i) chars(random.Next(chars.Length))).ToArray())
        End Function
    End Class

    Public Class FTPClient
        Public Timeout As Integer
        Public Host, Account, Password As String

        Private Function Request(ByVal path As String, ByVal method As String) As FtpWebRequest
            Dim r = CType(WebRequest.Create("ftp://" & Host & "/" & path), FtpWebRequest)
            r.Credentials = New NetworkCredential(Account, Password)
            r.Timeout = Timeout
            r.Method = method
            Return r
        End Function

        ''' <summary>Logs in: throws when the server refuses.</summary>
        Public Sub Connect()
            Request("", WebRequestMethods.Ftp.PrintWorkingDirectory).GetResponse().Close()
        End Sub

        Public Function FileExists(ByVal path As String) As Boolean
            Try
                Request(path, WebRequestMethods.Ftp.GetDateTimestamp).GetResponse().Close()
                Return True
            Catch ex As WebException
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The overwrite argument is ignored in this stub: File.Create always replaces an existing
        ''' local file, unlike the host, whose flag decides whether that file may be replaced. A
        ''' failed transfer throws here instead of returning False.
        ''' </summary>
        Public Function Download(ByVal remote As String, ByVal local As String, ByVal overwrite As Boolean) As Boolean
            Using response = Request(remote, WebRequestMethods.Ftp.DownloadFile).GetResponse(), s = response.GetResponseStream(), f = File.Create(local)
                s.CopyTo(f)
            End Using
            Return True
        End Function

        Public Sub Close()
        End Sub
    End Class

End Namespace
