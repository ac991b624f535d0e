' Stand-in for the unzip program ExtractFiles (not the real one) that 008's Update starts as
' ExtractFiles <zip> <targetFolder> <programToRestart> <waitMs>, '+' standing for spaces: it waits,
' unzips the archive into the target folder, deletes it and starts the program again.

Module ExtractFiles
    Sub Main(ByVal args() As String)
        Dim a = Array.ConvertAll(args, Function(s) s.Replace("+", " "))
        Threading.Thread.Sleep(CInt(a(3)))
        Using zip = ZipFile.OpenRead(a(0))
            For Each entry In zip.Entries
                Dim target = Path.Combine(a(1), entry.FullName)
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                If entry.Name > "" Then entry.ExtractToFile(target, True)
            Next
        End Using
        File.Delete(a(0))
        Diagnostics.Process.Start(a(2))
    End Sub
End Module
