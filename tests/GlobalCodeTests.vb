''' <summary>The global code (008), run through the host's `run` command.</summary>
Public Class GlobalCodeTests
    Inherits HostTest

    ''' <summary>
    ''' The whole prompt the host prints before the answer it was given, so a test appends "Yes" or
    ''' "No" to it. The prompt holds a "|" of its own, the same character that Results uses to join
    ''' lines.
    ''' </summary>
    Private Const Asked = "[消息] 检测到最新的版本为:2030/1/1,是否现在升级?|下载后如安全软件提示(ExtractFiles)解压缩文件,请允许运行,否则升级会失败! -> "

    ''' <summary>What the host printed for these commands, without the echoed commands, one line each.</summary>
    Private Function Results(ByVal ParamArray commands() As String) As String
        ' Splits what the commands printed into lines and drops the blank ones. It also drops the
        ' lines starting with "> ", which are the echoed commands. The rest are joined with "|",
        ' so a whole exchange, message answers included, compares as one string.
        Return String.Join("|", Run(commands).Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) Not l.StartsWith("> ")))
    End Function

    <Fact>
    Public Sub GetPYGivesThePinyinAndTheInitials()
        ' Initials compare by collation, which on Mono is by code point: 中 is before 吖, 国 before 妸 (README).
        Assert.Equal("ZHONG GUOa|中Da", Results("run GetPY 中国a", "run GetPY 中国a True"))
    End Sub

    <Fact>
    Public Sub FractFindsTheNearestFraction()
        ' With no tolerance 0.75 comes out exactly as 3/4. With a tolerance of 0.01, 3.14159 gives
        ' 22/7 (about 3.142857), which is within about 0.0013 of it.
        Assert.Equal("3/4|22/7", Results("run Fract 0.75", "run Fract 3.14159 0.01"))
    End Sub

    <Fact>
    Public Sub IdCardGivesBirthdaySexAndChecksum()
        ' The first number is a valid 18-character number whose check character is X. Changing the
        ' check character to 1, or putting letters in the body, makes it invalid. Sex comes from
        ' the 17th digit, 2, which is even, so 女. For the 15-digit form it comes from the last
        ' digit, 1, which is odd, so 男. That form's two-digit year 49 still yields 1949.
        Assert.Equal("True|False|False|女|1949-12-31|男|1949-12-31", Results("run ValidPIN 11010519491231002X", "run ValidPIN 110105194912310021", "run ValidPIN 1101051949123100AX",
            "run ReadSex 11010519491231002X", "run ReadBirthDay 11010519491231002X", "run ReadSex 110105491231001", "run ReadBirthDay 110105491231001"))
    End Sub

    <Fact>
    Public Sub ChineseDates()
        ' CUDate writes March as 叁月 and 15 as 拾伍. CLDate uses lower-case numerals with ○ for zero.
        ' CCDate pads the month to two places (零叁) and writes 15 as 壹拾伍.
        Assert.Equal("贰零贰肆年叁月拾伍日|二○二四年十二月二十日|贰零贰肆年零叁月壹拾伍日", Results("run CUDate 2024-03-15", "run CLDate 2024-12-20", "run CCDate 2024-03-15"))
    End Sub

    <Fact>
    Public Sub ChineseNumeralsAndMoney()
        ' Position 0 of 1234.5 is the units digit 4, and position 4, one past the highest digit,
        ' gives ￥. Positions -1 and -2 are the tenths (5) and hundredths (0). In 100.05 the
        ' missing 角 becomes 零, and in 10005 the run of zeros collapses to one 零. CUNUM and CLNUM
        ' write 305 digit by digit, in upper and lower case.
        Assert.Equal("4|￥|5|0|零叁|壹拾贰元叁角整|壹佰元零伍分|壹万零伍|壹点零贰|柒|叁零伍|三零五",
            Results("run GetDigit 1234.5 0", "run GetDigit 1234.5 4", "run GetDigit 1234.5 -1", "run GetDigit 1234.5 -2", "run CCNumber 3", "run CUMoney 12.3",
                    "run CUMoney 100.05", "run CUNumber 10005", "run CUNumber 1.02", "run CUDigit 7", "run CUNUM 305", "run CLNUM 305"))
    End Sub

    <Fact>
    Public Sub EnglishNumbersAndMoney()
        ' "And" goes before the tens, and money splits off the cents, so 1234.56 gives 56 cents.
        ' For 1.01 the units are singular: Dollar and Cent.
        Assert.Equal("One Thousand Two Hundred And Thirty Four|One Thousand Two Hundred And Thirty Four Dollars And Fifty Six Cents|One Dollar And One Cent",
            Results("run EUNumber 1234", "run EUMoney 1234.56", "run EUMoney 1.01"))
    End Sub

    <Fact>
    Public Sub StringConversions()
        ' The quotes keep "hello world" as one argument. Wide and narrow turn ASCII into
        ' full-width forms and back.
        Assert.Equal("ａｂ１|ab1|国语|國語|Hello World", Results("run StrToWide ab1", "run StrToNarrow ａｂ１", "run StrToSimplified 國語", "run StrToTraditional 国语", "run StrToTitleCase ""hello world"""))
    End Sub

    <Fact>
    Public Sub Bases()
        ' DecToOct 8 gives 10 and OctToDec 17 gives 15, in base 8 one way and base 10 the other.
        Assert.Equal("1010|FF|10|255|15|10", Results("run DecToBin 10", "run DecToHex 255", "run DecToOct 8", "run HexToDec FF", "run OctToDec 17", "run BinToDec 1010"))
    End Sub

    <Fact>
    Public Sub DateYMDCountsYearsMonthsAndDays()
        ' The later date may come first or second. From 2020-01-31, one year reaches 2021-01-31,
        ' one month reaches 2021-02-28, and one day reaches 2021-03-01. From 2020-05-10, nine
        ' months reach 2021-02-10, then 18 days to the end of February plus 5 days gives 23.
        Assert.Equal("y = 1|m = 1|d = 1|y = 0|m = 9|d = 23", Results("run DateYMD 2021-03-01 2020-01-31", "run DateYMD 2020-05-10 2021-03-05"))
    End Sub

    Private Function Python(ByVal args As String) As Diagnostics.Process
        ' Runs python3 in the project copy, so relative paths such as srv/update1.zip resolve
        ' there. Both output streams are redirected.
        Dim p = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("/usr/bin/python3", args) With {.UseShellExecute = False, .WorkingDirectory = Folder, .RedirectStandardOutput = True, .RedirectStandardError = True})
        ' Reading both streams asynchronously keeps the child from blocking on a full pipe. The
        ' caller either waits for it or kills it.
        p.BeginOutputReadLine()
        p.BeginErrorReadLine()
        Return p
    End Function

    ''' <summary>A python3 server of the project copy on a free port of 127.0.0.1, once it takes connections.</summary>
    Private Function Serve(ByVal args As String, ByRef port As Integer) As Diagnostics.Process
        ' Port 0 lets the system choose a free port. The listener is stopped right after reading
        ' the port, so that python can bind the same port.
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        port = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Dim p = Python(String.Format(args, port))
        ' Tries to connect up to 50 times, 100 ms apart, about five seconds in all. A
        ' SocketException means the server isn't listening yet. If no attempt succeeds, the
        ' process is returned anyway.
        For i = 1 To 50
            Try
                Using c As New Net.Sockets.TcpClient("127.0.0.1", port)
                End Using
                Exit For
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Return p
    End Function

    ''' <summary>Points the update settings at a source whose update.txt gives this date, and reopens the project.</summary>
    Private Sub Source(ByVal updatePath As String, ByVal remote As Boolean, ByVal published As String)
        ' The srv folder must already exist. The date is written twice, separated by "|".
        File.WriteAllText(Path.Combine(Folder, "srv", "update.txt"), published & "|" & published)
        ' Each call appends fresh lines. The leading line feed keeps them off the end of any
        ' existing last line, and a Boolean concatenates as True or False.
        File.AppendAllText(Path.Combine(Folder, "design.txt"), vbLf & "setting UpdatePath " & updatePath & vbLf & "setting RemoteUpdate " & remote & vbLf)
        ' Reopening makes the host read design.txt again with the new settings.
        Host.Close()
        Host.Open(Folder)
    End Sub

    <Fact>
    Public Sub UpdateFromAFolderHttpAndFtpRestartsThroughExtractFiles()
        ' No update source has been set yet, so Update answers False.
        Assert.Equal("False", Results("run Update"))
        Dim srv = Path.Combine(Folder, "srv"), got = Path.Combine(Folder, "got")
        Directory.CreateDirectory(srv)
        Directory.CreateDirectory(got)
        File.WriteAllText(Path.Combine(got, "new.txt"), "v2")
        ' Waits for the zip to exist before its bytes are read. Python's zipfile stores the
        ' top-level file under its base name, new.txt, which is why it later unzips straight into
        ' the project folder.
        Python("-m zipfile -c srv/update1.zip got/new.txt").WaitForExit()
        Dim zip = File.ReadAllBytes(Path.Combine(srv, "update1.zip"))
        Dim fetch = Function(name As String) "run UpdateDownloadFile " & Path.Combine(got, name) & " update1.zip"

        Source(srv, False, "2030-01-01")
        ' The question is answered No, so Update gives False. Downloading from the folder works,
        ' while a file missing from the source gives False.
        Assert.Equal(Asked & "No|False|True|False", Results("answer no", "run Update", fetch("a.zip"), "run UpdateDownloadFile x.zip none.zip"))
        Dim port As Integer
        Dim server = Serve("-m http.server {0} --bind 127.0.0.1", port)
        Try
            Source("http://127.0.0.1:" & port & "/srv", True, "2020-01-01")
            ' The published date 2020-01-01 is older, so Update shows the no-new-version message
            ' and prints True.
            Assert.Equal("[消息] 没有新的版本需要升级! -> OK|True|True", Results("run Update True", fetch("b.zip")))
        Finally
            ' Killing the server in Finally keeps it from outliving a failed assertion.
            server.Kill()
        End Try
        ' The user u and password p given here are the ones the ftp URL below carries.
        server = Serve("-m pyftpdlib -i 127.0.0.1 -p {0} -u u -P p", port)
        Try
            Source("ftp://u:p@127.0.0.1:" & port & "/srv", True, "2030-01-01")
            Assert.Equal("True", Results(fetch("c.zip")))
        Finally
            server.Kill()
        End Try
        For Each name In {"a.zip", "b.zip", "c.zip"}
            ' Every download, over folder, http and ftp alike, must match the zip byte for byte.
            Assert.Equal(zip, File.ReadAllBytes(Path.Combine(got, name)))
        Next

        ' Accepted: the child host is killed; ExtractFiles unzips into the project, deletes the zip and starts Foxtable.exe again, which opens the project it opened last.
        Source(srv, False, "2030-01-01")
        ' The child host reads its commands from this script: it answers Yes and then runs Update.
        File.WriteAllText(Path.Combine(Folder, "script.txt"), "answer yes" & vbLf & "run Update" & vbLf)
        Dim child = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mono", Path.Combine(ApplicationPath, "Foxtable.exe") & " " & Folder & " " & Path.Combine(Folder, "script.txt")) With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        ' Closing stdin stops the child from waiting for input that never comes.
        child.StandardInput.Close()
        Dim out = child.StandardOutput.ReadToEndAsync()
        Assert.True(out.Wait(60000))
        Assert.Contains("-> Yes", out.Result)
        ' A split into three parts means the data-source line was printed twice: once when the
        ' child opened the project and once when the host started again after unzipping.
        Assert.Equal(3, out.Result.Split({"数据源 lawfare: " & Path.Combine(Folder, "lawfare.mdb")}, StringSplitOptions.None).Length)
        Assert.Equal("v2", File.ReadAllText(Path.Combine(Folder, "new.txt")))
        ' Nothing zipped is left in the project folder.
        Assert.Empty(Directory.GetFiles(Folder, "*.zip"))
    End Sub
End Class
