''' <summary>Users, groups, rights, registration, password, login, server settings and web links.</summary>
Public Class UserTests
    Inherits HostTest

    ''' <summary>What the host printed for these commands, without the echoed commands, one line each.</summary>
    Private Function Results(ByVal ParamArray commands() As String) As String
        Return String.Join("|", Run(commands).Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) Not l.StartsWith("> ")))
    End Function

    ''' <summary>Runs the commands with the host setting (an environment variable) set, and clears it after.</summary>
    Private Function WithSetting(ByVal name As String, ByVal value As String, ByVal ParamArray commands() As String) As String
        ' The variable is cleared in Finally even when a command fails. Since tests don't run in
        ' parallel, no other test sees it.
        Environment.SetEnvironmentVariable(name, value)
        Try
            Return Results(commands)
        Finally
            Environment.SetEnvironmentVariable(name, Nothing)
        End Try
    End Function

    <Fact>
    Public Sub UsersAreAddedChangedAndDeleted()
        ' The sequence of checks is as follows. Button7 with no user selected is refused, and
        ' saving with an empty name and group is refused. admin already exists, so it is refused
        ' as a duplicate. 张三 is then added, and the form closes.
        Assert.Equal("打开窗口 用户管理|[消息] 请选择用户! -> OK|打开窗口 增加用户|[消息] 请输入用户名和用户分组! -> OK|[消息] 增加用户失败,存在同名用户! -> OK|关闭窗口 增加用户",
            Results("open 用户管理", "click 用户管理 Button7", "open 增加用户", "click 增加用户 Button2", "set 增加用户 UserName admin",
                    "set 增加用户 UserGroup 普通用户", "click 增加用户 Button2", "set 增加用户 UserName 张三", "set 增加用户 PassWord 123", "click 增加用户 Button2"))
        ' Renaming 张三 to the existing admin is refused, while 李四 is accepted. TextBox1 shows the
        ' group of the chosen user.
        Assert.Equal("打开窗口 更改用户|普通用户|[消息] 修改用户失败,存在同名用户! -> OK|关闭窗口 更改用户",
            Results("node 用户管理 TreeView1 普通用户\张三", "click 用户管理 Button7", "get 更改用户 TextBox1", "set 更改用户 UserName admin",
                    "set 更改用户 UserGroup 普通用户", "click 更改用户 Button1", "set 更改用户 UserName 李四", "click 更改用户 Button1"))
        ' The caption keeps the name the form was opened with.
        Assert.Equal("更改用户-张三", Forms("更改用户").Text)
        Assert.Equal("普通用户", Scalar("select [Group] from Users where Name = '李四'"))
        ' Deleting admin is refused, but deleting 李四 works, leaving only admin in the tree and in
        ' Users.
        Assert.Equal("[消息] 管理员账号不允许删除! -> OK|[ ] 管理员|  [ ] admin|[ ] 普通用户",
            Results("node 用户管理 TreeView1 管理员\admin", "click 用户管理 Button4", "node 用户管理 TreeView1 普通用户\李四", "click 用户管理 Button4", "get 用户管理 TreeView1"))
        Assert.Equal(1L, Scalar("select count(*) from Users"))
    End Sub

    <Fact>
    Public Sub DataRightsOfAUserAreTickedAndKept()
        Scalar("insert into Users (Name, [Group]) values ('张三', '普通用户')")
        Assert.Contains("[消息] 请选择用户! -> OK", Run("open 用户管理", "click 用户管理 Button10"))
        Assert.Equal("打开窗口 数据权限|当前用户:  张三|[消息] 保存成功! -> OK",
            Results("node 用户管理 TreeView1 普通用户\张三", "click 用户管理 Button10", "get 数据权限 Label1",
                    "node 数据权限 TreeView1 普通用户 check", "node 数据权限 TreeView1 管理员\admin check", "click 数据权限 Button4"))
        ' Ticking the group node 普通用户 ticks its user 张三. The ticked user names are kept joined by
        ' "|".
        Assert.Equal("admin|张三", Scalar("select dataqx from userdata where UserName = '张三'"))
        ' When the form is reopened, the saved users come back ticked.
        Assert.Equal("关闭窗口 数据权限|打开窗口 数据权限|[ ] 管理员|  [x] admin|[ ] 普通用户|  [x] 张三",
            Results("close 数据权限", "click 用户管理 Button10", "get 数据权限 TreeView1"))
    End Sub

    <Fact>
    Public Sub GroupsGetRightsAndOnlyAnEmptyGroupIsDeleted()
        Scalar("insert into Users (Name, [Group]) values ('张三', '普通用户')")
        Assert.Equal("打开窗口 分组管理|[消息] 分组名不允许为空! -> OK", Results("open 分组管理", "click 分组管理 新增", "click 分组管理 Button1"))
        Run("cell 分组管理_Table1 gname 律师组")
        Assert.Equal("[消息] 分组【律师组】的权限授权成功! -> OK|[消息] 用户分组保存成功! -> OK",
            Results("node 分组管理 TreeView1 案件管理 check", "node 分组管理 TreeView1 系统管理\用户管理 check", "click 分组管理 Button4", "click 分组管理 Button1"))
        ' Ticking the parent 案件管理 stores each of its children as "parent|child". Ticking 系统管理\用户管理
        ' stores only that one pair, and the pairs are joined by commas.
        Assert.Equal("案件管理|案件信息,案件管理|案件统计,案件管理|案例法规,系统管理|用户管理", Scalar("select qx from groups where gname = '律师组'"))
        ' Row 0 is the built-in administrators group, and row 1 holds 张三. Only row 2, the new
        ' empty 律师组, is deleted, and Button1 saves the deletion.
        Assert.Contains("[消息] 管理员组为系统内置分组,不允许删除! -> OK", Run("select 分组管理_Table1 0", "click 分组管理 BtnDeleteGroup"))
        Assert.Contains("[消息] 此分组下存在用户,不允许删除! -> OK", Run("select 分组管理_Table1 1", "click 分组管理 BtnDeleteGroup"))
        Run("select 分组管理_Table1 2", "click 分组管理 BtnDeleteGroup", "click 分组管理 Button1")
        Assert.Equal(0L, Scalar("select count(*) from groups where gname = '律师组'"))
    End Sub

    <Fact>
    Public Sub OnlineRegistrationAndTheServerHalvesGoToTheRegistrationServer()
        Dim register = {"open 在线注册", "set 在线注册 TextBox1 张三", "set 在线注册 TextBox4 13800000000", "set 在线注册 TextBox2 zhangsan.example.com",
                        "set 在线注册 TextBox3 示例律师事务所", "click 在线注册 Button9", "set 在线注册 TextBox2 zhangsan@example.com", "click 在线注册 Button9"}
        ' An address without @ is refused. With a well-formed address and no server set, the
        ' registration server can't be reached.
        Assert.Equal("打开窗口 在线注册|[消息] 邮箱地址格式不正确! -> OK|[消息] 注册服务器无法连通!请检查网络,或稍后再试! -> OK", Results(register))
        ' With the servers setting pointed at the project folder, registration succeeds. It also
        ' carries the lawyer and firm saved first.
        Dim out = WithSetting("FOXTABLE_SERVERS", Folder, "addnew 律师信息", "cell 律师信息 姓名 王五", "click 律师信息 保存", "open 律所信息", "click 律所信息 Button1", "click 在线注册 Button9")
        Assert.EndsWith("[消息] 用户注册成功!请重新运行程序! -> OK|项目已关闭", out)
        ' The row written at registration holds the name, the email, type 3 and this computer's
        ' id.
        Assert.Equal("张三,zhangsan@example.com,3," & ComputerId, Scalar("select username || ',' || email || ',' || type || ',' || cid from reguser where regtime > '2000'", "sqldb1"))
        Assert.Equal("王五,admin", Scalar("select lsname || ',' || reguser from lawyerinfo", "sqldb1"))
        Assert.Equal("示例律师事务所,admin", Scalar("select compname || ',' || reguser from regcomp", "sqldb1"))
        ' The local user row is marked as registered.
        Assert.Equal("张三", Scalar("select 用户名 from 用户 where reg = 1"))
    End Sub

    <Fact>
    Public Sub AWrongRegistrationCodeIsRefusedAndCheckregAnswersZero()
        ' Codes that the password screens make: the machine code and "<date><user name>" enciphered.
        Run("open 修改密码", "set 修改密码 TextBox2 " & ComputerId, "set 修改密码 TextBox3 " & ComputerId, "click 修改密码 Button4", "open 用户管理",
            "open 增加用户", "set 增加用户 UserName 张三", "set 增加用户 UserGroup 普通用户", "set 增加用户 PassWord 2030-01-01admin", "click 增加用户 Button2")
        ' The passwords set above are stored enciphered, so they are read back from the tables as
        ' the codes to try.
        Dim machineCode = CStr(Scalar("select 密码 from 用户")), userCode = CStr(Scalar("select Password from Users where Name = '张三'"))
        ' Both codes are refused: the enciphered machine code, and the enciphered date-and-user
        ' code entered with its date. checkreg then answers 0.
        Assert.Equal("打开窗口 软件注册|" & ComputerId & "|[消息] 注册码不正确,请重新输入! -> OK|[消息] 注册码不正确,请重新输入! -> OK|0",
            Results("open 软件注册", "get 软件注册 TextBox1", "set 软件注册 TextBox2 " & machineCode, "click 软件注册 Button2", "set 软件注册 TextBox2 """"",
                    "set 软件注册 TextBox3 2030-01-01", "set 软件注册 TextBox4 " & userCode, "click 软件注册 Button2", "call checkreg"))
        ' Even with the code and computer id written straight into 用户, checkreg still answers 0.
        Scalar("update 用户 set rtype = '1', rcode = @p0, cid = @p1", "sqldb", machineCode, ComputerId)
        DataTables("用户").Load()
        Assert.Equal("0|打开窗口 关于|http://www.vendor.example/lvshiziliao/2018/0417/78.html", Results("call checkreg", "open 关于", "get 关于 WebBrowser1"))
        Assert.Equal("关于", Forms("关于").Text)
        Assert.Contains("https://partner.fatianshi.cn?source=<partner-id>", Run("open 主界面", "get 主界面 webbrowser1"))
    End Sub

    <Fact>
    Public Sub PasswordIsShownAndChanged()
        ' 找回密码 shows the stored password, admin. A wrong old password is refused and two different
        ' new ones are refused. With the old field emptied by the quoted empty argument and
        ' matching new passwords, the change succeeds.
        Assert.Equal("打开窗口 找回密码|admin|打开窗口 修改密码|[消息] 原密码错误,请重新输入! -> OK|[消息] 两次输入的密码不一样,请重新输入! -> OK|[消息] 修改密码成功! -> OK|关闭窗口 修改密码",
            Results("open 找回密码", "get 找回密码 TextBox1", "open 修改密码", "set 修改密码 TextBox1 错的", "click 修改密码 Button4", "set 修改密码 TextBox1 """"",
                    "set 修改密码 TextBox2 abc", "set 修改密码 TextBox3 abd", "click 修改密码 Button4", "set 修改密码 TextBox3 abc", "click 修改密码 Button4"))
        Assert.Contains("修改密码成功", Run("open 修改密码", "set 修改密码 TextBox1 abc", "set 修改密码 TextBox2 xyz", "set 修改密码 TextBox3 xyz", "click 修改密码 Button4"))
        ' After the second change, the stored password is not the plain text.
        Assert.NotEqual("xyz", Scalar("select 密码 from 用户"))
    End Sub

    <Fact>
    Public Sub LoginShowsTheUserTheFirmAndTheUsbDisk()
        ' The user named in config.txt fills the login name.
        File.WriteAllText(Path.Combine(Folder, "config.txt"), "user" & vbTab & "张三")
        Assert.Equal("打开窗口 登录|张三|版本日期:" & PublishDate & "|示例律师事务所|未检测到U盘!",
            Results("open 登录", "get 登录 UserName", "get 登录 Label4", "get 登录 Label5", "get 登录 TextBox3"))
        ' The USB setting lists entries of the form "drive=device path". The login form shows the
        ' part between the last backslash and "&0", so ABC123 here.
        Const E = "E:=USBSTOR\DISK&VEN_X&PROD_Y\ABC123&0"
        Assert.Equal("E: [列表 E:]|ABC123", WithSetting("FOXTABLE_USB", E, "fire 登录 - Activated", "get 登录 ComboBox1", "get 登录 TextBox3"))
        ' GetUPath finds the drive whose device shows DEF456, which is F:. Choosing F: shows
        ' DEF456. With an empty argument, GetUPath gives E:.
        Assert.Equal("F:|DEF456|E:", WithSetting("FOXTABLE_USB", E & ";F:=USBSTOR\DISK&VEN_Z&PROD_W\DEF456&0",
            "call GetUPath DEF456", "set 登录 ComboBox1 F:", "fire 登录 - Activated", "get 登录 TextBox3", "call GetUPath """""))
        ' Button4 on the login form closes the project.
        Assert.Equal("项目已关闭", Results("click 登录 Button4"))
    End Sub

    <Fact>
    Public Sub ServerSettingsAreKeptInTheProjectFolder()
        Assert.Equal("打开窗口 服务器设置|[消息] 保存成功! -> OK|关闭窗口 服务器设置",
            Results("open 服务器设置", "set 服务器设置 TextBox1 127.0.0.1", "set 服务器设置 TextBox2 8080", "click 服务器设置 Button10"))
        ' Reopening the project shows that the saved server settings are read back from the
        ' project folder.
        Host.Close()
        Host.Open(Folder)
        Assert.Equal("打开窗口 服务器设置|127.0.0.1|8080", Results("open 服务器设置", "get 服务器设置 TextBox1", "get 服务器设置 TextBox2"))
    End Sub

    <Fact>
    Public Sub WebLinksPrintTheirAddresses()
        Assert.Equal("打开 https://www.fatianshi.cn/legaloffice?source=<partner-id>|打开 https://partner.fatianshi.cn?source=<partner-id>|打开 https://zhuanlan.zhihu.com/p/519134613",
            Results("click 主界面 Button1", "click 主界面 在线听课", "click 主界面 网络教程"))
    End Sub
End Class
