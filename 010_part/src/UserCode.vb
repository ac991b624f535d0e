Option Compare Text

Imports Foxtable

Public Module UserCode

    ''' <summary>
    ''' Module-level state shared across calls. Only 登录_Form_OnActive reads and sets it, so once it
    ''' turns True it stays True for as long as the module lives.
    ''' </summary>
    Private logined As Boolean = False '是否已登录

    Public Sub 设置_服务器_Click(ByVal e As Foxtable.ControlEventArgs)
        Forms("服务器设置").Open()

    End Sub

    Public Sub 注册_关闭_Click(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    Public Sub Button2_Click_1(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Discards pending edits on the current 工作流程模板 row before closing, so closing the form acts as
    ''' a cancel. It assumes a current row exists.
    ''' </summary>
    Public Sub 工作流程模板_关闭_Click(ByVal e As Foxtable.ControlEventArgs)
        Tables("工作流程模板").Current.Reject()
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Used as a form-load handler. It sets DateTimePicker1 to the first day of the current year
    ''' and DateTimePicker2 to today. It then loads only the 收支记录 rows inside that range, newest
    ''' first. The dates are read back from the pickers rather than computed again, so the load
    ''' filter always matches what the pickers show.
    ''' </summary>
    Public Sub UserInit(ByVal e As Foxtable.FormEventArgs)
        '加载初始化
        e.Form.Controls("DateTimePicker1").value = New Date(Date.Today.Year, 1, 1)
        e.Form.Controls("DateTimePicker2").value = Date.Today
        Dim StartDate As Date, EndDate As Date
        StartDate = e.Form.Controls("DateTimePicker1").value
        EndDate = e.Form.Controls("DateTimePicker2").value
        ' Date values sit between # signs in the filter text, and both ends are inclusive. A row
        ' dated exactly today or exactly on the first day of the year is therefore loaded.
        DataTables("收支记录").LoadFilter = "发生日期>=#" & StartDate & "# and 发生日期<=#" & EndDate & "#"
        DataTables("收支记录").Load()
        ' Sort is applied after Load so that the freshly loaded rows appear in descending 发生日期
        ' order.
        Tables("收支记录").Sort = "发生日期 DESC"
    End Sub

    ''' <summary>
    ''' Works as a cancel button: pending edits on the current 合同模板 row are rolled back before the
    ''' form closes.
    ''' </summary>
    Public Sub 合同模板_关闭_Click(ByVal e As Foxtable.ControlEventArgs)
        Tables("合同模板").Current.Reject()
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Rolls back the current row of the 保全信息 child table under 案件信息, then closes the form.
    ''' </summary>
    Public Sub Button4_Click_11(ByVal e As Foxtable.ControlEventArgs)
        Tables("案件信息.保全信息").Current.Reject()
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Asks Yes/No first. Only on Yes, and only when a row is current, does it delete the current
    ''' 收支记录 row. It saves the table straight away, so the deletion reaches the database without a
    ''' separate save step.
    ''' </summary>
    Public Sub Button4_Click_2(ByVal e As Foxtable.ControlEventArgs)
        Dim tb As Table
        Dim result As System.Windows.Forms.DialogResult

        result = System.Windows.Forms.MessageBox.Show("确定要删除当前数据?" _
                , "提示", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
        If result = System.Windows.Forms.DialogResult.Yes Then
            tb = Tables("收支记录")
            If Not tb.Current Is Nothing Then
                tb.Current.Delete()
                Tables("收支记录").Save()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a four-row summary of case counts and fees for the year in NumericComboBox1, then
    ''' draws two pie charts from it: Chart2 by count and Chart3 by fee in units of 10,000. Cases
    ''' come from the GetOuterDataTable function on the sqldb connection. When that returns Nothing,
    ''' no summary rows are added and both charts are left without series.
    ''' </summary>
    Public Sub 统计_统计_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim DT As DataTable
        Dim ChartX As WinForm.Chart
        Dim row As DataRow

        '创建业务统计表
        Dim mybuilder As New DataTableBuilder("业务统计")
        ' The type column is a string of length 16, wide enough for the four fixed type labels
        ' written below.
        mybuilder.AddDef("类型", GetType(String), 16)
        mybuilder.AddDef("数量", GetType(Integer))
        mybuilder.AddDef("律师费", GetType(Double))
        mybuilder.Build(False)
        Dim mydt = DataTables("业务统计")

        Dim series As WinForm.ChartSeries

        ' The year is concatenated as a plain integer into the SQL text, which compares it with
        ' Year(受理日期).
        Dim year As Integer = e.Form.Controls("NumericComboBox1").value '统计年份
        Dim SQL As String = "select * from 案件信息 where Year(受理日期)=" & year
        DT = Functions.Execute("GetOuterDataTable", "sqldb", SQL)

        If Not DT Is Nothing Then
            row = mydt.AddNew
            row("类型") = "民事"
            ' Each row counts the cases whose 案件类型 equals that label exactly. Cases of any other
            ' type are not counted in any row, so SumCount can be lower than the number of fetched
            ' cases.
            row("数量") = DT.Compute("count(案件类型)", "案件类型='民事'")
            ' The fee is the 代理费 sum for the type, divided by 10000 and rounded to two decimals.
            ' For example, 123456 becomes 12.3456 and then 12.35. Taking Val of the text form
            ' turns an empty sum into 0.
            row("律师费") = Round2(Val(DT.Compute("sum(代理费)", "案件类型='民事'").ToString) / 10000, 2)

            row = mydt.AddNew
            row("类型") = "刑事"
            row("数量") = DT.Compute("count(案件类型)", "案件类型='刑事'")
            row("律师费") = Round2(Val(DT.Compute("sum(代理费)", "案件类型='刑事'").ToString) / 10000, 2)

            row = mydt.AddNew
            row("类型") = "行政诉讼"
            row("数量") = DT.Compute("count(案件类型)", "案件类型='行政诉讼'")
            row("律师费") = Round2(Val(DT.Compute("sum(代理费)", "案件类型='行政诉讼'").ToString) / 10000, 2)

            row = mydt.AddNew
            row("类型") = "非诉"
            row("数量") = DT.Compute("count(案件类型)", "案件类型='非诉'")
            row("律师费") = Round2(Val(DT.Compute("sum(代理费)", "案件类型='非诉'").ToString) / 10000, 2)
        End If
        '案件总数
        Dim SumCount As Integer
        Dim SumFee As Double
        With Tables("业务统计")
            ' SumCount and SumFee are the totals over the summary rows. They are the denominators
            ' of the percentage labels in both pie charts.
            SumCount = CInt(.Compute("Sum(数量)"))
            SumFee = .Compute("Sum(律师费)")
            ChartX = e.Form.Controls("Chart2")
            ' Clearing the series first keeps repeated clicks from stacking a second set of slices
            ' on top of the previous ones.
            ChartX.SeriesList.Clear()
            ChartX.VisualEffect = True
            ChartX.ChartType = ChartTypeEnum.Pie

            For Each item As Row In .Rows
                series = ChartX.SeriesList.Add
                ' Each series holds one point, so each case type becomes one pie slice.
                series.Length = 1
                ' The legend text shows the label with its count in brackets, for example "民事(6)".
                series.Text = item("类型") & "(" & item("数量") & ")"
                series.Y(0) = item("数量")
                ' The slice label is the share of all counted cases, rounded to two decimals. For
                ' example, 6 of 20 cases gives 6*100/20 = 30, shown as "30%".
                series.DataLabelText = Math.Round(item("数量") * 100 / SumCount, 2) & "%"
            Next
            ChartX.LegendVisible = True
            ChartX.LegendCompass = CompassEnum.East
        End With

        ' The second pie reuses the same summary rows but sizes slices by fee. Its legend shows
        ' the fee in units of 10,000, as in "(12.35)万", and its labels show the share of SumFee.
        ChartX = e.Form.Controls("Chart3")
        ChartX.VisualEffect = True
        ChartX.ChartType = ChartTypeEnum.Pie
        ChartX.SeriesList.Clear()
        For Each item As Row In Tables("业务统计").Rows
            series = ChartX.SeriesList.Add
            series.Length = 1
            series.Text = item("类型") & "(" & item("律师费") & ")万"
            series.Y(0) = item("律师费")
            series.DataLabelText = Math.Round(item("律师费") * 100 / SumFee, 2) & "%"
        Next
        ChartX.LegendVisible = True
        ChartX.LegendCompass = CompassEnum.East
    End Sub

    Public Sub Form1_OnLoad(ByVal e As Foxtable.FormEventArgs)
        Functions.Execute("updatetable")
    End Sub

    ''' <summary>
    ''' Requires TextBox1 to be non-empty. It saves the current 律所 row locally, then inserts the
    ''' name together with the user name of the first 用户 row into regcomp through the sqldb1
    ''' connection. If the connection test fails, the form closes after the local save and no remote
    ''' insert is made.
    ''' </summary>
    Public Sub Button1_Click_3(ByVal e As Foxtable.ControlEventArgs)
        '律所保存按钮代码
        If e.Form.Controls("TextBox1").text = "" Then
            MessageBox.Show("企业名称必须输入!")
            Exit Sub
        End If
        Tables("律所").Current.Save()
        MessageBox.Show("保存成功!")


        Dim _sqlconstr As String

        _sqlconstr = "Provider=SQLOLEDB.1;Password=<password>;Persist Security Info=True;User ID=sa;Initial Catalog=lawyer;Data Source=203.0.113.10"
        ' TryConnect tests the connection string before it is registered, so an unreachable server
        ' stops the handler before any remote command is built.
        If Connections.TryConnect(_sqlconstr, "") = False Then
            e.Form.Close()
            Exit Sub
        End If
        ' sqldb1 is registered only once. If another handler, such as Button9_Click_1 with its own
        ' connection string, already added that name, the earlier registration is the one this
        ' command uses.
        If Connections.Contains("sqldb1") = False Then
            Connections.Add("sqldb1", _sqlconstr)
        End If

        Dim mvSQLCmd As New SQLCommand
        mvSQLCmd.ConnectionName = "sqldb1"

        ' Values are concatenated into the SQL text. Replace doubles each single quote so a value
        ' such as ab'c stays inside its string literal. Appending "" first turns a null cell into
        ' an empty string.
        mvSQLCmd.CommandText = "insert into regcomp(compname,reguser) values('" & Replace(e.Form.Controls("TextBox1").text & "", "'", "''") & "','" & Replace(Tables("用户").Rows(0)("用户名") & "", "'", "''") & "')"
        mvSQLCmd.ExecuteNonQuery()
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Rolls back pending edits on the current 律师信息 row. It does nothing when no row is current.
    ''' </summary>
    Public Sub Button4_Click_3(ByVal e As Foxtable.ControlEventArgs)
        Dim Table As Table
        Table = Tables("律师信息")
        If Not Table.Current Is Nothing Then
            Table.Current.Reject()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the current 公司层级 row without asking for confirmation and saves the whole table at
    ''' once.
    ''' </summary>
    Public Sub Button1_Click_4(ByVal e As Foxtable.ControlEventArgs)
        Dim Table As Table
        Table = Tables("公司层级")
        If Not Table.Current Is Nothing Then
            Table.Current.Delete()
            DataTables("公司层级").Save()
        End If
    End Sub

    ''' <summary>
    ''' Reloads 法律培训 with only the rows whose 培训名称 contains the TextBox1 text. mywherestr starts as
    ''' Nothing, so the built clause begins with a space. A blank box leaves LoadFilter set to
    ''' Nothing before Load.
    ''' </summary>
    Public Sub Button1_Click_5(ByVal e As Foxtable.ControlEventArgs)


        Dim mywhere1 As String = e.Form.Controls("TextBox1").text
        Dim mywherestr As String

        If mywhere1 <> "" Then
            mywherestr = mywherestr & " " & "培训名称" & " Like '%" & Replace(mywhere1, "'", "''") & "%'"
        End If
        DataTables("法律培训").LoadFilter = mywherestr
        DataTables("法律培训").Load()
    End Sub

    Public Sub 法律培训_新增_Click(ByVal e As Foxtable.ControlEventArgs)
        Forms("律师助手").Open()
    End Sub

    ''' <summary>
    ''' Adds a row only when no row is current or the current row is itself an unsaved new one
    ''' (RowState Added). While a saved row is current, clicking does nothing.
    ''' </summary>
    Public Sub 律师信息_新增_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim Table As Table
        Table = Tables("律师信息")
        If Table.Current Is Nothing OrElse Table.Current.DataRow.RowState = DataRowState.Added Then
            Tables("律师信息").AddNew()
        End If
    End Sub

    ''' <summary>
    ''' When the current row is an unsaved new row, it jumps to the last row of the table view.
    ''' </summary>
    Public Sub 律师信息_定位未保存的记录_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim Table As Table
        Table = Tables("律师信息")
        If Not Table.Current Is Nothing AndAlso Table.Current.DataRow.RowState = DataRowState.Added Then
            Table.Position = Table.Rows.Count - 1
        End If
    End Sub

    ''' <summary>
    ''' Requires 姓名 on the current 律师信息 row. It saves that row locally first, then copies name,
    ''' mail, phone, firm and the first 用户 row's user name into lawyerinfo through sqldb1. When the
    ''' connection test fails, it returns quietly with the local save already done. With no current
    ''' row, nothing happens.
    ''' </summary>
    Public Sub 律师信息_保存_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim Table As Table
        Table = Tables("律师信息")
        If Not Table.Current Is Nothing Then
            If Table.Current("姓名") = "" Then
                MessageBox.Show("请输入姓名!")
                Exit Sub
            End If
            Table.Current.Save()
            MessageBox.Show("保存成功!")

            Dim _sqlconstr As String

            _sqlconstr = "Provider=SQLOLEDB.1;Password=<password>;Persist Security Info=True;User ID=sa;Initial Catalog=lawyer;Data Source=203.0.113.10"
            If Connections.TryConnect(_sqlconstr, "") = False Then

                Exit Sub
            End If
            If Connections.Contains("sqldb1") = False Then
                Connections.Add("sqldb1", _sqlconstr)
            End If

            Dim mvSQLCmd As New SQLCommand
            mvSQLCmd.ConnectionName = "sqldb1"

            ' Column mapping: 姓名→lsname, 邮箱→lsmail, 电话1→lsdh, 所属律所→lsdw, user name→reguser. Each
            ' value has its quotes doubled and nulls turned into empty strings, as in
            ' Button1_Click_3.
            mvSQLCmd.CommandText = "insert into lawyerinfo(lsname,lsmail,lsdh,lsdw,reguser) values('" & Replace(Table.Current("姓名") & "", "'", "''") & "','" & Replace(Table.Current("邮箱") & "", "'", "''") & "','" & Replace(Table.Current("电话1") & "", "'", "''") & "','" & Replace(Table.Current("所属律所") & "", "'", "''") & "','" & Replace(Tables("用户").Rows(0)("用户名") & "", "'", "''") & "')"
            mvSQLCmd.ExecuteNonQuery()
        End If
    End Sub

    Public Sub Button4_Click_4(ByVal e As Foxtable.ControlEventArgs)
        Syscmd.Column.MoveLeft()
    End Sub

    ''' <summary>
    ''' Same load pattern as UserInit, applied to 发票记录 and its 发票日期 column. The range runs from the
    ''' first day of this year to today, newest first.
    ''' </summary>
    Public Sub Form1_OnLoad_1(ByVal e As Foxtable.FormEventArgs)
        '加载初始化
        e.Form.Controls("DateTimePicker1").value = New Date(Date.Today.Year, 1, 1)
        e.Form.Controls("DateTimePicker2").value = Date.Today
        Dim StartDate As Date, EndDate As Date
        StartDate = e.Form.Controls("DateTimePicker1").value
        EndDate = e.Form.Controls("DateTimePicker2").value
        DataTables("发票记录").LoadFilter = "发票日期>=#" & StartDate & "# and 发票日期<=#" & EndDate & "#"
        DataTables("发票记录").Load()
        Tables("发票记录").Sort = "发票日期 DESC"
    End Sub

    Public Sub Button5_Click_2(ByVal e As Foxtable.ControlEventArgs)
        Forms("软件注册").Open()
    End Sub

    ''' <summary>
    ''' Checks 作品名称, 作者 and 著作权人 of the current 版权信息 row in that order. It stops at the first blank
    ''' one with a message naming it. Only when all three are filled does it save the row and close
    ''' the form.
    ''' </summary>
    Public Sub Button6_Click_2(ByVal e As Foxtable.ControlEventArgs)
        Dim 作品名称 As String
        Dim 作者 As String
        Dim 著作权人 As String

        作品名称 = Tables("版权信息").Current("作品名称")
        作者 = Tables("版权信息").Current("作者")
        著作权人 = Tables("版权信息").Current("著作权人")

        If 作品名称 = "" Then
            MessageBox.Show("请输入【作品名称】")
            Exit Sub
        End If

        If 作者 = "" Then
            MessageBox.Show("请输入【作者】")
            Exit Sub
        End If

        If 著作权人 = "" Then
            MessageBox.Show("请输入【著作权人】")
            Exit Sub
        End If

        Tables("版权信息").Current.Save()
        MessageBox.Show("保存成功!")
        e.Form.Close()

    End Sub

    Public Sub 案件进展_新增_Click(ByVal e As Foxtable.ControlEventArgs)
        Tables("案件信息.案件进展").AddNew()

    End Sub

    ''' <summary>
    ''' Scans every row of 公司机构, unchanged ones included, and refuses to save if any 公司名称 is blank.
    ''' Otherwise the whole table is saved in one call.
    ''' </summary>
    Public Sub 公司机构_保存_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim row As DataRow
        For Each row In DataTables("公司机构").DataRows
            If row("公司名称") = "" Then
                MessageBox.Show("名称不允许为空!")
                Exit Sub
            End If
        Next
        DataTables("公司机构").Save()
        MessageBox.Show("保存成功!")
    End Sub

    Public Sub BtnSave_Click(ByVal e As Foxtable.ControlEventArgs)
        '合同类型代码
        DataTables("合同类型").Save()
        MessageBox.Show("保存成功!")
    End Sub


    '权限设置载入
    Public Sub userpower_Load(ByVal e As Foxtable.FormEventArgs)
        Dim treeview1 As WinForm.TreeView
        treeview1 = Forms("用户管理").Controls("TreeView1")
        Dim qxstr As String
        Dim myrow As DataRow
        Dim mvSQLCmd As SQLCommand
        Dim mytab As DataTable


        ' Because 用户管理's tree is built with "Group|Name", a selected node below the group level
        ' carries a user name as its text.
        Dim userstr As String = treeview1.SelectedNode.Text
        e.Form.Controls("Label1").text = "当前用户:  " & userstr
        ' TextBox1 keeps the user name for Button4_Click_6, which saves the checked nodes back
        ' under this name.
        e.Form.Controls("TextBox1").text = userstr

        mvSQLCmd = New SQLCommand
        mvSQLCmd.ConnectionName = "sqldb"
        mvSQLCmd.CommandText = "SELECT  * From {Users}"
        mytab = mvSQLCmd.ExecuteReader()
        Dim treeview2 As WinForm.TreeView
        treeview2 = e.Form.Controls("TreeView1")
        '******把数据显示在树形控件
        treeview2.BuildTree(mytab, "Group|Name")

        '****把授权信息显示在树形控件中
        myrow = DataTables("userdata").Find("UserName='" & userstr & "'", "", 0)
        If myrow IsNot Nothing Then

            qxstr = myrow("dataqx")
            If qxstr <> "" Then

                Dim qxlist As New List(Of String)
                qxlist.AddRange(qxstr.Split("|"c))

                For Each item As WinForm.TreeNode In treeview2.AllNodes
                    ' Every node is set explicitly, so a tick left from an earlier display is
                    ' cleared when its name is not in the list. Matching is exact on the whole
                    ' name.
                    item.Checked = qxlist.Contains(item.Name)
                Next
                treeview2.ExpandAll()

            Else
                ' An empty dataqx means no permissions, so every node is unchecked. Each branch
                ' ends by expanding the whole tree.
                For Each item As WinForm.TreeNode In treeview2.AllNodes
                    item.Checked = False
                Next
                treeview2.ExpandAll()
            End If
        Else
            ' No userdata row for this user also means no permissions, so every node is unchecked.
            For Each item As WinForm.TreeNode In treeview2.AllNodes
                item.Checked = False
            Next
            treeview2.ExpandAll()

        End If
    End Sub

    ''' <summary>
    ''' Same routine as UserInit: the range runs from the first day of this year to today, 收支记录 is
    ''' loaded for that range, and rows are sorted newest first.
    ''' </summary>
    Public Sub Form1_OnLoad_2(ByVal e As Foxtable.FormEventArgs)
        Dim StartDate As Date, EndDate As Date

        '计算时间段
        e.Form.Controls("DateTimePicker1").value = New Date(Date.Today.Year, 1, 1)
        e.Form.Controls("DateTimePicker2").value = Date.Today
        StartDate = e.Form.Controls("DateTimePicker1").value
        EndDate = e.Form.Controls("DateTimePicker2").value

        DataTables("收支记录").LoadFilter = "发生日期>=#" & StartDate & "# and 发生日期<=#" & EndDate & "#"
        DataTables("收支记录").Load()
        Tables("收支记录").Sort = "发生日期 DESC"
    End Sub

    Public Sub Button10_Click(ByVal e As Foxtable.ControlEventArgs)
        Tables("法规库分类").AddNew()
    End Sub

    '新用户注册保存
    Public Sub Button9_Click_1(ByVal e As Foxtable.ControlEventArgs)
        Dim sqlconstr As String
        Dim mysqlcmd As SQLCommand
        Dim myrow As Row
        Dim whotitle As String = e.Form.Controls("TextBox1").text

        Dim sjstr As String = e.Form.Controls("TextBox4").text
        Dim emailstr As String = e.Form.Controls("TextBox2").text
        Dim lsstr As String = e.Form.Controls("TextBox3").text
        '检查输入信息
        If whotitle = "" Then
            MessageBox.Show("请填写注册名!")
            Exit Sub
        End If
        If sjstr = "" Then
            MessageBox.Show("手机不允许为空!")
            Exit Sub
        End If
        If emailstr = "" Then
            MessageBox.Show("请填写邮箱!")
            Exit Sub
        End If
        If lsstr = "" Then
            MessageBox.Show("请填写单位名!")
            Exit Sub
        End If
        ' The format check only looks for an "@" anywhere in the text; nothing else about the
        ' address is tested.
        If emailstr.Contains("@") = False Then
            MessageBox.Show("邮箱地址格式不正确!")
            Exit Sub
        End If
        '***************************

        sqlconstr = "Provider=SQLOLEDB.1;Password=<password>;Persist Security Info=True;User ID=law;Initial Catalog=lawyer;Data Source=203.0.113.20"
        If Connections.TryConnect(sqlconstr, "") = False Then
            MessageBox.Show("注册服务器无法连通!请检查网络,或稍后再试!")
            Exit Sub
        End If
        ' As in Button1_Click_3, sqldb1 is added only if missing, so whichever handler registered
        ' it first decides which server this insert goes to.
        If Connections.Contains("sqldb1") = False Then
            Connections.Add("sqldb1", sqlconstr)
        End If

        '新用户在线注册
        mysqlcmd = New SQLCommand
        mysqlcmd.ConnectionName = "sqldb1"
        mysqlcmd.CommandText = "insert into reguser(username,pwd,email,lvsuo,regtime,type,cid) values('" & Replace(whotitle, "'", "''") & "','" & Replace(sjstr, "'", "''") & "','" & Replace(emailstr, "'", "''") & "','" & Replace(lsstr, "'", "''") & "',getdate(),'3','" & ComputerId & "')"
        ' ExecuteNonQuery returns the number of affected rows. Only a result of 1 counts as
        ' success; anything else leaves local data unchanged and shows no message.
        If (mysqlcmd.ExecuteNonQuery() = 1) Then
            ' Local registration state lives in the first row of 用户. Button3_Click_5,
            ' Button4_Click_16 and Button2_Click_6 all read that same row.
            myrow = Tables("用户").Rows(0)
            myrow("用户名") = whotitle
            ' The 密码 column receives the encrypted form of the TextBox4 value. Button4_Click_16
            ' later compares a typed old password, encrypted the same way, against this stored
            ' value.
            myrow("密码") = EncryptText(sjstr, "<encryption-key>", "<encryption-key>")
            myrow("email") = emailstr
            myrow("cid") = ComputerId
            myrow("reg") = True

            myrow.Save()
            MessageBox.Show("用户注册成功!请重新运行程序!")
            Syscmd.Project.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Asks Yes/No first, then deletes the current 咨询记录 row and saves the table at once. Answering
    ''' No, or having no current row, leaves the data untouched.
    ''' </summary>
    Public Sub 收支_取消_Click(ByVal e As Foxtable.ControlEventArgs)

        Dim tb As Table
        Dim result As System.Windows.Forms.DialogResult

        result = System.Windows.Forms.MessageBox.Show("确定要删除当前数据?" _
                , "提示", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
        If result = System.Windows.Forms.DialogResult.Yes Then
            tb = Tables("咨询记录")
            If Not tb.Current Is Nothing Then
                tb.Current.Delete()
                Tables("咨询记录").Save()
            End If

        End If
    End Sub


    ''' <summary>
    ''' The current 案例法规库 child row is rejected only when its 主题 is blank. A new row left without a
    ''' subject is dropped, while a row with a subject keeps its pending edits when the form closes.
    ''' </summary>
    Public Sub 阶段信息_取消_Click(ByVal e As Foxtable.ControlEventArgs)
        If Tables("案件信息.案例法规库").Current("主题") = "" Then
            Tables("案件信息.案例法规库").Current.Reject()
        End If

        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Same load pattern as UserInit, for 咨询记录 filtered on 咨询时间. The range runs from the first day
    ''' of this year to today, newest first.
    ''' </summary>
    Public Sub 收支_Load(ByVal e As Foxtable.FormEventArgs)
        '加载初始化
        e.Form.Controls("DateTimePicker1").value = New Date(Date.Today.Year, 1, 1)
        e.Form.Controls("DateTimePicker2").value = Date.Today
        Dim StartDate As Date, EndDate As Date
        StartDate = e.Form.Controls("DateTimePicker1").value
        EndDate = e.Form.Controls("DateTimePicker2").value
        DataTables("咨询记录").LoadFilter = "咨询时间>=#" & StartDate & "# and 咨询时间<=#" & EndDate & "#"
        DataTables("咨询记录").Load()
        Tables("咨询记录").Sort = "咨询时间 DESC"

    End Sub

    Public Sub RightImg_Click(ByVal e As Foxtable.ControlEventArgs)
        Syscmd.Column.MoveRight()
    End Sub

    ''' <summary>
    ''' Deletes every row of the 提醒 table view and then saves, so the reminders are removed from
    ''' storage and not just hidden.
    ''' </summary>
    Public Sub BtnRead_Click(ByVal e As Foxtable.FormEventArgs)
        '一键清理
        Dim row As Row
        For Each row In Tables("提醒").Rows
            row.Delete()
        Next
        Tables("提醒").Save()
    End Sub

    ''' <summary>
    ''' Removes the current 模板明细 detail row only in memory. Saving happens in 工作_保存_Click.
    ''' </summary>
    Public Sub 工作流程模板明细_删除_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim row As Row
        row = Tables("工作流程模板.模板明细").Current
        If Not row Is Nothing Then
            row.Delete()
        End If
    End Sub

    ''' <summary>
    ''' Rolls back the current 合同信息 row before closing, making this the form's cancel button.
    ''' </summary>
    Public Sub 合同信息_取消_Click(ByVal e As Foxtable.ControlEventArgs)
        Tables("合同信息").Current.Reject()
        e.Form.Close()
    End Sub

    Public Sub 工作流程模板明细_新增_Click(ByVal e As Foxtable.ControlEventArgs)
        Tables("工作流程模板.模板明细").AddNew()
    End Sub


    '载入版本
    Public Sub Form1_OnLoad_3(ByVal e As Foxtable.FormEventArgs)
        e.Form.Controls("UserName").Text = ProjectConfig.GetConfigValue("user", "")
        e.Form.Controls("Label4").Text = "版本日期:" & PublishDate()
        e.Form.Controls("Label5").Text = Tables("律所").Rows(0)("律所名称")
    End Sub

    ''' <summary>
    ''' Refuses to save 法规库分类 while any row, saved or new, has a blank 名称. Otherwise it saves the
    ''' whole table.
    ''' </summary>
    Public Sub Button1_Click_7(ByVal e As Foxtable.ControlEventArgs)
        Dim row As DataRow
        For Each row In DataTables("法规库分类").DataRows
            If row("名称") = "" Then
                MessageBox.Show("名称不允许为空!")
                Exit Sub
            End If
        Next
        DataTables("法规库分类").Save()
        MessageBox.Show("保存成功!")
    End Sub

    ''' <summary>
    ''' Builds the year list for ComboBox1: the current year followed by the ten years before it,
    ''' eleven entries in all. For a current year N the list reads N|N-1|…|N-10.
    ''' </summary>
    Public Sub Button3_Click_1(ByVal e As Foxtable.FormEventArgs)
        ' 年份下拉载入代码
        Dim mystr As String
        Dim thisyear As Integer
        thisyear = Date.Today.Year
        ' Assigning the integer to a String turns it into its text, so the loop can append "|" and
        ' each earlier year.
        mystr = thisyear
        For mynum As Integer = 1 To 10
            mystr = mystr & "|" & (thisyear - mynum)
        Next
        With e.Form.Controls("ComboBox1")
            .ComboList = mystr
        End With
    End Sub

    Public Sub Button1_Click_8(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Reads every user from the Users table through sqldb and builds TreeView1 with groups at
    ''' level 0 and user names below them. The other user-management handlers rely on this layout.
    ''' </summary>
    Public Sub Form1_OnLoad_4(ByVal e As Foxtable.FormEventArgs)
        '加载初始化代码

        Dim mysqlcmd As New SQLCommand
        mysqlcmd.ConnectionName = "sqldb"

        mysqlcmd.CommandText = "SELECT  * From {Users}"

        Dim userslist As DataTable = mysqlcmd.ExecuteReader()

        Dim myTreeView As WinForm.TreeView
        myTreeView = e.Form.Controls("TreeView1")

        '******把数据显示在树形控件
        myTreeView.BuildTree(userslist, "Group|Name")


    End Sub

    ''' <summary>
    ''' Filters the 顾问单位 rows already shown on 单位名称 containing the TextBox1 text; nothing is
    ''' reloaded. With a blank box, tablefindstr stays Nothing and that is what Filter receives.
    ''' </summary>
    Public Sub Form2_OnFind(ByVal e As Foxtable.ControlEventArgs)
        '搜索律所代码
        Dim findtext As String
        Dim tablefindstr As String
        findtext = e.Form.Controls("TextBox1").text
        If findtext <> "" Then
            tablefindstr = "单位名称 like '%" & Replace(findtext, "'", "''") & "%'"
        End If
        Tables("顾问单位").Filter = tablefindstr
    End Sub

    ''' <summary>
    ''' Steps back one position, but only while the current 律师信息 row is an unsaved new row.
    ''' </summary>
    Public Sub 律师信息_取消_Click_1(ByVal e As Foxtable.ControlEventArgs)
        Dim Table As Table
        Table = Tables("律师信息")
        If Not Table.Current Is Nothing AndAlso Table.Current.DataRow.RowState = DataRowState.Added Then
            Table.Position = Table.Position - 1
        End If
    End Sub

    ''' <summary>
    ''' Checks the current 收支记录 row before saving. 收支类型 and 经办人 are required. The amount check
    ''' follows 收支方向: 收入 needs a non-null 收入金额 above 0, and 支出 needs a non-null 支出金额 above 0. Any
    ''' other direction skips the amount check. On success it saves the row and closes the form.
    ''' </summary>
    Public Sub 收支_保存_Click(ByVal e As Foxtable.ControlEventArgs)
        '收支金额不能为0
        If Tables("收支记录").Current("收支类型") = "" Then
            MessageBox.Show("请选择【收支类型】")
            Exit Sub
        End If

        If Tables("收支记录").Current("经办人") = "" Then
            MessageBox.Show("请输入【经办人】")
            Exit Sub
        End If

        ' ComboBox_1_SelectionChangeCommitted zeroes the amount on the opposite side, so only the
        ' field that matches the direction is tested here.
        If Tables("收支记录").Current("收支方向") = "收入" Then
            If Tables("收支记录").Current.IsNull("收入金额") Then
                MessageBox.Show("请输入【收入金额】!")
                Exit Sub
            Else
                If Tables("收支记录").Current("收入金额") <= 0 Then
                    MessageBox.Show("请输入【收入金额】!")
                    Exit Sub
                End If
            End If
        ElseIf Tables("收支记录").Current("收支方向") = "支出" Then
            If Tables("收支记录").Current.IsNull("支出金额") Then
                MessageBox.Show("请输入【支出金额】!")
                Exit Sub
            Else
                If Tables("收支记录").Current("支出金额") <= 0 Then
                    MessageBox.Show("请输入【支出金额】!")
                    Exit Sub
                End If
            End If
        End If
        Tables("收支记录").Current.Save()
        MessageBox.Show("保存成功!")
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Asks Yes/No first, then deletes the current 授权信息 row and saves the table immediately.
    ''' </summary>
    Public Sub Button4_Click_5(ByVal e As Foxtable.ControlEventArgs)
        Dim Table As Table
        Dim result As System.Windows.Forms.DialogResult

        result = System.Windows.Forms.MessageBox.Show("确定要删除当前数据?" _
                , "提示", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
        If result = System.Windows.Forms.DialogResult.Yes Then
            Table = Tables("授权信息")
            If Not Table.Current Is Nothing Then
                Table.Current.Delete()
                Tables("授权信息").Save()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the current 律师信息 row in memory only. Unlike the 公司层级 and 事务类型 deletes, nothing is
    ''' saved here.
    ''' </summary>
    Public Sub 律师信息_删除_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim table As Table
        table = Tables("律师信息")
        If Not table.Current Is Nothing Then
            table.Current.Delete()
        End If
    End Sub

    Public Sub 专利信息_取消_Click(ByVal e As Foxtable.ControlEventArgs)
        Tables("专利信息").Current.Reject()
        e.Form.Close()

    End Sub

    Public Sub Button1_Click_9(ByVal e As Foxtable.ControlEventArgs)
        Dim p = New Foxtable.Process()
        p.File = "https://www.fatianshi.cn/legaloffice?source=<partner-id>"
        p.Start()
    End Sub

    ''' <summary>
    ''' Removes the current 对方当事人 child row in memory. The change is not saved here.
    ''' </summary>
    Public Sub 对方当事人_删除_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim table As Table
        table = Tables("案件信息.对方当事人")
        If Not table.Current Is Nothing Then
            table.Current.Delete()
        End If
    End Sub

    ''' <summary>
    ''' Refuses to save 事务类型 while any row has a blank 类型名称. Otherwise it saves the whole table.
    ''' </summary>
    Public Sub BtnSave_Click_1(ByVal e As Foxtable.ControlEventArgs)
        '事务类型代码

        Dim row As DataRow
        For Each row In DataTables("事务类型").DataRows
            If row("类型名称") = "" Then
                MessageBox.Show("名称不允许为空!")
                Exit Sub
            End If
        Next
        DataTables("事务类型").Save()
        MessageBox.Show("保存成功!")


    End Sub

    ''' <summary>
    ''' Reloads 合同模板 keeping only rows whose 模板名称 contains the TextBox1 text. A blank box leaves
    ''' LoadFilter set to Nothing.
    ''' </summary>
    Public Sub Button1_Click_10(ByVal e As Foxtable.ControlEventArgs)
        '搜索关键字
        Dim mywhere1 As String = e.Form.Controls("TextBox1").text
        Dim mywherestr As String

        If mywhere1 <> "" Then
            mywherestr = mywherestr & " " & "模板名称" & " Like '%" & Replace(mywhere1, "'", "''") & "%'"
        End If
        DataTables("合同模板").LoadFilter = mywherestr
        DataTables("合同模板").Load()

    End Sub

    ''' <summary>
    ''' Requires 培训名称 and 培训类型 on the current 法律培训 row, checked in that order. It then saves the row
    ''' and closes the form.
    ''' </summary>
    Public Sub Button1_Click_11(ByVal e As Foxtable.ControlEventArgs)
        '培训代码
        Dim 培训名称 As String
        Dim 培训类型 As String

        培训名称 = Tables("法律培训").Current("培训名称")
        培训类型 = Tables("法律培训").Current("培训类型")

        If 培训名称 = "" Then
            MessageBox.Show("请输入【培训名称】!")
            Exit Sub
        End If

        If 培训类型 = "" Then
            MessageBox.Show("请输入【培训类型】!")
            Exit Sub
        End If

        Tables("法律培训").Current.Save()
        MessageBox.Show("保存成功!")
        e.Form.Close()
    End Sub

    Public Sub 顾问律所_取消_Click(ByVal e As Foxtable.ControlEventArgs)
        Tables("顾问单位").Current.Reject()
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Whenever a node's check state changes, its parent is unchecked and each of its direct
    ''' children is checked. The node's own new state is not examined, so unchecking a node still
    ''' checks its children.
    ''' </summary>
    Public Sub TreeView1_AfterCheck(ByVal e As Foxtable.TreeViewEventArgs)
        If Not e.Node.ParentNode Is Nothing Then
            e.Node.ParentNode.Checked = False
        End If

        For Each tn As WinForm.TreeNode In e.Node.Nodes
            tn.Checked = True
        Next
    End Sub

    ''' <summary>
    ''' Writes 顾问报表_Table1 to a new .xls workbook. Column captions go to sheet row 0 and data rows
    ''' are shifted down by one, so table row r becomes sheet row r+1. Cell values are copied as
    ''' they are, and nothing is written if the dialog is cancelled.
    ''' </summary>
    Public Sub 顾问合同导出_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim dlg As New SaveFileDialog
        dlg.Filter = "Excel文件|*.xls"
        If dlg.ShowDialog = DialogResult.OK Then
            Dim table As Table
            Dim book As New Foxtable.XLS.Book
            Dim Sheet As Foxtable.XLS.Sheet = book.Sheets(0)

            table = Tables("顾问报表_Table1")

            '输出列名
            For c As Integer = 0 To table.Cols.Count - 1
                Sheet(0, c).Value = table.Cols(c).Caption
            Next

            '输出数据
            For r As Integer = 0 To table.Rows.Count - 1
                For c As Integer = 0 To table.Cols.Count - 1
                    Sheet(r + 1, c).Value = table.Rows(r)(c)
                Next
            Next

            book.Save(dlg.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Same sheet layout as 顾问合同导出_Click, for the 工作记录 child rows of 顾问单位. It also applies a
    ''' yyyy-MM-dd display style to the 开始时间 and 结束时间 columns.
    ''' </summary>
    Public Sub 顾问工作记录导出_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim dlg As New SaveFileDialog
        dlg.Filter = "Excel文件|*.xls"
        If dlg.ShowDialog = DialogResult.OK Then
            Dim table As Table
            Dim book As New Foxtable.XLS.Book
            Dim Sheet As Foxtable.XLS.Sheet = book.Sheets(0)
            Dim style As Foxtable.XLS.Style = book.NewStyle

            table = Tables("顾问单位.工作记录")

            '输出列名
            For c As Integer = 0 To table.Cols.Count - 1
                Sheet(0, c).Value = table.Cols(c).Caption
            Next

            '输出数据
            For r As Integer = 0 To table.Rows.Count - 1
                For c As Integer = 0 To table.Cols.Count - 1
                    Sheet(r + 1, c).Value = table.Rows(r)(c)
                Next
            Next

            style.Format = "yyyy-MM-dd"
            ' Sheet columns were written in table-column order, so a column's Index in the table
            ' is also its column number in the sheet.
            Sheet.Cols(table.Cols("开始时间").Index).Style = style
            Sheet.Cols(table.Cols("结束时间").Index).Style = style

            book.Save(dlg.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Saves the ticked nodes as this user's data permissions. Names of checked nodes below level 0
    ''' are joined with "|" and stored in dataqx of the userdata row for the name in TextBox1. If no
    ''' such row exists, one is created. userpower_Load reads the same format back.
    ''' </summary>
    Public Sub Button4_Click_6(ByVal e As Foxtable.ControlEventArgs)
        Dim treeview1 As WinForm.TreeView
        Dim barr As String
        Dim userstr As String
        Dim myrow As DataRow
        treeview1 = e.Form.Controls("TreeView1")  ' 可控件名字

        '*********************************************

        For Each tn As WinForm.TreeNode In treeview1.AllNodes
            ' Level 0 nodes are group headers built from "Group|Name", so they are never stored
            ' even when ticked.
            If tn.Checked = True AndAlso tn.Level <> 0 Then
                barr = barr & tn.Name & "|"
            End If
        Next
        '删除最后的|
        If barr <> "" Then
            ' Every name is followed by "|", so the last character is dropped. For example, "a|b|"
            ' becomes "a|b". When nothing is ticked, barr stays Nothing and that is what gets
            ' saved.
            barr = barr.Substring(0, barr.Length - 1)
        End If
        userstr = e.Form.Controls("TextBox1").text
        myrow = DataTables("userdata").Find("UserName='" & userstr & "'")

        If Not myrow Is Nothing Then
            myrow("dataqx") = barr
        Else
            myrow = DataTables("userdata").AddNew(1)
            myrow("UserName") = userstr
            myrow("dataqx") = barr
        End If
        myrow.Save()
        MessageBox.Show("保存成功!")
    End Sub

    ''' <summary>
    ''' Deletes the current 收支类型 row without confirmation and saves the table at once.
    ''' </summary>
    Public Sub Button4_Click_7(ByVal e As Foxtable.ControlEventArgs)
        Dim table As Table
        table = Tables("收支类型")
        If Not table.Current Is Nothing Then
            table.Current.Delete()
            DataTables("收支类型").Save()
        End If
    End Sub

    ''' <summary>
    ''' Builds a cross table from 收支记录 on sqldb. 收支类型 values give the rows, and year and month of
    ''' 发生日期 give the columns. Cells hold 收入金额 and 支出金额 sums, with totals in both directions. Only
    ''' dates inside the picker range are included. The built data source is handed straight to the
    ''' 收支统计1_Table1 grid.
    ''' </summary>
    Public Sub Button1_Click_12(ByVal e As Foxtable.ControlEventArgs)
        Dim mybuilder As SQlCrossTableBuilder
        Dim kais As DateTime = e.Form.Controls("DateTimePicker1").value
        Dim jies As DateTime = e.Form.Controls("DateTimePicker2").value

        mybuilder = New SQlCrossTableBuilder("统计表1", "收支记录")
        mybuilder.ConnectionName = "sqldb"


        mybuilder.VGroups.AddDef("收支类型")
        mybuilder.HGroups.AddDef("发生日期", DateGroupEnum.Year, "年")
        mybuilder.HGroups.AddDef("发生日期", "月")
        mybuilder.Totals.AddDef("收入金额", False)
        mybuilder.Totals.AddDef("支出金额", False)
        mybuilder.HorizontalTotal = True
        mybuilder.VerticalTotal = True

        mybuilder.Filter = "发生日期>=#" & kais & "# and 发生日期<=#" & jies & "#"


        Tables("收支统计1_Table1").DataSource = mybuilder.BuildDataSource()

    End Sub


    ''' <summary>
    ''' Adds a user to the Users table. It requires a name and a group, rejects a name already in
    ''' use, stores the password encrypted, refreshes 用户管理's tree if that form is open, and closes
    ''' this form. If the insert does not affect exactly one row, the form stays open.
    ''' </summary>
    Public Sub Button2_Click_2(ByVal e As Foxtable.ControlEventArgs)
        Dim username As String
        Dim ugroup, upass As String
        Dim mySQLCmd As SQLCommand

        Dim myTab As DataTable
        Dim treeview1 As WinForm.TreeView

        username = e.Form.Controls("UserName").Value
        ugroup = e.Form.Controls("UserGroup").Value
        upass = e.Form.Controls("PassWord").Value

        mySQLCmd = New SQLCommand
        ' The default password "888" is filled in before the name and group check, so a blank
        ' password box always ends up as "888".
        If upass = "" Then
            upass = "888"
        End If

        mySQLCmd.ConnectionName = "sqldb"

        If username = "" OrElse ugroup = "" Then
            MessageBox.Show("请输入用户名和用户分组!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End If

        ' 1.判断用户名是否在用户库存在?
        mySQLCmd.CommandText = "Select Count(*) From {Users} Where Name = '" & Replace(username, "'", "''") & "'"
        ' Any existing row with the same Name blocks the insert, whatever its group.
        If mySQLCmd.ExecuteScalar() > 0 Then
            MessageBox.Show("增加用户失败,存在同名用户!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End If

        ' 2.用户不存在,OK,增加用户开始
        mySQLCmd.CommandText = "Insert Into {Users} ([Name],[Group],[Password]) Values ('"
        mySQLCmd.CommandText = mySQLCmd.CommandText & Replace(username, "'", "''") & "','" & Replace(ugroup, "'", "''") & "','" & EncryptText(upass, "<encryption-key>", "<encryption-key>") & "')"

        '执行增加用户的动作
        If (mySQLCmd.ExecuteNonQuery() = 1) Then
            ' 增加用户成功,刷新用户列表
            '3. 用户管理正在打开,更新数据!
            If Forms("用户管理").Opened = True Then
                ' The refresh repeats Form1_OnLoad_4's query and "Group|Name" layout so the new
                ' user appears under its group.
                mySQLCmd.CommandText = "SELECT  * From {Users}"
                myTab = mySQLCmd.ExecuteReader()
                treeview1 = Forms("用户管理").Controls("TreeView1")
                treeview1.BuildTree(myTab, "Group|Name")
            End If
            '4. 新增用户成功,关闭账号编辑菜单!
            e.Form.Close()  '关闭账号编辑菜单!

        End If

    End Sub

    ''' <summary>
    ''' Removes the current 工作流程模板 row in memory only.
    ''' </summary>
    Public Sub 工作流程模板m_删除_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim row As Row
        row = Tables("工作流程模板").Current
        If Not row Is Nothing Then
            row.Delete()
        End If
    End Sub

    ''' <summary>
    ''' Requires 专利名称, 专利类型 and 发明人 on the current 专利信息 row, checked in that order. It then saves
    ''' and closes.
    ''' </summary>
    Public Sub Button4_Click_8(ByVal e As Foxtable.ControlEventArgs)
        Dim 专利名称 As String
        Dim 专利类型 As String
        Dim 发明人 As String

        专利名称 = Tables("专利信息").Current("专利名称")
        专利类型 = Tables("专利信息").Current("专利类型")
        发明人 = Tables("专利信息").Current("发明人")

        If 专利名称 = "" Then
            MessageBox.Show("请输入【专利名称】")
            Exit Sub
        End If

        If 专利类型 = "" Then
            MessageBox.Show("请输入【专利类型】")
            Exit Sub
        End If

        If 发明人 = "" Then
            MessageBox.Show("请输入【发明人】")
            Exit Sub
        End If

        Tables("专利信息").Current.Save()
        MessageBox.Show("保存成功!")
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Reloads 发票记录 using the picker values as they stand. Unlike Form1_OnLoad_1, it does not reset
    ''' the pickers first.
    ''' </summary>
    Public Sub Button4_Click_9(ByVal e As Foxtable.ControlEventArgs)
        Dim StartDate As Date, EndDate As Date
        StartDate = e.Form.Controls("DateTimePicker1").value
        EndDate = e.Form.Controls("DateTimePicker2").value
        DataTables("发票记录").LoadFilter = "发票日期>=#" & StartDate & "# and 发票日期<=#" & EndDate & "#"
        DataTables("发票记录").Load()
        Tables("发票记录").Sort = "发票日期 DESC"
    End Sub

    ''' <summary>
    ''' Picks a case-cause category from a tree built as "一级|二级|三级|四级" (see Form1_OnLoad_15 and
    ''' 法律培训_Load). Node level 1 copies 二级, level 2 copies 三级 and level 3 copies 四级 into 案由分类 of the
    ''' current 案件信息 row. The value is also shown in the drop-down, which then closes. Level 0 nodes
    ''' are ignored.
    ''' </summary>
    Public Sub Button8_Click(ByVal e As Foxtable.TreeViewEventArgs)
        If e.Node.Level = 1 Then
            Dim current As Row
            Dim row As DataRow
            current = Tables("案件信息").Current
            row = e.Node.DataRow
            current("案由分类") = row("二级")
            e.Form.DropDownBox.Value = current("案由分类")
            '激活收缩..
            e.Form.DropDownBox.CloseDropdown()
        End If
        If e.Node.Level = 2 Then
            Dim current As Row
            Dim row As DataRow
            current = Tables("案件信息").Current
            row = e.Node.DataRow
            current("案由分类") = row("三级")
            e.Form.DropDownBox.Value = current("案由分类")
            '激活收缩..
            e.Form.DropDownBox.CloseDropdown()
        End If
        If e.Node.Level = 3 Then
            Dim current As Row
            Dim row As DataRow
            current = Tables("案件信息").Current
            row = e.Node.DataRow
            current("案由分类") = row("四级")
            e.Form.DropDownBox.Value = current("案由分类")
            '激活收缩..
            e.Form.DropDownBox.CloseDropdown()
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds the 案例法规库 filter on each text change. Only rows with delflag 'false' are shown. A
    ''' keyword must appear in 主题 or in one of the three keyword columns, and a ComboBox1 type must
    ''' match 类型 exactly. Both inputs have their quotes doubled first. For example, keyword abc and
    ''' type x give: delflag='false' and ([主题] like '%abc%' or … [关键词3] like '%abc%') and [类型] =
    ''' 'x'.
    ''' </summary>
    Public Sub TextBox1_TextChanged(ByVal e As Foxtable.ControlEventArgs)
        Dim mywhere1 As String = Replace(e.Form.Controls("TextBox1").text, "'", "''")
        Dim mywhere2 As String = Replace(e.Form.Controls("ComboBox1").text, "'", "''")
        Dim mywherestr As String

        mywherestr = "delflag='false'"

        If mywhere1 <> "" Then
            mywherestr = mywherestr & " and ([" & "主题" & "] like '%" & mywhere1 & "%' or [" & "关键词1" & "] Like '%" & mywhere1 & "%' " & "or [" & "关键词2" & "] like '%" & mywhere1 & "%' or [" & "关键词3" & "] like '%" & mywhere1 & "%')"
        End If
        ' Both branches append the same clause, so the type condition applies whenever ComboBox1
        ' has text, with or without a keyword.
        If mywhere2 <> "" And mywhere1 <> "" Then
            mywherestr = mywherestr & " and [" & "类型" & "] = '" & mywhere2 & "'"
        ElseIf mywhere1 = "" And mywhere2 <> "" Then
            mywherestr = mywherestr & " and [" & "类型" & "] = '" & mywhere2 & "'"
        End If

        Tables("案例法规库").Filter = mywherestr

    End Sub

    '顾问收费计时器
    Public Sub Button1_Click_13(ByVal e As Foxtable.ControlEventArgs)
        Dim starttime, endtime As Date
        Dim shichang As Double
        starttime = Tables("顾问单位.工作记录").Current("开始时间")
        endtime = Tables("顾问单位.工作记录").Current("结束时间")
        If Tables("顾问单位.工作记录").Current.IsNull("结束时间") Then
            Exit Sub
        End If
        Dim ts1 As TimeSpan = endtime - starttime
        shichang = ts1.TotalMinutes
        Tables("顾问单位.工作记录").Current.Item("工作时长") = shichang
    End Sub

    ''' <summary>
    ''' Checks every row of 分组管理_Table1 for a blank gname before saving DataTables("groups"). The
    ''' first blank row stops the save.
    ''' </summary>
    Public Sub Button1_Click_14(ByVal e As Foxtable.ControlEventArgs)
        Dim row As Row
        For Each row In Tables("分组管理_Table1").Rows

            If row("gname") = "" Then
                MessageBox.Show("分组名不允许为空!")
                Exit Sub
            End If
        Next

        DataTables("groups").Save()
        MessageBox.Show("用户分组保存成功!")
    End Sub


    Public Sub 合同类型_新增_Click(ByVal e As Foxtable.ControlEventArgs)
        '合同类型代码
        Tables("合同类型").AddNew()

    End Sub

    ''' <summary>
    ''' On load, both year boxes are set to the current year. The current year's totals (标的额, 代理费
    ''' and 扣除税费, in units of 10,000) are shown in labels. A six-row 综合统计 table is then built for
    ''' this year and the five before it and plotted in Chart1 as one series per amount column.
    ''' </summary>
    Public Sub Form1_OnLoad_5(ByVal e As Foxtable.FormEventArgs)
        Dim cTable As DataTable
        Dim Chart1 As WinForm.Chart
        Dim Series As WinForm.ChartSeries
        Dim myrow As DataRow
        Dim allbdes As Double
        Dim allldes As Double
        Dim allsun As Double

        Dim sTable As Table

        e.Form.Controls("NumericComboBox1").value = Date.Today.Year
        e.Form.Controls("NumericComboBox2").value = Date.Today.Year
        Dim thisyear As Integer = Date.Today.Year
        Dim SQL As String = "select * from 案件信息 where Year(受理日期)=" & thisyear
        cTable = Functions.Execute("GetOuterDataTable", "sqldb", SQL)

        If Not cTable Is Nothing Then
            ' Each sum is divided by 10000 and rounded to two decimals, so 250000 becomes 25.
            ' Taking Val of the text form turns an empty sum into 0.
            allbdes = Round2(Val(cTable.Compute("sum(标的额)").ToString) / 10000, 2)
            allldes = Round2(Val(cTable.Compute("sum(代理费)").ToString) / 10000, 2)
            allsun = Round2(Val(cTable.Compute("sum(扣除税费)").ToString) / 10000, 2)
            e.Form.Controls("Label1").text = "累计标的额: " & allbdes & "万元"
            e.Form.Controls("Label2").text = "累计律师费: " & allldes & "万元"
            e.Form.Controls("Label3").text = "公司挽回损失: " & allsun & "万元"
            ' count(案件名称) counts only rows whose 案件名称 is not null.
            e.Form.Controls("Label6").text = "案件数: " & cTable.Compute("count(案件名称)")
        End If

        Dim ts1 As New DataTableBuilder("综合统计")
        With ts1
            .AddDef("年份", GetType(Integer))
            .AddDef("标的额", GetType(Double))
            .AddDef("律师费", GetType(Double))
            .AddDef("挽回损失", GetType(Double))
        End With
        ts1.Build(False)
        Dim ts2 = DataTables("综合统计")

        ' The current-year row is added even when cTable is Nothing. In that case the three Double
        ' totals keep their default 0.
        myrow = ts2.AddNew(1)
        myrow("年份") = thisyear
        myrow("标的额") = allbdes
        myrow("律师费") = allldes
        myrow("挽回损失") = allsun

        ' Steps back from last year to five years ago, adding one row per year. A year whose query
        ' returns Nothing adds no row, which leaves a gap in the chart.
        For i As Integer = thisyear - 1 To thisyear - 5 Step -1
            SQL = "select * from 案件信息 where Year(受理日期)=" & i
            cTable = Functions.Execute("GetOuterDataTable", "sqldb", SQL)
            If Not cTable Is Nothing Then
                allbdes = Round2(Val(cTable.Compute("sum(标的额)").ToString) / 10000, 2)
                allldes = Round2(Val(cTable.Compute("sum(代理费)").ToString) / 10000, 2)
                allsun = Round2(Val(cTable.Compute("sum(扣除税费)").ToString) / 10000, 2)
                myrow = ts2.AddNew(1)
                myrow("年份") = i
                myrow("标的额") = allbdes
                myrow("律师费") = allldes
                myrow("挽回损失") = allsun
            End If

        Next
        sTable = Tables("综合统计")
        Chart1 = e.Form.Controls("Chart1")
        Chart1.DataSource = "综合统计"
        Chart1.HeaderText = "法务工作年度趋势图"
        Chart1.SeriesList.Clear()
        ' Every column except 年份 becomes a series with 年份 on the X axis, giving three lines: 标的额,
        ' 律师费 and 挽回损失.
        For Each col As Col In sTable.Cols
            If col.Name <> "年份" Then
                Series = Chart1.SeriesList.Add
                Series.Text = col.Name
                Series.X.DataField = "年份"
                Series.Y.DataField = col.Name
                Series.TooltipText = "Y = {#YVAL}"
            End If
        Next
        Chart1.AxisY.Text = "万元"
        Chart1.VisualEffect = True
        Chart1.LegendVisible = True
        Chart1.LegendCompass = CompassEnum.North
    End Sub

    ''' <summary>
    ''' Same check rule as TreeView1_AfterCheck: the parent is unchecked and every direct child is
    ''' checked, whatever the node's own new state.
    ''' </summary>
    Public Sub treeview1test_Load(ByVal e As Foxtable.TreeViewEventArgs)
        If Not e.Node.ParentNode Is Nothing Then
            e.Node.ParentNode.Checked = False
        End If

        For Each tn As WinForm.TreeNode In e.Node.Nodes
            tn.Checked = True
        Next
    End Sub

    Public Sub Button1_Click_15(ByVal e As Foxtable.ControlEventArgs)
        '保存顾问合同
        DataTables("顾问合同").Save()
        MessageBox.Show("保存成功!")
    End Sub

    ''' <summary>
    ''' Deletes the current 法规库分类 row without confirmation and saves the table at once.
    ''' </summary>
    Public Sub Button1_Click_16(ByVal e As Foxtable.ControlEventArgs) '法规库删除按钮代码
        Dim Table As Table
        Table = Tables("法规库分类")
        If Not Table.Current Is Nothing Then
            Table.Current.Delete()
            DataTables("法规库分类").Save()
        End If
    End Sub

    Public Sub Button4_Click_10(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Exports the whole 授权信息 table to the .xls file chosen in the dialog. A cancelled dialog
    ''' exports nothing.
    ''' </summary>
    Public Sub 授权_导出_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim dlg As New SaveFileDialog
        dlg.Filter = "Excel文件|*.xls"
        If dlg.ShowDialog = DialogResult.OK Then
            Dim exp As New Exporter()
            exp.Format = "Excel"
            exp.SourceTableName = "授权信息"
            exp.FilePath = dlg.FileName
            exp.Export()
        End If
    End Sub

    ''' <summary>
    ''' Steps forward one position, but only while the current 律师信息 row is an unsaved new row.
    ''' </summary>
    Public Sub 律师信息_定位下一个已保存的记录_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim Table As Table
        Table = Tables("律师信息")
        If Not Table.Current Is Nothing AndAlso Table.Current.DataRow.RowState = DataRowState.Added Then
            Table.Position = Table.Position + 1
        End If
    End Sub

    Public Sub AboutUs_OnLoad(ByVal e As Foxtable.FormEventArgs)
        Dim WebSiteControl1 As Foxtable.WinForm.WebBrowser = e.Form.Controls("WebBrowser1")
        WebSiteControl1.Address = "http://www.vendor.example/lvshiziliao/2018/0417/78.html"


    End Sub



    Public Sub 收支新增_保存_Click(ByVal e As Foxtable.ControlEventArgs)
        DataTables("收支类型").Save()
        MessageBox.Show("保存成功!")
    End Sub

    ''' <summary>
    ''' Button4's visibility is decided once, at load, from whether 案件编辑 is open. It is not updated
    ''' if that form opens or closes later.
    ''' </summary>
    Public Sub Form1_OnLoad_6(ByVal e As Foxtable.FormEventArgs)
        If Forms("案件编辑").Opened Then
            e.Form.Controls("Button4").Visible = True
        Else
            e.Form.Controls("Button4").Visible = False
        End If
    End Sub

    Public Sub 在线听课_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim p = New Foxtable.Process()
        p.File = "https://partner.fatianshi.cn?source=<partner-id>"
        p.Start()
    End Sub

    Public Sub Button7_Click_1(ByVal e As Foxtable.ControlEventArgs)
        Forms("找回密码").Open()
    End Sub

    ''' <summary>
    ''' Asks Yes/No first, then deletes the current 发票记录 row and saves immediately.
    ''' </summary>
    Public Sub 删除_发票_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim tb As Table
        Dim result As System.Windows.Forms.DialogResult

        result = System.Windows.Forms.MessageBox.Show("确定要删除当前数据?" _
                , "提示", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
        If result = System.Windows.Forms.DialogResult.Yes Then
            tb = Tables("发票记录")
            If Not tb.Current Is Nothing Then
                tb.Current.Delete()
                Tables("发票记录").Save()
            End If
        End If
    End Sub



    ''' <summary>
    ''' Reloads 收支记录 for the range currently in the pickers and sorts it newest first.
    ''' </summary>
    Public Sub Button1_Click_17(ByVal e As Foxtable.ControlEventArgs)

        Dim StartDate As Date, EndDate As Date
        StartDate = e.Form.Controls("DateTimePicker1").value
        EndDate = e.Form.Controls("DateTimePicker2").value
        DataTables("收支记录").LoadFilter = "发生日期>=#" & StartDate & "# and 发生日期<=#" & EndDate & "#"
        DataTables("收支记录").Load()
        Tables("收支记录").Sort = "发生日期 DESC"

    End Sub

    ''' <summary>
    ''' Deletes the current 合同类型 row without confirmation and saves the table.
    ''' </summary>
    Public Sub Button10_Click_1(ByVal e As Foxtable.ControlEventArgs)
        Dim Table As Table
        Table = Tables("合同类型")
        If Not Table.Current Is Nothing Then
            Table.Current.Delete()
            DataTables("合同类型").Save()
        End If
    End Sub

    ''' <summary>
    ''' Discards any pending edits on the current 案件信息 row when the form loads. A row must be
    ''' current.
    ''' </summary>
    Public Sub Form1_OnLoad_7(ByVal e As Foxtable.FormEventArgs)
        Tables("案件信息").Current.Reject()
    End Sub

    ''' <summary>
    ''' Double-clicking any node writes its text into the drop-down and closes it, whatever the
    ''' node's level.
    ''' </summary>
    Public Sub TreeView1_AfterDoubleClick(ByVal e As Foxtable.TreeViewEventArgs)
        e.Form.DropDownBox.Value = e.Node.Text
        e.Form.DropDownBox.CloseDropdown()
    End Sub

    Public Sub 合同_删除_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim Table As Table
        Dim result As System.Windows.Forms.DialogResult

        result = System.Windows.Forms.MessageBox.Show("确定要删除当前数据?" _
                , "提示", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
        If result = System.Windows.Forms.DialogResult.Yes Then
            Table = Tables("合同信息")
            If Not Table.Current Is Nothing Then
                Table.Current.Delete()
                Tables("合同信息").Save()
            End If
        End If

    End Sub

    Public Sub 删除_法律培训_Click(ByVal e As Foxtable.ControlEventArgs)
        '删除代码
        Dim Table As Table
        Dim result As System.Windows.Forms.DialogResult

        result = System.Windows.Forms.MessageBox.Show("确定要删除当前数据?" _
                , "提示", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
        If result = System.Windows.Forms.DialogResult.Yes Then
            Table = Tables("法律培训")
            If Not Table.Current Is Nothing Then
                Table.Current.Delete()
                Tables("法律培训").Save()
            End If
        End If
    End Sub

    Public Sub 业务新增_添加_Click(ByVal e As Foxtable.ControlEventArgs)
        '新增代码
        Tables("业务类型").AddNew
    End Sub


    ''' <summary>
    ''' Shows totals for the year chosen in ComboBox1 from DataTables("案件信息"), whereas
    ''' Form1_OnLoad_5 and 统计_统计_Click fetch rows through GetOuterDataTable. It shows the case
    ''' count, 标的额, 代理费 and 扣除税费 in yuan, plus the fee after the tax deduction.
    ''' </summary>
    Public Sub 分析1_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim Dtables As DataTable
        Dim ZongLde As Double
        Dim Sday As Date
        Dim Eday As Date
        Dim 年份 As String
        Dim Kbdes As Double
        Dim i As Integer
        Dim 标的额, 扣除税费 As Double

        Dtables = DataTables("案件信息")

        '计算时间段
        年份 = e.Form.Controls("ComboBox1").text
        ' The year text is converted into an integer by New Date. Both bounds are used inclusively
        ' in the filters below.
        Sday = New Date(年份, 1, 1)
        Eday = New Date(年份, 12, 31)

        i = Dtables.Compute("Count(案件名称)", "受理日期>=#" & Sday & "# and 受理日期<=#" & Eday & "#")
        e.Form.Controls("Label7").text = i & "件"

        标的额 = Val(Dtables.Compute("Sum(标的额)", "受理日期>=#" & Sday & "# and 受理日期<=#" & Eday & "#").ToString)
        e.Form.Controls("Label8").text = 标的额 & "元"

        ZongLde = Val(Dtables.Compute("Sum(代理费)", "受理日期>=#" & Sday & "# and 受理日期<=#" & Eday & "#").ToString)
        e.Form.Controls("Label9").text = ZongLde & "元"

        扣除税费 = Val(Dtables.Compute("Sum(扣除税费)", "受理日期>=#" & Sday & "# and 受理日期<=#" & Eday & "#").ToString)
        e.Form.Controls("Label10").text = 扣除税费 & "元"

        ' The net figure is the fee minus the deduction. For example, 50000 − 3000 shows 47000元.
        Kbdes = ZongLde - 扣除税费
        e.Form.Controls("Label11").text = Kbdes & "元"

    End Sub

    ''' <summary>
    ''' Shows this machine's ComputerId. Button2_Click_6 accepts a machine registration code only
    ''' when it decrypts to this same value.
    ''' </summary>
    Public Sub Form1_OnLoad_8(ByVal e As Foxtable.FormEventArgs)
        e.Form.Controls("TextBox1").Value = ComputerId
    End Sub

    ''' <summary>
    ''' Fills ComboBox1 with the list returned by GetUPath. Then TextBox3 shows what GetUID returns
    ''' for the selected entry. The first item is selected only the first time the list is
    ''' non-empty; later activations keep the user's selection. An empty list makes TextBox3 show a
    ''' message instead.
    ''' </summary>
    Public Sub 登录_Form_OnActive(ByVal e As Foxtable.FormEventArgs)
        Dim drvlist As String
        Dim cmbbox1 As WinForm.ComboBox
        Dim txtbox1 As WinForm.TextBox

        cmbbox1 = e.Form.Controls("ComboBox1")
        txtbox1 = e.Form.Controls("TextBox3")
        drvlist = Functions.Execute("GetUPath", "")
        If drvlist <> "" Then
            cmbbox1.ComboList = drvlist
            ' logined is module-level, so after the first selection every later activation skips
            ' the reset to index 0.
            If logined = False Then
                cmbbox1.SelectedIndex = 0
                logined = True
            End If

            txtbox1.Value = Functions.Execute("GetUID", cmbbox1.Value)
        Else
            txtbox1.Value = "未检测到U盘!"
        End If
    End Sub

    Public Sub Button5_Click(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Rolls back the current 商标信息 row before closing.
    ''' </summary>
    Public Sub Button3_Click_2(ByVal e As Foxtable.ControlEventArgs)
        Tables("商标信息").Current.Reject()
        e.Form.Close()

    End Sub

    Public Sub Button7_Click_2(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Deletes the current 事务类型 row without confirmation and saves the table.
    ''' </summary>
    Public Sub 事务类型_删除_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim table As Table
        table = Tables("事务类型")
        If Not table.Current Is Nothing Then
            table.Current.Delete()
            DataTables("事务类型").Save()
        End If
    End Sub

    ''' <summary>
    ''' Reloads 咨询记录 for the picker range, filtering on 咨询时间, and sorts it newest first.
    ''' </summary>
    Public Sub Form1_OnLoad_9(ByVal e As Foxtable.ControlEventArgs)
        Dim StartDate As Date, EndDate As Date
        StartDate = e.Form.Controls("DateTimePicker1").value
        EndDate = e.Form.Controls("DateTimePicker2").value
        DataTables("咨询记录").LoadFilter = "咨询时间>=#" & StartDate & "# and 咨询时间<=#" & EndDate & "#"
        DataTables("咨询记录").Load()
        Tables("咨询记录").Sort = "咨询时间 DESC"
    End Sub

    ''' <summary>
    ''' Copies the detail steps of the current workflow template into the current case's progress
    ''' rows. It reads 模板明细 rows whose 模板ID equals the template's _Identify, in _Identify order, and
    ''' adds one 案件进展 child row per step with the step text. The new rows are not saved here; the
    ''' message asks the user to edit and then save.
    ''' </summary>
    Public Sub 使用工作流程_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim mytab As DataTable
        Dim sqlCmd As SQLCommand
        Dim tmpid As Integer
        Dim rw As DataRow
        '选择工作流程节点作为案件进展
        Dim table = Tables("工作流程模板")
        ' With no current template, tmpid keeps its default 0, and the query asks for 模板ID=0.
        If Not table.Current Is Nothing Then
            tmpid = table.Current("_Identify")
        End If

        sqlCmd = New SQLCommand
        sqlCmd.ConnectionName = "sqldb"

        sqlCmd.CommandText = "select * from {模板明细} where 模板ID=" & tmpid & " order by [_Identify]"

        mytab = sqlCmd.ExecuteReader()
        If mytab.DataRows.Count > 0 Then
            For Each rw In mytab.DataRows
                ' AddNew makes the new row current, which is why the next line writes through
                ' Current.
                Tables("案件信息.案件进展").AddNew()
                Tables("案件信息.案件进展").Current("案件进展") = rw("流程节点")
            Next
            MessageBox.Show("导入成功,可以进行编辑,保存!")
            e.Form.Close()

        Else
            MessageBox.Show("该模板没有流程节点,无法导入!")
        End If

    End Sub

    '机构删除按钮
    Public Sub Button10_Click_2(ByVal e As Foxtable.ControlEventArgs)
        Dim Table As Table
        Table = Tables("公司机构")
        If Not Table.Current Is Nothing Then
            Table.Current.Delete()
            DataTables("公司机构").Save()
        End If
    End Sub

    ''' <summary>
    ''' Builds TreeView1 from 法规库分类 with 上级 at level 0 and 名称 below. It puts a "显示所有行" node first
    ''' and filters 案例法规库 so that only rows with a null _Identify match at the start.
    ''' </summary>
    Public Sub Form1_OnLoad_10(ByVal e As Foxtable.FormEventArgs)
        '加载时构建树
        Dim treeview2 As WinForm.TreeView

        treeview2 = e.Form.Controls("TreeView1")
        treeview2.BuildTree("法规库分类", "上级|名称")
        ' salestareeview1_nodeclick exits early for this node, so clicking it leaves the current
        ' filter unchanged.
        treeview2.Nodes.Insert("显示所有行", 0)
        Tables("案例法规库").Filter = "[_Identify] is null"
    End Sub

    Public Sub Button5_Click_3(ByVal e As Foxtable.ControlEventArgs)
        Forms("冲突检索").Open()
    End Sub

    ''' <summary>
    ''' Asks Yes/No first, then deletes the current 商标信息 row and saves immediately.
    ''' </summary>
    Public Sub Button3_Click_3(ByVal e As Foxtable.ControlEventArgs)
        Dim Table As Table
        Dim result As System.Windows.Forms.DialogResult

        result = System.Windows.Forms.MessageBox.Show("确定要删除当前数据?" _
                , "提示", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
        If result = System.Windows.Forms.DialogResult.Yes Then
            Table = Tables("商标信息")
            If Not Table.Current Is Nothing Then
                Table.Current.Delete()
                Tables("商标信息").Save()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the ticked menu nodes as the current group's permissions. Each checked node below
    ''' level 0 is stored as "parent|child", and the entries are joined by commas. The result goes
    ''' into qx of the current 分组管理_Table1 row before DataTables("groups") is saved.
    ''' </summary>
    Public Sub Button4_Click_12(ByVal e As Foxtable.ControlEventArgs)
        Dim treeview1 As WinForm.TreeView
        Dim barr, barr1 As String

        treeview1 = e.Form.Controls("TreeView1")  ' 可控件名字

        '*********************************************

        For Each tn As WinForm.TreeNode In treeview1.AllNodes
            If tn.Checked = True AndAlso tn.Level <> 0 Then
                ' For example, ticking b and c under menu a gives "a|b,a|c,". The trailing comma
                ' is removed below.
                barr1 = tn.ParentNode.Name & "|" & tn.Name & ","
                barr = barr & barr1
            End If
        Next
        '删除最后的,
        If barr <> "" Then
            ' An empty selection leaves barr as Nothing, which is then written to qx.
            barr = barr.Substring(0, barr.Length - 1)
        End If
        Tables("分组管理_Table1").Current("qx") = barr
        DataTables("groups").Save()
        MessageBox.Show("分组【" & Tables("分组管理_Table1").Current("gname") & "】的权限授权成功!")
    End Sub

    Public Sub Button2_Click_3(ByVal e As Foxtable.ControlEventArgs)
        Forms("合同库").Open()
    End Sub

    ''' <summary>
    ''' Builds TreeView1 from the menu table with groups at level 0 and mname below, and hides the
    ''' qx column that Button4_Click_12 fills from this tree.
    ''' </summary>
    Public Sub Form1_OnLoad_11(ByVal e As Foxtable.FormEventArgs)
        Dim treeview1 As WinForm.TreeView


        treeview1 = e.Form.Controls("TreeView1")
        treeview1.BuildTree("menu", "groups|mname")
        Tables("分组管理_Table1").Cols("qx").Visible = False

    End Sub

    '删除用户
    Public Sub Button4_Click_13(ByVal e As Foxtable.ControlEventArgs)
        Dim treeview1 As WinForm.TreeView
        Dim mynode1 As WinForm.TreeNode
        Dim mysqlcmd As SQLCommand
        Dim username, tname As String

        treeview1 = e.Form.Controls("TreeView1")
        mynode1 = treeview1.SelectedNode

        '****************************
        If mynode1 Is Nothing Then
            MessageBox.Show("请选择用户!")
            Exit Sub
        End If
        ' Level 0 nodes are groups, so selecting a group ends the handler silently.
        If treeview1.SelectedNode.Level <= 0 Then
            Exit Sub
        End If
        '*************************
        username = treeview1.SelectedNode.Text
        If username = "admin" Then
            MessageBox.Show("管理员账号不允许删除!")
            Exit Sub
        End If
        tname = treeview1.SelectedNode.ParentNode.Text
        mysqlcmd = New SQLCommand
        mysqlcmd.ConnectionName = "sqldb"
        mysqlcmd.CommandText = "Delete From {Users} Where [Name] = '" & Replace(username, "'", "''") & "' and [Group]='" & Replace(tname, "'", "''") & "'"

        mysqlcmd.ExecuteNonQuery()
        '更新用户列表
        treeview1.SelectedNode.Delete()
    End Sub

    Public Sub Form1_OnLoad_12(ByVal e As Foxtable.FormEventArgs)
        DataTables("未完成阶段").Load()
    End Sub

    Public Sub Button5_Click_4(ByVal e As Foxtable.ControlEventArgs)
        Forms("增加用户").Open()
    End Sub

    ''' <summary>
    ''' Prepares 更改用户 before opening it: the title becomes "更改用户-" plus the selected user name, and
    ''' TextBox1 gets the group. Button1_Click_24 reads both to find the row to update, so they must
    ''' be set before Open.
    ''' </summary>
    Public Sub Button7_Click_3(ByVal e As Foxtable.ControlEventArgs)
        Dim treeview1 As WinForm.TreeView
        Dim mynode As WinForm.TreeNode

        treeview1 = e.Form.Controls("TreeView1")
        mynode = treeview1.SelectedNode

        '****************************
        If mynode Is Nothing Then
            MessageBox.Show("请选择用户!")
            Exit Sub
        End If
        If treeview1.SelectedNode.Level <= 0 Then
            Exit Sub
        End If
        '*************************
        Forms("更改用户").Text = "更改用户-" & mynode.Text
        Forms("更改用户").Controls("TextBox1").Text = mynode.ParentNode.Text
        Forms("更改用户").Open()
    End Sub

    Public Sub Button1_Click_18(ByVal e As Foxtable.ControlEventArgs)
        Tables("部门").AddNew()

    End Sub

    ''' <summary>
    ''' Requires 商标名称 and 商标分类 on the current 商标信息 row, in that order. It then saves and closes.
    ''' </summary>
    Public Sub Button1_Click_19(ByVal e As Foxtable.ControlEventArgs)
        Dim 商标名称 As String
        Dim 商标分类 As String

        商标名称 = Tables("商标信息").Current("商标名称")
        商标分类 = Tables("商标信息").Current("商标分类")

        If 商标名称 = "" Then
            MessageBox.Show("请输入【商标名称】")
            Exit Sub
        End If

        If 商标分类 = "" Then
            MessageBox.Show("请输入【商标分类】")
            Exit Sub
        End If

        Tables("商标信息").Current.Save()
        MessageBox.Show("保存成功!")
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Rolls back the current 案例法规库 row and closes.
    ''' </summary>
    Public Sub Button2_Click_4(ByVal e As Foxtable.ControlEventArgs)
        Tables("案例法规库").Current.Reject()
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Deletes the current 案件进展 child row and saves DataTables("案件进展"), which writes every pending
    ''' change in that table, not only this deletion.
    ''' </summary>
    Public Sub Button6_Click_3(ByVal e As Foxtable.ControlEventArgs)
        Dim table As Table

        table = Tables("案件信息.案件进展")
        If Not table.Current Is Nothing Then
            table.Current.Delete()
            DataTables("案件进展").Save()
            MessageBox.Show("案件进展已删除!")
        End If
    End Sub

    Public Sub Button4_Click_14(ByVal e As Foxtable.FormEventArgs)
        Syscmd.Project.Exit()
    End Sub

    Public Sub Button7_Click_4(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    Public Sub Form1_OnLoad_13(ByVal e As Foxtable.FormEventArgs)
        DataTables("冻结信息").Load()
    End Sub

    ''' <summary>
    ''' Groups the cases of the year in NumericComboBox2, fetched through GetOuterDataTable, by
    ''' 案由分类, counting 当事人 into a 数量 column. The result is drawn as a bar chart in Chart4 labelled
    ''' with each count.
    ''' </summary>
    Public Sub Button5_Click_5(ByVal e As Foxtable.ControlEventArgs)
        Dim table As Table
        Dim builder As GroupTableBuilder
        Dim SQL As String
        Dim year As Integer
        Dim DT As DataTable
        Dim ChartX As WinForm.Chart
        Dim series As WinForm.ChartSeries

        year = e.Form.Controls("NumericComboBox2").value '统计年份
        SQL = "select * from 案件信息 where Year(受理日期)=" & year
        DT = Functions.Execute("GetOuterDataTable", "sqldb", SQL)
        builder = New GroupTableBuilder("统计表1", DT)
        builder.Groups.AddDef("案由分类")
        ' AggregateEnum.Count counts rows per cause, and the result column is named 数量 so the
        ' chart can bind to it.
        builder.Totals.AddDef("当事人", AggregateEnum.Count, "数量", False)
        builder.Build()
        table = Tables("统计表1")

        ChartX = e.Form.Controls("Chart4")
        ChartX.DataSource = "统计表1"
        ChartX.HeaderText = "案由分析"
        ChartX.ChartType = ChartTypeEnum.Bar
        ChartX.SeriesList.Clear()
        series = ChartX.SeriesList.Add
        series.X.DataField = "案由分类"
        series.Y.DataField = "数量"
        series.DataLabelText = "{#YVAL}"
        ChartX.VisualEffect = True
    End Sub

    ''' <summary>
    ''' Rolls back the current 发票记录 row before closing.
    ''' </summary>
    Public Sub Button3_Click_4(ByVal e As Foxtable.ControlEventArgs)
        Tables("发票记录").Current.Reject()
        e.Form.Close()
    End Sub


    Public Sub Button11_Click(ByVal e As Foxtable.ControlEventArgs)
        Tables("法律培训").Current.Reject()
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Shows the current 顾问单位 name and sets the range to the first day of this year through today.
    ''' Form1_OnLoad_17 reads this kind of picker range for its statistics.
    ''' </summary>
    Public Sub Form1_OnLoad_14(ByVal e As Foxtable.FormEventArgs)
        e.Form.Controls("Label1").text = "顾问律所:  " & Tables("顾问单位").Current("单位名称")
        e.Form.Controls("DateTimePicker1").value = New Date(Date.Today.Year, 1, 1)
        e.Form.Controls("DateTimePicker2").value = Date.Today
    End Sub

    ''' <summary>
    ''' Cancels the form's activation unless the current 律师信息 row is an unsaved new row. This form
    ''' therefore only comes up for a record that is still being created.
    ''' </summary>
    Public Sub Form1_OnBeforeActive(ByVal e As Foxtable.FormEventArgs)
        If Tables("律师信息").Current.DataRow.RowState <> DataRowState.Added Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Adds a group row and unchecks every node, so the new group starts with no permissions shown.
    ''' Expanding the tree shows all nodes for ticking.
    ''' </summary>
    Public Sub Old_Button1_Click_15(ByVal e As Foxtable.ControlEventArgs)
        '分组新增
        Dim treeview1 As WinForm.TreeView

        Tables("分组管理_Table1").AddNew()

        treeview1 = e.Form.Controls("TreeView1")
        For Each tn As WinForm.TreeNode In treeview1.AllNodes
            tn.Checked = False
        Next

        treeview1.ExpandAll() '展开所有节点
    End Sub

    ''' <summary>
    ''' Deletes the current group row. The built-in 管理员 group is refused, as is any group that still
    ''' has users in the Users table. The deletion is made in memory and is not saved in this
    ''' handler.
    ''' </summary>
    Public Sub BtnDeleteGroup_Click(ByVal e As Foxtable.ControlEventArgs)

        Dim delgrop As String
        Dim sqlCmd As SQLCommand

        delgrop = Tables("分组管理_Table1").Current("gname")
        If delgrop = "管理员" Then
            MessageBox.Show("管理员组为系统内置分组,不允许删除!")
            Exit Sub
        End If

        sqlCmd = New SQLCommand
        sqlCmd.ConnectionName = "sqldb"

        sqlCmd.CommandText = "select count(*) from [Users] where [Group]='" & Replace(delgrop, "'", "''") & "'"

        ' ExecuteScalar returns the count. Any value above 0 means the group still has users.
        If sqlCmd.ExecuteScalar() > 0 Then
            MessageBox.Show("此分组下存在用户,不允许删除!")
            Exit Sub
        End If

        Tables("分组管理_Table1").Current.Delete()

    End Sub

    ''' <summary>
    ''' Builds TreeView1 from 案由分类 with four levels, 一级 to 四级. Button8_Click maps node levels 1 to 3
    ''' onto these columns.
    ''' </summary>
    Public Sub 法律培训_Load(ByVal e As Foxtable.FormEventArgs)
        Dim treeview1 As WinForm.TreeView
        treeview1 = e.Form.Controls("TreeView1")
        treeview1.BuildTree("案由分类", "一级|二级|三级|四级")
    End Sub

    ''' <summary>
    ''' Rolls back the current 授权信息 row before closing.
    ''' </summary>
    Public Sub 授权信息_取消_Click(ByVal e As Foxtable.ControlEventArgs)
        Tables("授权信息").Current.Reject()
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Each activation navigates the form's web browser again. The base control is reached through
    ''' late binding so its script-error suppression can be turned on before navigating.
    ''' </summary>
    Public Sub UserMain_Activated(ByVal e As Foxtable.FormEventArgs)
        Dim webbrowser1 As Object
        webbrowser1 = e.Form.Controls("webbrowser1").basecontrol

        webbrowser1.ScriptErrorsSuppressed = True
        webbrowser1.navigate("https://partner.fatianshi.cn?source=<partner-id>")
    End Sub

    Public Sub Button5_Click_6(ByVal e As Foxtable.ControlEventArgs)
        Tables("受理机关").AddNew()
    End Sub

    Public Sub Button6_Click_4(ByVal e As Foxtable.ControlEventArgs)
        Tables("案件信息.对方当事人").AddNew()
    End Sub

    ''' <summary>
    ''' Stores the visible column widths of 案件信息 as text in setcol.txt under the project path,
    ''' overwriting the earlier file.
    ''' </summary>
    Public Sub Button1_Click_20(ByVal e As Foxtable.ControlEventArgs)
        Dim colwidth As String
        colwidth = Tables("案件信息").GetColVisibleWidth()
        FileSys.WriteAllText(ProjectPath + "setcol.txt", colwidth)
        MessageBox.Show("列位置已保存!")
    End Sub

    Public Sub Button6_Click_5(ByVal e As Foxtable.ControlEventArgs)
        Tables("公司机构").AddNew()
    End Sub

    Public Sub 案件导出_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim dlg As New SaveFileDialog
        dlg.Filter = "Excel文件|*.xls"
        If dlg.ShowDialog = DialogResult.OK Then
            Dim exp As New Exporter()
            exp.Format = "Excel"
            exp.SourceTableName = "案件信息"
            exp.FilePath = dlg.FileName
            exp.Export()
        End If
    End Sub

    ''' <summary>
    ''' After a Yes confirmation and a folder choice, it copies lawfare.mdb from that folder over
    ''' the project's lawfare.mdb. The overwrite flag is True. The file in the chosen folder must be
    ''' named exactly lawfare.mdb, as Button6_Click_9 writes it.
    ''' </summary>
    Public Sub Button6_Click_6(ByVal e As Foxtable.ControlEventArgs)
        Dim result As System.Windows.Forms.DialogResult

        result = System.Windows.Forms.MessageBox.Show("还原数据将使用备份覆盖现有数据库,是否确认?" _
                , "提示", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
        If result = System.Windows.Forms.DialogResult.Yes Then
            Dim d As New System.Windows.Forms.FolderBrowserDialog
            d.Description = "选择备份文件存放的文件夹"
            If d.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                FileSys.CopyFile(System.IO.Path.Combine(d.SelectedPath, "lawfare.mdb"), ProjectPath + "lawfare.mdb", True)
                MessageBox.Show("还原完成!")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows the user name from the first 用户 row, the row that registration and password changes
    ''' also use.
    ''' </summary>
    Public Sub Button3_Click_5(ByVal e As Foxtable.FormEventArgs)
        Dim rw As Row
        rw = Tables("用户").Rows(0)
        e.Form.Controls("TextBox1").Text = rw("用户名")

    End Sub

    ''' <summary>
    ''' Deletes the current 部门 row without confirmation and saves the table.
    ''' </summary>
    Public Sub Button4_Click_15(ByVal e As Foxtable.ControlEventArgs)
        Dim table As Table
        table = Tables("部门")
        If Not table.Current Is Nothing Then
            table.Current.Delete()
            DataTables("部门").Save()
        End If

    End Sub

    Public Sub Button12_Click_1(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Changes the password in the first 用户 row. The typed old password is encrypted and compared
    ''' with the stored value, the two new entries must match, and the new password is stored
    ''' encrypted. A wrong old password or a mismatch stops without changing anything.
    ''' </summary>
    Public Sub Button4_Click_16(ByVal e As Foxtable.ControlEventArgs)
        Dim olpass, newpass, enewpass As String
        Dim rw As Row

        olpass = e.Form.Controls("TextBox1").text
        newpass = e.Form.Controls("TextBox2").text
        enewpass = e.Form.Controls("TextBox3").text

        rw = Tables("用户").Rows(0)  '保存信息行

        olpass = EncryptText(olpass, "<encryption-key>", "<encryption-key>")

        ' Both sides are in encrypted form, the same form Button9_Click_1 stores, so the
        ' comparison needs no decryption.
        If Not olpass = rw("密码") Then
            MessageBox.Show("原密码错误,请重新输入!")
            Exit Sub
        End If
        If newpass <> enewpass Then
            MessageBox.Show("两次输入的密码不一样,请重新输入!")
            Exit Sub
        End If
        newpass = EncryptText(newpass, "<encryption-key>", "<encryption-key>")
        rw("密码") = newpass
        rw.Save()
        MessageBox.Show("修改密码成功!")
        e.Form.Close()
    End Sub

    Public Sub Button7_Click_5(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    Public Sub 顾问报表_打开_Click(ByVal e As Foxtable.ControlEventArgs)
        Forms("顾问报表").Open()
    End Sub

    ''' <summary>
    ''' Adds a 律师信息 row first, so the 律师编辑 form opens with a new row current.
    ''' </summary>
    Public Sub 律师信息_新增2_Click(ByVal e As Foxtable.ControlEventArgs)
        Tables("律师信息").AddNew()
        Forms("律师编辑").Open()
    End Sub

    ''' <summary>
    ''' Same header-plus-rows export as 顾问合同导出_Click, applied to 顾问报表_Table2.
    ''' </summary>
    Public Sub Button1_Click_21(ByVal e As Foxtable.ControlEventArgs)
        Dim dlg As New SaveFileDialog
        dlg.Filter = "Excel文件|*.xls"
        If dlg.ShowDialog = DialogResult.OK Then
            Dim table As Table
            Dim book As New Foxtable.XLS.Book
            Dim Sheet As Foxtable.XLS.Sheet = book.Sheets(0)

            table = Tables("顾问报表_Table2")

            '输出列名
            For c As Integer = 0 To table.Cols.Count - 1
                Sheet(0, c).Value = table.Cols(c).Caption
            Next

            '输出数据
            For r As Integer = 0 To table.Rows.Count - 1
                For c As Integer = 0 To table.Cols.Count - 1
                    Sheet(r + 1, c).Value = table.Rows(r)(c)
                Next
            Next

            book.Save(dlg.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Refuses to save 受理机关 while any row has a blank 名称.
    ''' </summary>
    Public Sub Button4_Click_17(ByVal e As Foxtable.ControlEventArgs)
        Dim row As DataRow
        For Each row In DataTables("受理机关").DataRows
            If row("名称") = "" Then
                MessageBox.Show("名称不允许为空!")
                Exit Sub
            End If
        Next
        DataTables("受理机关").Save()
        MessageBox.Show("保存成功!")
    End Sub

    ''' <summary>
    ''' Fills the drop-down list of the 公司层级 column in 公司机构 from the 公司层级 column of the 公司层级 table.
    ''' Levels added later appear only after this form loads again.
    ''' </summary>
    Public Sub 公司机构_Form_Load(ByVal e As Foxtable.FormEventArgs)
        Tables("公司机构").Cols("公司层级").ComboList = DataTables("公司层级").GetComboListString("公司层级")
    End Sub

    ''' <summary>
    ''' Jumps to the first row, but only while the current 律师信息 row is an unsaved new row.
    ''' </summary>
    Public Sub Button6_Click_7(ByVal e As Foxtable.ControlEventArgs)
        Dim Table As Table
        Table = Tables("律师信息")
        If Not Table.Current Is Nothing AndAlso Table.Current.DataRow.RowState = DataRowState.Added Then
            Table.Position = 0
        End If
    End Sub

    Public Sub Button6_Click_8(ByVal e As Foxtable.ControlEventArgs)
        '分组管理代码
        Forms("分组管理").Open()
    End Sub

    ''' <summary>
    ''' Reloads 商标信息 keeping only rows whose 商标名称 contains the TextBox1 text. A blank box leaves
    ''' LoadFilter set to Nothing.
    ''' </summary>
    Public Sub 商标信息_搜索_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim mywhere1 As String = e.Form.Controls("TextBox1").text
        Dim mywherestr As String

        If mywhere1 <> "" Then
            mywherestr = mywherestr & " " & "商标名称" & " Like '%" & Replace(mywhere1, "'", "''") & "%'"
        End If
        DataTables("商标信息").LoadFilter = mywherestr
        DataTables("商标信息").Load()
    End Sub

    ''' <summary>
    ''' Exports the whole 法律培训 table to the chosen .xls file.
    ''' </summary>
    Public Sub Button5_Click_7(ByVal e As Foxtable.ControlEventArgs)
        Dim dlg As New SaveFileDialog
        dlg.Filter = "Excel文件|*.xls"
        If dlg.ShowDialog = DialogResult.OK Then
            Dim exp As New Exporter()
            exp.Format = "Excel"
            exp.SourceTableName = "法律培训"
            exp.FilePath = dlg.FileName
            exp.Export()
        End If
    End Sub

    Public Sub Button7_Click_6(ByVal e As Foxtable.ControlEventArgs)
        Forms("流程模板").Open()
    End Sub

    ''' <summary>
    ''' Builds the same four-level 案由分类 tree as 法律培训_Load, for use with Button8_Click.
    ''' </summary>
    Public Sub Form1_OnLoad_15(ByVal e As Foxtable.FormEventArgs)
        Dim treeview1 As WinForm.TreeView
        treeview1 = e.Form.Controls("TreeView1")
        treeview1.BuildTree("案由分类", "一级|二级|三级|四级")
    End Sub

    ''' <summary>
    ''' Refuses to save 公司层级 while any row has a blank 公司层级 value.
    ''' </summary>
    Public Sub 公司层级_保存_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim row As DataRow
        For Each row In DataTables("公司层级").DataRows
            If row("公司层级") = "" Then
                MessageBox.Show("名称不允许为空!")
                Exit Sub
            End If
        Next
        DataTables("公司层级").Save()
        MessageBox.Show("保存成功!")
    End Sub

    ''' <summary>
    ''' Builds a cross table from 案件信息 on sqldb. Each 主办律师 becomes a row, with columns by year and
    ''' month of 受理日期. Cells sum 代理费, and both total directions are on. Only dates inside the picker
    ''' range are used. The data source is bound to 案件收入_Table1.
    ''' </summary>
    Public Sub Button5_Click_8(ByVal e As Foxtable.ControlEventArgs)
        Dim builder As SQlCrossTableBuilder
        Dim kais As DateTime = e.Form.Controls("DateTimePicker1").value
        Dim jies As DateTime = e.Form.Controls("DateTimePicker2").value

        builder = New SQlCrossTableBuilder("统计表1", "案件信息")
        builder.ConnectionName = "sqldb"

        builder.HGroups.AddDef("主办律师")
        builder.VGroups.AddDef("受理日期", DateGroupEnum.Year, "{0}年")
        builder.VGroups.AddDef("受理日期", "{0}月")
        builder.Totals.AddDef("代理费", False)
        builder.HorizontalTotal = True
        builder.VerticalTotal = True
        builder.Filter = "受理日期>=#" & kais & "# and 受理日期<=#" & jies & "#"

        Tables("案件收入_Table1").DataSource = builder.BuildDataSource()
    End Sub

    ''' <summary>
    ''' Keeps the two amount boxes consistent with the chosen direction. 收入 enables only
    ''' NumericComboBox1 and zeroes 支出金额; 支出 does the reverse. Other values change nothing.
    ''' 收支_保存_Click then checks only the amount matching the direction.
    ''' </summary>
    Public Sub ComboBox_1_SelectionChangeCommitted(ByVal e As Foxtable.ControlEventArgs)
        Dim combo1 As WinForm.ComboBox
        Dim selecttext As String

        combo1 = e.Form.Controls("ComboBox1")
        selecttext = combo1.SelectedValue
        If selecttext = "收入" Then
            e.Form.Controls("NumericComboBox1").Enabled = True
            e.Form.Controls("NumericComboBox2").Enabled = False
            Tables("收支记录").Current("支出金额") = 0
        ElseIf selecttext = "支出" Then
            e.Form.Controls("NumericComboBox1").Enabled = False
            e.Form.Controls("NumericComboBox2").Enabled = True
            Tables("收支记录").Current("收入金额") = "0"
        End If
    End Sub

    ''' <summary>
    ''' Picks a category from the 法规库分类 tree built as "上级|名称". Only level 1 nodes copy their 名称 into
    ''' 分类 of the current 案例法规库 row and close the drop-down.
    ''' </summary>
    Public Sub Button7_Click_7(ByVal e As Foxtable.TreeViewEventArgs)
        If e.Node.Level = 1 Then
            Dim current As Row
            Dim row As DataRow
            current = Tables("案例法规库").Current
            row = e.Node.DataRow
            current("分类") = row("名称")
            e.Form.DropDownBox.Value = current("分类")
            '激活收缩..
            e.Form.DropDownBox.CloseDropdown()
        End If
    End Sub

    ''' <summary>
    ''' Loads the 未完成工作 table when the form opens.
    ''' </summary>
    Public Sub 近期未完成工作_Form_OnLoad(ByVal e As Foxtable.FormEventArgs)
        DataTables("未完成工作").Load()
    End Sub

    ''' <summary>
    ''' Same load pattern as UserInit: the range runs from the first day of this year to today, and
    ''' 收支记录 is sorted newest first.
    ''' </summary>
    Public Sub 收支搜索_Form_Load(ByVal e As Foxtable.FormEventArgs)
        Dim StartDate As Date, EndDate As Date
        '计算时间段
        e.Form.Controls("DateTimePicker1").value = New Date(Date.Today.Year, 1, 1)
        e.Form.Controls("DateTimePicker2").value = Date.Today
        StartDate = e.Form.Controls("DateTimePicker1").value
        EndDate = e.Form.Controls("DateTimePicker2").value

        DataTables("收支记录").LoadFilter = "发生日期>=#" & StartDate & "# and 发生日期<=#" & EndDate & "#"
        DataTables("收支记录").Load()
        Tables("收支记录").Sort = "发生日期 DESC"
    End Sub

    ''' <summary>
    ''' Deletes the current 案例法规库 child row and saves DataTables("案例法规库"), which writes every
    ''' pending change in that table.
    ''' </summary>
    Public Sub Button1_Click_22(ByVal e As Foxtable.ControlEventArgs)
        Dim row As Row
        row = Tables("案件信息.案例法规库").Current
        If Not row Is Nothing Then
            row.Delete()
            DataTables("案例法规库").Save()
            MessageBox.Show("案例法规已删除!")
        End If
    End Sub


    ''' <summary>
    ''' Deletes the current 业务类型 row without confirmation and saves the table.
    ''' </summary>
    Public Sub 业务新增_删除_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim table As Table
        table = Tables("业务类型")
        If Not table.Current Is Nothing Then
            table.Current.Delete()
            DataTables("业务类型").Save()
        End If
    End Sub

    ''' <summary>
    ''' Adds a new 顾问合同 row under the current 顾问单位 as soon as the form loads.
    ''' </summary>
    Public Sub Form1_OnLoad_16(ByVal e As Foxtable.ControlEventArgs)
        Tables("顾问单位.顾问合同").AddNew()
    End Sub

    ''' <summary>
    ''' Finds cases where the keyword appears in either 当事人 or 对方当事人 and shows them in 冲突检索_Table1.
    ''' 扩展1 is returned under the alias 案件状态, the same column 保存_律所信息_Click filters as case status.
    ''' A blank keyword does nothing.
    ''' </summary>
    Public Sub 冲突检索_查询_Click(ByVal e As Foxtable.ControlEventArgs)
        '冲突检索

        Dim mykey As String
        Dim mysqlself As SQLCommand
        Dim mytab As DataTable
        mykey = e.Form.Controls("TextBox1").text

        If mykey <> "" Then
            mysqlself = New SQLCommand
            mysqlself.ConnectionName = "sqldb"

            mysqlself.CommandText = "select 案号,案件名称,当事人,对方当事人,主办律师,立案时间,扩展1 as 案件状态 from 案件信息 where 对方当事人 like '%" & Replace(mykey, "'", "''") & "%' or 当事人 like '%" & Replace(mykey, "'", "''") & "%'"

            mytab = mysqlself.ExecuteReader()
            If Not mytab Is Nothing Then
                Tables("冲突检索_Table1").DataSource = mytab
            End If

        End If


    End Sub

    ''' <summary>
    ''' The template row is saved before its detail rows. Each detail's 模板ID refers to the
    ''' template's _Identify, as the query in 使用工作流程_Click shows.
    ''' </summary>
    Public Sub 工作_保存_Click(ByVal e As Foxtable.ControlEventArgs)
        Tables("工作流程模板").Current.Save()
        DataTables("模板明细").Save()
        e.Form.Close()
    End Sub


    ''' <summary>
    ''' Produces the advisory-client statistics for the current 顾问单位 and the picker range: labels
    ''' for hours, total fee and hourly rate, a monthly bar chart, two pie charts by 事务类型 and by
    ''' 业务类型, and two cross tables for 顾问报表_Table1 and 顾问报表_Table2. 工作时长 is stored in minutes (see
    ''' Button1_Click_13), so every hour figure divides by 60.
    ''' </summary>
    Public Sub Form1_OnLoad_17(ByVal e As Foxtable.ControlEventArgs)
        '初始化图表
        Dim Builder As SQlCrossTableBuilder
        Dim Builder2 As GroupTableBuilder
        Dim Builder3 As GroupTableBuilder
        Dim Builder4 As SQlCrossTableBuilder
        Dim Chart1 As Foxtable.WinForm.Chart
        Dim kais As DateTime = e.Form.Controls("DateTimePicker1").value
        Dim jies As DateTime = e.Form.Controls("DateTimePicker2").value
        Dim allhours As Double
        Dim series As WinForm.ChartSeries
        Dim 顾问费 As Double
        Dim 收费金额 As Double
        Dim 工作时长 As Integer

        ' The end date gains one day so that records starting at any time on the end day still
        ' satisfy 开始时间 <= jies.
        jies = jies.AddDays(1)

        工作时长 = Val(Tables("顾问单位.工作记录").Compute("Sum(工作时长)", "开始时间>='" & kais & "' and 开始时间<='" & jies & "'").ToString)
        ' Minutes become hours rounded to one decimal. For example, 150 becomes 2.5.
        allhours = Round2(工作时长 / 60, 1)
        e.Form.Controls("Label4").text = "工作时长:" & allhours & "小时"

        顾问费 = Tables("顾问单位").Current("顾问费")

        收费金额 = Val(Tables("顾问单位.工作记录").Compute("Sum(收费金额)", "开始时间>='" & kais & "' and 开始时间<='" & jies & "'").ToString)
        ' The total is the fixed 顾问费 plus the summed 收费金额 of the records in range.
        e.Form.Controls("Label5").text = "总费用:" & 顾问费 + 收费金额 & "元"

        '计算
        Dim unithour As Double
        ' The hourly rate divides the total by the hours. For example, 10000 over 2.5 hours shows
        ' 4000.
        unithour = Round2((顾问费 + 收费金额) / allhours, 1)
        e.Form.Controls("Label6").text = "工时费:" & unithour & "元/小时"

        '构建辅助表
        Dim ts1 = New DataTableBuilder("统计")
        With ts1
            .AddDef("月份", GetType(Integer), 32)
            .AddDef("工作时长", GetType(Double))
        End With
        ts1.Build(False)

        Dim kyear As Integer  '开始年
        Dim firstday As Date
        Dim lastday As Date

        Dim myrow As DataRow
        kyear = kais.Year
        ' Builds twelve monthly rows for the year of the start date. Each month runs from its
        ' first day to the first day of the next month, both ends inclusive. DaysInMonth gives 28
        ' or 29 for month 2 as the year requires.
        For mym As Integer = 1 To 12
            firstday = New Date(kyear, mym, 1)
            lastday = New Date(kyear, mym, DateTime.DaysInMonth(kyear, mym))
            lastday = lastday.AddDays(1)
            myrow = DataTables("统计").AddNew
            myrow("月份") = mym
            myrow("工作时长") = Tables("顾问单位.工作记录").Compute("Sum(工作时长)", "开始时间>='" & firstday & "' and 开始时间<='" & lastday & "'")
            ' The monthly sum in minutes is turned into hours rounded to one decimal before it is
            ' plotted.
            myrow("工作时长") = Round2(myrow("工作时长") / 60, 1)
        Next

        Chart1 = e.Form.Controls("Chart1")
        Chart1.VisualEffect = True
        Chart1.HeaderText = "每月工作时长(小时)"
        Chart1.DataSource = "统计"
        Chart1.SeriesList.Clear()
        series = Chart1.SeriesList.Add
        series.X.DataField = "月份"
        series.Y.DataField = "工作时长"
        series.DataLabelText = "{#YVAL}"
        '统计表制作

        '按工作事务类型分布
        Builder2 = New GroupTableBuilder("统计表1", DataTables("工作记录"))
        Builder2.Groups.AddDef("事务类型")
        Builder2.Totals.AddDef("工作时长", False)
        ' Both pie charts keep only records whose 单位ID equals the current 顾问单位's 单位编码 and whose
        ' start falls inside the extended range.
        Builder2.Filter = "单位ID='" & Tables("顾问单位").Current("单位编码") & "' and 开始时间>='" & kais & "' and 开始时间<='" & jies & "'"
        Builder2.Build()
        Dim tabkllx As Table
        Dim hours2 As Integer
        tabkllx = Tables("统计表1")
        hours2 = Val(tabkllx.Compute("Sum(工作时长)").ToString)
        Chart1 = e.Form.Controls("Chart2")
        Chart1.VisualEffect = True
        Chart1.ChartType = ChartTypeEnum.Pie
        Chart1.SeriesList.Clear()
        For Each item As Row In tabkllx.Rows
            series = Chart1.SeriesList.Add
            series.Length = 1
            series.Text = item("事务类型") & "(" & Round2(item("工作时长") / 60, 1) & "小时)"
            series.Y(0) = item("工作时长")
            ' Each slice label is its share of all hours in range. For example, 120 of 480 minutes
            ' gives 25%.
            series.DataLabelText = Math.Round(item("工作时长") * 100 / hours2, 2) & "%"
        Next
        Chart1.LegendVisible = True
        Chart1.LegendCompass = CompassEnum.East

        '按业务类型分布
        Builder3 = New GroupTableBuilder("统计表3", DataTables("工作记录"))
        Builder3.Groups.AddDef("业务类型")
        Builder3.Totals.AddDef("工作时长", False)
        Builder3.Filter = "单位ID='" & Tables("顾问单位").Current("单位编码") & "' and 开始时间>='" & kais & "' and 开始时间<='" & jies & "'"
        Builder3.Build()
        Dim tabyewu As Table
        Dim hours3 As Integer
        tabyewu = Tables("统计表3")
        hours3 = Val(tabyewu.Compute("Sum(工作时长)").ToString)
        Chart1 = e.Form.Controls("Chart3")
        Chart1.VisualEffect = True
        Chart1.ChartType = ChartTypeEnum.Pie
        Chart1.SeriesList.Clear()
        For Each item As Row In tabyewu.Rows
            series = Chart1.SeriesList.Add
            series.Length = 1
            series.Text = item("业务类型") & "(" & Round2(item("工作时长") / 60, 1) & "小时)"
            series.Y(0) = item("工作时长")
            series.DataLabelText = Math.Round(item("工作时长") * 100 / hours3, 2) & "%"
        Next
        Chart1.LegendVisible = True
        Chart1.LegendCompass = CompassEnum.East

        '报表——按事物类型
        Builder = New SQlCrossTableBuilder("统计表2", "工作记录")
        Builder.ConnectionName = "sqldb"
        '连接表 方式共有以下几种 LeftJoin：结果集包括主表的所有记录及相关联从表的相关记录；InnerJoin：只返回相关联记录；LeftIsThere：只返回主表中有对应从表的记录；LeftIsNotThere：只返回主表中没有对应从表的记录
        Builder.AddTable("工作记录", "单位ID", "顾问单位", "单位编码", JoinModeEnum.LeftJoin)

        Builder.HGroups.AddDef("事务类型")
        Builder.VGroups.AddDef("开始时间", DateGroupEnum.Year, "{0}年")
        Builder.VGroups.AddDef("开始时间", "{0}月")
        Builder.Totals.AddDef("单位ID", AggregateEnum.Count, "数量", False)
        ' Cells hold a count of records and their hours computed per record as Round(工作时长/60, 1).
        ' Column groups are year and month of 开始时间.
        Builder.Totals.AddExp("工作时长", "Round([工作时长]/60,1)", False)
        Builder.HorizontalTotal = True
        Builder.VerticalTotal = True

        Builder.Filter = "单位ID='" & Tables("顾问单位").Current("单位编码") & "' and 开始时间>='" & kais & "' and 开始时间<='" & jies & "'"

        Tables("顾问报表_Table1").DataSource = Builder.BuildDataSource()

        '****************************
        '********************************************
        Builder4 = New SQlCrossTableBuilder("统计表4", "工作记录")
        Builder4.ConnectionName = "sqldb"
        '连接表 方式共有以下几种 LeftJoin：结果集包括主表的所有记录及相关联从表的相关记录；InnerJoin：只返回相关联记录；LeftIsThere：只返回主表中有对应从表的记录；LeftIsNotThere：只返回主表中没有对应从表的记录
        Builder4.AddTable("工作记录", "单位ID", "顾问单位", "单位编码", JoinModeEnum.LeftJoin)

        Builder4.HGroups.AddDef("业务类型")
        Builder4.VGroups.AddDef("开始时间", DateGroupEnum.Year, "{0}年")
        Builder4.VGroups.AddDef("开始时间", "{0}月")
        Builder4.Totals.AddDef("单位ID", AggregateEnum.Count, "数量", False)
        Builder4.Totals.AddExp("工作时长", "Round([工作时长]/60,1)", False)
        Builder4.HorizontalTotal = True
        Builder4.VerticalTotal = True

        Builder4.Filter = "单位ID='" & Tables("顾问单位").Current("单位编码") & "' and 开始时间>='" & kais & "' and 开始时间<='" & jies & "'"

        Tables("顾问报表_Table2").DataSource = Builder4.BuildDataSource()


    End Sub

    ''' <summary>
    ''' Requires 当事人, 接待律师 and 咨询事项 on the current 咨询记录 row, checked in that order. It then saves
    ''' and closes.
    ''' </summary>
    Public Sub 搜索当事人_Click(ByVal e As Foxtable.ControlEventArgs)
        If Tables("咨询记录").Current("当事人") = "" Then
            MessageBox.Show("请输入【当事人】")
            Exit Sub
        End If

        If Tables("咨询记录").Current("接待律师") = "" Then
            MessageBox.Show("请选择【接待律师】")
            Exit Sub
        End If

        If Tables("咨询记录").Current("咨询事项") = "" Then
            MessageBox.Show("请选择【咨询事项】")
            Exit Sub
        End If

        Tables("咨询记录").Current.Save()
        MessageBox.Show("保存成功!")
        e.Form.Close()
    End Sub

    Public Sub Button2_Click_5(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()

    End Sub

    ''' <summary>
    ''' Double-clicking a level 0 company node filters 案件信息 to cases whose 当事人 equals that company's
    ''' 公司名称. The "显示所有公司" node ends the handler before any filter change. Other levels leave
    ''' searchstr as Nothing, which is then assigned to Filter.
    ''' </summary>
    Public Sub TreeView1_AfterDoubleClick_1(ByVal e As Foxtable.TreeViewEventArgs)
        Dim searchstr As String
        Dim rq As DataRow
        rq = e.Node.DataRow

        If e.Node.Text = "显示所有公司" Then Exit Sub
        Select Case e.Node.Level
            Case 0
                searchstr = "[当事人] = '" & rq("公司名称") & "'"
            Case 1

            Case Else
                '不操作 
        End Select
        Tables("案件信息").Filter = searchstr
    End Sub

    Public Sub Form1_OnLoad_18(ByVal e As Foxtable.FormEventArgs)
        DataTables("扣押信息").Load()
    End Sub

    ''' <summary>
    ''' Adds a template row first, so 模板编辑 opens with a new row current.
    ''' </summary>
    Public Sub 工作流程模板m_新增_Click(ByVal e As Foxtable.ControlEventArgs)
        Tables("工作流程模板").AddNew()

        Forms("模板编辑").Open()
    End Sub

    ''' <summary>
    ''' Adds a 事务类型 row from the case editor. It is saved by BtnSave_Click_1.
    ''' </summary>
    Public Sub 案件编辑_事务类型新增_Click(ByVal e As Foxtable.ControlEventArgs)
        Tables("事务类型").AddNew()
    End Sub

    ''' <summary>
    ''' Rolls back the current 工作记录 row of the 顾问单位 before closing.
    ''' </summary>
    Public Sub 工作记录_取消_Click(ByVal e As Foxtable.ControlEventArgs)
        Tables("顾问单位.工作记录").Current.Reject()
        e.Form.Close()

    End Sub

    ''' <summary>
    ''' Asks Yes/No first, then deletes the current 版权信息 row and saves immediately.
    ''' </summary>
    Public Sub Button1_Click_23(ByVal e As Foxtable.ControlEventArgs)
        Dim table As Table
        Dim result As System.Windows.Forms.DialogResult

        result = System.Windows.Forms.MessageBox.Show("确定要删除当前数据?" _
                , "提示", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
        If result = System.Windows.Forms.DialogResult.Yes Then
            table = Tables("版权信息")
            If Not table.Current Is Nothing Then
                table.Current.Delete()
                Tables("版权信息").Save()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the project's lawfare.mdb into the chosen folder under the same name, overwriting an
    ''' earlier backup there. Button6_Click_6 restores from that name.
    ''' </summary>
    Public Sub Button6_Click_9(ByVal e As Foxtable.ControlEventArgs)
        Dim d As New System.Windows.Forms.FolderBrowserDialog

        d.Description = "选择备份文件存放的文件夹"
        If d.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            FileSys.CopyFile(ProjectPath + "lawfare.mdb", System.IO.Path.Combine(d.SelectedPath, "lawfare.mdb"), True)
            MessageBox.Show("备份完成!")
        End If
    End Sub

    ''' <summary>
    ''' Reloads 合同信息 keeping only rows whose 合同名称 contains the TextBox1 text.
    ''' </summary>
    Public Sub Button7_Click_8(ByVal e As Foxtable.ControlEventArgs)
        Dim mywhere1 As String = e.Form.Controls("TextBox1").text
        Dim mywherestr As String

        If mywhere1 <> "" Then
            mywherestr = mywherestr & " " & "合同名称" & " Like '%" & Replace(mywhere1, "'", "''") & "%'"
        End If
        DataTables("合同信息").LoadFilter = mywherestr
        DataTables("合同信息").Load()
    End Sub

    ''' <summary>
    ''' Updates the user that Button7_Click_3 prepared. The old name is the text after the last "-"
    ''' in the form title, and the old group is in TextBox1. The duplicate-name check runs only when
    ''' the name changes. The row is matched by old name and old group, and success requires exactly
    ''' one updated row; the 用户管理 tree is then rebuilt if that form is open.
    ''' </summary>
    Public Sub Button1_Click_24(ByVal e As Foxtable.ControlEventArgs)


        Dim mysqlcmd As SQLCommand
        Dim username, oldname, tname As String
        Dim treeview2 As WinForm.TreeView
        Dim usertab As DataTable

        '****取得旧用户和组
        Dim fm As String() = e.Form.Text.Split("-"c)
        ' For a title "更改用户-x", Split gives ["更改用户", "x"], and the last element is the old name.
        oldname = fm(fm.Length - 1)

        tname = e.Form.Controls("TextBox1").text

        username = e.Form.Controls("UserName").Value
        Dim ugroup As String = e.Form.Controls("UserGroup").Value
        Dim upass As String = e.Form.Controls("PassWord").Value

        mysqlcmd = New SQLCommand

        mysqlcmd.ConnectionName = "sqldb"
        If username = "" OrElse ugroup = "" Then
            MessageBox.Show("请输入用户名和用户分组!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End If

        If username <> oldname Then
            mysqlcmd.CommandText = "Select Count(*) From {Users} Where Name = '" & Replace(username, "'", "''") & "'"
            If mysqlcmd.ExecuteScalar() > 0 Then
                MessageBox.Show("修改用户失败,存在同名用户!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Exit Sub
            End If
        End If

        '更新用户信息
        mysqlcmd.CommandText = "Update {Users} Set [Name] = '" & Replace(username, "'", "''") & "',[Group] = '" & Replace(ugroup, "'", "''")
        ' The password is always rewritten in encrypted form, even when the box is blank.
        mysqlcmd.CommandText = mysqlcmd.CommandText & "', [Password] = '" & EncryptText(upass, "<encryption-key>", "<encryption-key>") & "' Where [Name]= '" & Replace(oldname, "'", "''") & "' and [Group]='" & Replace(tname, "'", "''") & "'"

        If mysqlcmd.ExecuteNonQuery() = 1 Then
            '更新用户列表
            If Forms("用户管理").Opened = True Then
                mysqlcmd.CommandText = "SELECT  * From {Users}"
                usertab = mysqlcmd.ExecuteReader()
                treeview2 = Forms("用户管理").Controls("TreeView1")
                treeview2.BuildTree(usertab, "Group|Name")
            End If
            e.Form.Close()  '关闭账号编辑菜单!
        Else
            MessageBox.Show("更改用户失败!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If
    End Sub

    Public Sub Form1_OnLoad_19(ByVal e As Foxtable.FormEventArgs)
        Forms("提醒").Open()
    End Sub

    ''' <summary>
    ''' Reloads 律师信息 keeping rows whose 姓名 contains the TextBox1 text. A blank box clears the load
    ''' filter before reloading.
    ''' </summary>
    Public Sub 法规_取消_Click(ByVal e As Foxtable.ControlEventArgs)


        Dim mykey As String
        mykey = e.Form.Controls("TextBox1").Text

        If mykey <> "" Then
            DataTables("律师信息").LoadFilter = "姓名 like '%" & Replace(mykey, "'", "''") & "%'"
            DataTables("律师信息").Load()
        Else
            DataTables("律师信息").LoadFilter = ""
            DataTables("律师信息").Load()
        End If
    End Sub

    ''' <summary>
    ''' Refuses to save 业务类型 while any row has a blank 业务名称.
    ''' </summary>
    Public Sub 业务新增_保存_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim row As DataRow
        For Each row In DataTables("业务类型").DataRows
            If row("业务名称") = "" Then
                MessageBox.Show("名称不允许为空!")
                Exit Sub
            End If
        Next
        DataTables("业务类型").Save()
        MessageBox.Show("保存成功!")
    End Sub

    Public Sub Button8_Click_1(ByVal e As Foxtable.ControlEventArgs)
        Dim dlg As New SaveFileDialog
        dlg.Filter = "Excel文件|*.xls"
        If dlg.ShowDialog = DialogResult.OK Then
            Dim exp As New Exporter()
            exp.Format = "Excel"
            exp.SourceTableName = "合同信息"
            exp.FilePath = dlg.FileName
            exp.Export()
        End If
    End Sub

    Public Sub 版权_取消_Click(ByVal e As Foxtable.ControlEventArgs)
        Tables("版权信息").Current.Reject()
        e.Form.Close()
    End Sub

    Public Sub 公司层级_新增_Click(ByVal e As Foxtable.ControlEventArgs)
        Tables("公司层级").AddNew()
    End Sub


    ''' <summary>
    ''' Registers the first 用户 row in one of two ways. If TextBox2 has a code that decrypts to this
    ''' ComputerId, it stores the code with rtype "1". Otherwise, if TextBox4 has a code that
    ''' decrypts to the TextBox3 text followed by the user name, it stores that text as uid with
    ''' rtype "2". A code that does not match shows a message and saves nothing.
    ''' </summary>
    Public Sub Button2_Click_6(ByVal e As Foxtable.ControlEventArgs)


        Dim nameid, daystr, enstr, uidcode, checkstr As String
        Dim usertab As Row
        enstr = e.Form.Controls("TextBox2").text
        uidcode = e.Form.Controls("TextBox4").text
        daystr = e.Form.Controls("TextBox3").text
        usertab = Tables("用户").Rows(0)
        nameid = usertab("用户名")


        If enstr <> "" Then

            If DecryptText(e.Form.Controls("TextBox2").text, "<encryption-key>", "<encryption-key>") = ComputerId Then
                usertab("cid") = ComputerId
                usertab("rcode") = enstr
                usertab("rtype") = "1"
                DataTables("用户").Save()
                MessageBox.Show("注册成功!")
                e.Form.Close()
            Else
                MessageBox.Show("注册码不正确,请重新输入!")
            End If
        ElseIf uidcode <> "" Then

            ' The expected plain text is the TextBox3 value with the stored user name appended
            ' directly, with no separator.
            checkstr = daystr & nameid
            If DecryptText(uidcode, "<encryption-key>", "<encryption-key>") = checkstr Then
                usertab("uid") = daystr
                usertab("rcode") = uidcode
                usertab("rtype") = "2"
                DataTables("用户").Save()
                MessageBox.Show("注册成功!")
                e.Form.Close()
            Else
                MessageBox.Show("注册码不正确,请重新输入!")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on every activation, so the pickers return to the first day of this year through today
    ''' each time the form becomes active. The first Load uses whatever LoadFilter was left from
    ''' before. The table is then reloaded with the fresh range and sorted newest first.
    ''' </summary>
    Public Sub 收支_Form_OnActive(ByVal e As Foxtable.FormEventArgs)
        '加载初始化
        e.Form.Controls("DateTimePicker1").value = New Date(Date.Today.Year, 1, 1)
        e.Form.Controls("DateTimePicker2").value = Date.Today
        DataTables("收支记录").Load()

        Dim StartDate As Date, EndDate As Date
        StartDate = e.Form.Controls("DateTimePicker1").value
        EndDate = e.Form.Controls("DateTimePicker2").value
        DataTables("收支记录").LoadFilter = "发生日期>=#" & StartDate & "# and 发生日期<=#" & EndDate & "#"
        DataTables("收支记录").Load()
        Tables("收支记录").Sort = "发生日期 DESC"
    End Sub

    Public Sub Button2_Click_7(ByVal e As Foxtable.ControlEventArgs)
        DataTables("部门").Save()
        MessageBox.Show("保存成功!")
    End Sub

    ''' <summary>
    ''' Builds TreeView1 from 法规库分类 as "上级|名称", without the extra "显示所有行" node that Form1_OnLoad_10
    ''' adds.
    ''' </summary>
    Public Sub Form1_OnLoad_20(ByVal e As Foxtable.FormEventArgs)
        '加载时构建树
        Dim treeview2 As WinForm.TreeView

        treeview2 = e.Form.Controls("TreeView1")
        treeview2.BuildTree("法规库分类", "上级|名称")
    End Sub

    ''' <summary>
    ''' Checks every 案件进展 row under the current case and refuses to save if any has a blank 案件进展.
    ''' Rows imported by 使用工作流程_Click are saved here.
    ''' </summary>
    Public Sub 案件进展_保存_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim row As Row
        For Each row In Tables("案件信息.案件进展").Rows
            If row("案件进展") = "" Then
                MessageBox.Show("案件进展不允许为空!")
                Exit Sub
            End If
        Next
        Tables("案件信息.案件进展").Save()
        MessageBox.Show("保存成功!")
    End Sub

    Public Sub Button1_Click_25(ByVal e As Foxtable.ControlEventArgs)
        Dim mywhere1 As String = e.Form.Controls("TextBox1").text
        Dim mywherestr As String

        If mywhere1 <> "" Then
            mywherestr = mywherestr & " " & "作品名称" & " Like '%" & Replace(mywhere1, "'", "''") & "%'"
        End If
        DataTables("版权信息").LoadFilter = mywherestr
        DataTables("版权信息").Load()
    End Sub

    ''' <summary>
    ''' Requires 模板名称 and 版本号 on the current 合同模板 row, in that order. It then saves and closes.
    ''' </summary>
    Public Sub Button1_Click_26(ByVal e As Foxtable.ControlEventArgs)
        Dim 模板名称 As String
        Dim 版本号 As String

        模板名称 = Tables("合同模板").Current("模板名称")
        版本号 = Tables("合同模板").Current("版本号")

        If 模板名称 = "" Then
            MessageBox.Show("请输入【模板名称】!")
            Exit Sub
        End If

        If 版本号 = "" Then
            MessageBox.Show("请输入【版本号】!")
            Exit Sub
        End If

        Tables("合同模板").Current.Save()
        MessageBox.Show("保存成功!")
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Reloads 授权信息 keeping only rows whose 授权名称 contains the TextBox1 text.
    ''' </summary>
    Public Sub Button3_Click_6(ByVal e As Foxtable.ControlEventArgs)
        Dim mywhere1 As String = e.Form.Controls("TextBox1").text
        Dim mywherestr As String

        If mywhere1 <> "" Then
            mywherestr = mywherestr & " " & "授权名称" & " Like '%" & Replace(mywhere1, "'", "''") & "%'"
        End If
        DataTables("授权信息").LoadFilter = mywherestr
        DataTables("授权信息").Load()
    End Sub

    Public Sub 收支新增_新增_Click(ByVal e As Foxtable.ControlEventArgs)
        Tables("收支类型").AddNew()
    End Sub

    ''' <summary>
    ''' Deletes the current 受理机关 row without confirmation and saves the table.
    ''' </summary>
    Public Sub Button3_Click_7(ByVal e As Foxtable.ControlEventArgs)
        Dim table As Table
        table = Tables("受理机关")
        If Not table.Current Is Nothing Then
            table.Current.Delete()
            DataTables("受理机关").Save()
        End If
    End Sub

    ''' <summary>
    ''' The 关于 form title changes only when the checkreg function returns exactly "1". Any other
    ''' result leaves the title as it is.
    ''' </summary>
    Public Sub aboutuss_onload(ByVal e As Foxtable.FormEventArgs)
        Dim regi As String
        regi = Functions.Execute("checkreg") ' 注册信息
        If regi = "1" Then
            Forms("关于").Text = "关于(软件已注册)"
        End If
    End Sub

    ''' <summary>
    ''' Clicking a level 1 node filters 案例法规库 to rows whose 分类 equals the node's 名称. The "显示所有行"
    ''' node ends the handler first. Level 0 and deeper levels leave searchstr as Nothing, which is
    ''' then assigned to Filter.
    ''' </summary>
    Public Sub salestareeview1_nodeclick(ByVal e As Foxtable.TreeViewEventArgs)
        '树形查询相关 2个相关
        Dim searchstr As String
        Dim rq As DataRow
        rq = e.Node.DataRow

        If e.Node.Text = "显示所有行" Then Exit Sub
        Select Case e.Node.Level
            Case 0
            Case 1
                searchstr = "[分类] = '" & rq("名称") & "'"
            Case Else
                '不操作
        End Select
        Tables("案例法规库").Filter = searchstr
    End Sub

    ''' <summary>
    ''' Asks Yes/No first, then deletes the current 专利信息 row and saves immediately.
    ''' </summary>
    Public Sub 删除_专利信息_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim table As Table
        Dim result As System.Windows.Forms.DialogResult

        result = System.Windows.Forms.MessageBox.Show("确定要删除当前数据?" _
                , "提示", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
        If result = System.Windows.Forms.DialogResult.Yes Then
            table = Tables("专利信息")
            If Not table.Current Is Nothing Then
                table.Current.Delete()
                Tables("专利信息").Save()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens 数据权限 only when a user node (level 1 or deeper) is selected. userpower_Load reads the
    ''' selected node's text from 用户管理 as the user name.
    ''' </summary>
    Public Sub Button10_Click_3(ByVal e As Foxtable.ControlEventArgs)
        '权限设置代码
        Dim treeview1 As WinForm.TreeView
        Dim mynode1 As WinForm.TreeNode

        treeview1 = e.Form.Controls("TreeView1")
        mynode1 = treeview1.SelectedNode

        If mynode1 Is Nothing Then
            MessageBox.Show("请选择用户!")
            Exit Sub
        End If
        If treeview1.SelectedNode.Level <= 0 Then
            Exit Sub
        End If
        Forms("数据权限").Open()
    End Sub


    ''' <summary>
    ''' Validates the form's controls, not the row fields: 主办律师 (ComboBox3), 事务类型 (ComboBox1) and
    ''' 工作内容 (TextBox3) must be filled, in that order. It then saves the current 工作记录 row and
    ''' closes.
    ''' </summary>
    Public Sub 顾问工作_保存_Click(ByVal e As Foxtable.ControlEventArgs)

        Dim 工作内容, 主办律师, 事务类型 As String
        主办律师 = e.Form.Controls("ComboBox3").text
        事务类型 = e.Form.Controls("ComboBox1").text
        工作内容 = e.Form.Controls("TextBox3").text
        If 主办律师 = "" Then
            MessageBox.Show("请选择【主办律师】!")
            Exit Sub
        End If
        If 事务类型 = "" Then
            MessageBox.Show("请选择【事务类型】!")
            Exit Sub
        End If
        If 工作内容 = "" Then
            MessageBox.Show("请输入【工作内容】!")
            Exit Sub
        End If
        Tables("顾问单位.工作记录").Current.Save()
        MessageBox.Show("保存成功!")
        e.Form.Close()

    End Sub

    ''' <summary>
    ''' Requires 发票号 and 收票人 on the current 发票记录 row before saving and closing.
    ''' </summary>
    Public Sub 发票_保存_Click(ByVal e As Foxtable.ControlEventArgs)
        '发票号不能为空
        If Tables("发票记录").Current("发票号") = "" Then
            MessageBox.Show("请输入【发票号】")
            Exit Sub
        End If

        If Tables("发票记录").Current("收票人") = "" Then
            MessageBox.Show("请输入【收票人】")
            Exit Sub
        End If
        Tables("发票记录").Current.Save()
        MessageBox.Show("保存成功!")
        e.Form.Close()
    End Sub


    ''' <summary>
    ''' Reloads 专利信息 keeping only rows whose 专利名称 contains the TextBox1 text.
    ''' </summary>
    Public Sub Button4_Click_18(ByVal e As Foxtable.ControlEventArgs)
        Dim mywhere1 As String = e.Form.Controls("TextBox1").text
        Dim mywherestr As String

        If mywhere1 <> "" Then
            mywherestr = mywherestr & " " & "专利名称" & " Like '%" & Replace(mywhere1, "'", "''") & "%'"
        End If
        DataTables("专利信息").LoadFilter = mywherestr
        DataTables("专利信息").Load()
    End Sub

    ''' <summary>
    ''' Rolls back the current 收支记录 row and closes, the cancel counterpart of 收支_保存_Click.
    ''' </summary>
    Public Sub Button3_Click_8(ByVal e As Foxtable.ControlEventArgs)
        Tables("收支记录").Current.Reject()
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Same cross table as Button1_Click_12, but 收支类型 is the horizontal group and the date columns
    ''' use "{0}年" and "{0}月" captions. The result is bound to 收支统计_Table1.
    ''' </summary>
    Public Sub BtnSearch_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim mybuilder As SQlCrossTableBuilder
        Dim kais As DateTime = e.Form.Controls("DateTimePicker1").value
        Dim jies As DateTime = e.Form.Controls("DateTimePicker2").value

        mybuilder = New SQlCrossTableBuilder("统计表1", "收支记录")
        mybuilder.ConnectionName = "sqldb"

        mybuilder.HGroups.AddDef("收支类型")
        mybuilder.VGroups.AddDef("发生日期", DateGroupEnum.Year, "{0}年")
        mybuilder.VGroups.AddDef("发生日期", "{0}月")
        mybuilder.Totals.AddDef("收入金额", False)
        mybuilder.Totals.AddDef("支出金额", False)
        mybuilder.HorizontalTotal = True
        mybuilder.VerticalTotal = True
        mybuilder.Filter = "发生日期>=#" & kais & "# and 发生日期<=#" & jies & "#"

        Tables("收支统计_Table1").DataSource = mybuilder.BuildDataSource()
    End Sub

    ''' <summary>
    ''' Rolls back the current 咨询记录 row before closing.
    ''' </summary>
    Public Sub 咨询记录_取消_Click(ByVal e As Foxtable.ControlEventArgs)
        Tables("咨询记录").Current.Reject()
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Exports the whole 咨询记录 table to the chosen .xls file.
    ''' </summary>
    Public Sub Button5_Click_9(ByVal e As Foxtable.ControlEventArgs)
        Dim dlg As New SaveFileDialog
        dlg.Filter = "Excel文件|*.xls"
        If dlg.ShowDialog = DialogResult.OK Then
            Dim exp As New Exporter()
            exp.Format = "Excel"
            exp.SourceTableName = "咨询记录"
            exp.FilePath = dlg.FileName
            exp.Export()
        End If
    End Sub


    ''' <summary>
    ''' Shows the saved "server" and "serverport" settings. A setting that is missing or empty
    ''' leaves its text box as it is. Button10_Click_4 writes both values.
    ''' </summary>
    Public Sub Form1_OnLoad_22(ByVal e As Foxtable.FormEventArgs)
        Dim intrafoxPara As String
        Dim Para As String
        intrafoxPara = ProjectConfig.GetConfigValue("server", "")
        Para = ProjectConfig.GetConfigValue("serverport", "")
        If intrafoxPara <> "" Then
            e.Form.Controls("TextBox1").text = intrafoxPara
        End If
        If Para <> "" Then
            e.Form.Controls("TextBox2").text = Para
        End If
    End Sub

    ''' <summary>
    ''' Asks Yes/No first, deletes the current 保全信息 child row, and saves through the same table
    ''' view.
    ''' </summary>
    Public Sub Button1_Click_27(ByVal e As Foxtable.ControlEventArgs)
        Dim tb As Table
        Dim result As System.Windows.Forms.DialogResult

        result = System.Windows.Forms.MessageBox.Show("确定要删除当前数据?" _
                , "提示", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
        If result = System.Windows.Forms.DialogResult.Yes Then
            tb = Tables("案件信息.保全信息")
            If Not tb.Current Is Nothing Then
                tb.Current.Delete()
                tb.Save()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts only when the drop-down closed with a selection. It copies the chosen company's name
    ''' and contact number into 当事人 and 当事人电话 of the current 案件信息 row. It then commits through the
    ''' drop table when there is one, or writes the drop-down value otherwise.
    ''' </summary>
    Public Sub Form1_OnDropDownClosed(ByVal e As Foxtable.DropDownClosedEventArgs)
        If e.Selected = False Then Exit Sub
        Dim table As Table
        table = Tables("公司下拉窗口_Table1")
        If Not table.Current Is Nothing Then
            e.Form.DropDownBox.Text = table.Current("公司名称")
            Tables("案件信息").Current("当事人") = table.Current("公司名称")
            Tables("案件信息").Current("当事人电话") = table.Current("联系方式")

            If Not e.Form.DropTable Is Nothing Then
                e.Form.DropTable.FinishEditing()
            Else
                e.Form.DropDownBox.WriteValue()
            End If
        End If

    End Sub

    Public Sub 网络教程_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim p = New Foxtable.Process()
        p.File = "https://zhuanlan.zhihu.com/p/519134613"
        p.Start()
    End Sub

    ''' <summary>
    ''' Asks Yes/No first, then deletes the current 工作记录 row and saves immediately.
    ''' </summary>
    Public Sub 删除_顾问工作_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim Table As Table
        Dim result As System.Windows.Forms.DialogResult

        result = System.Windows.Forms.MessageBox.Show("确定要删除当前数据?" _
                , "提示", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
        If result = System.Windows.Forms.DialogResult.Yes Then
            Table = Tables("顾问单位.工作记录")
            If Not Table.Current Is Nothing Then
                Table.Current.Delete()
                Tables("顾问单位.工作记录").Save()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a load filter for 案件信息 from up to six inputs, each joined with "and". It always
    ''' starts with delflag=0, and text inputs use contains-matching with doubled quotes. A year
    ''' limits 受理日期 to that calendar year. 案件状态 is matched against the 扩展1 column.
    ''' </summary>
    Public Sub 保存_律所信息_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim 年份, mywherestr As String
        Dim 案由分类 As String
        Dim 案件状态 As String
        Dim 代理阶段 As String
        Dim 案件名称 As String
        Dim 案号 As String


        案件名称 = e.Form.Controls("TextBox11").text
        案号 = e.Form.Controls("TextBox14").text
        年份 = e.Form.Controls("ComboBox1").text
        案由分类 = e.Form.Controls("DropBox1").text

        案件状态 = e.Form.Controls("ComboBox2").text
        代理阶段 = e.Form.Controls("ComboBox3").text

        ' The seed starts with "And" so every later clause can simply be appended with "and …".
        mywherestr = "And delflag=0 " '逻辑删除
        If 案件名称 <> "" Then
            mywherestr = mywherestr & "and [" & "案件名称" & "] Like '%" & Replace(案件名称, "'", "''") & "%' "
        End If

        If 案号 <> "" Then
            mywherestr = mywherestr & "and [" & "案号" & "] Like '%" & Replace(案号, "'", "''") & "%' "
        End If

        If 年份 <> "" Then
            Dim dtBegin, dtEnd As Date
            ' The year text is converted into an integer by New Date, and both ends of the range
            ' are inclusive.
            dtBegin = New Date(年份, 1, 1)
            dtEnd = New Date(年份, 12, 31)
            mywherestr = mywherestr & "and 受理日期 >= #" & dtBegin & "# And 受理日期 <= #" & dtEnd & "# "
        End If

        If 案由分类 <> "" Then
            mywherestr = mywherestr & "and [" & "案由分类" & "] Like '%" & Replace(案由分类, "'", "''") & "%' "
        End If

        If 案件状态 <> "" Then
            mywherestr = mywherestr & "and [" & "扩展1" & "] Like '%" & Replace(案件状态, "'", "''") & "%' "
        End If
        If 代理阶段 <> "" Then
            mywherestr = mywherestr & "and [" & "代理阶段" & "] Like '%" & Replace(代理阶段, "'", "''") & "%' "
        End If

        If mywherestr <> "" Then
            ' Substring(3) drops the leading "And". For example, with only 案号 12 the filter
            ' becomes " delflag=0 and [案号] Like '%12%' ".
            DataTables("案件信息").LoadFilter = mywherestr.Substring(3, mywherestr.Length - 3)
            DataTables("案件信息").Load()
        Else
            DataTables("案件信息").LoadFilter = ""
            DataTables("案件信息").Load()
        End If
    End Sub


    Public Sub 合同模板_Click(ByVal e As Foxtable.ControlEventArgs)
        Forms("模板编辑").Open()
    End Sub

    Public Sub Form1_OnLoad_23(ByVal e As Foxtable.FormEventArgs)
        DataTables("查封信息").Load()
    End Sub

    ''' <summary>
    ''' Asks Yes/No first, then deletes the current 合同模板 row and saves immediately.
    ''' </summary>
    Public Sub Button4_Click_19(ByVal e As Foxtable.ControlEventArgs)
        Dim table As Table
        Dim result As System.Windows.Forms.DialogResult

        result = System.Windows.Forms.MessageBox.Show("确定要删除当前数据?" _
                , "提示", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
        If result = System.Windows.Forms.DialogResult.Yes Then
            table = Tables("合同模板")
            If Not table.Current Is Nothing Then
                table.Current.Delete()
                Tables("合同模板").Save()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves both text boxes into the project settings under "server" and "serverport", the keys
    ''' Form1_OnLoad_22 reads back, then closes.
    ''' </summary>
    Public Sub Button10_Click_4(ByVal e As Foxtable.ControlEventArgs)
        ProjectConfig.SaveConfigValue("server", e.Form.Controls("TextBox1").text)
        ProjectConfig.SaveConfigValue("serverport", e.Form.Controls("TextBox2").text)
        MessageBox.Show("保存成功!")
        e.Form.Close()
    End Sub
End Module
