''' <summary>The project, its data and its table events, run through the host as a user types them.</summary>
Public Class DataCoreTests
    Inherits HostTest

    <Fact>
    Public Sub OpenGivesTheSourcesTheirFilesAndLeavesThreeTablesUnloaded()
        ' Both lawfare and sqldb are expected to point at the same lawfare.mdb in the project
        ' folder, while update has a file of its own.
        Assert.Contains("数据源 lawfare: " & Path.Combine(Folder, "lawfare.mdb"), Opening)
        Assert.Contains("数据源 sqldb: " & Path.Combine(Folder, "lawfare.mdb"), Opening)
        Assert.Contains("数据源 update: " & Path.Combine(Folder, "update.mdb"), Opening)
        For Each t In {"公司机构", "公司层级", "对方当事人"}
            Assert.Contains("表 " & t & ": 未加载", Opening)
        Next
        Assert.Contains("表 律所: 1 行", Opening)
        ' The insert goes straight to the database, so the unloaded 公司机构 still holds zero rows
        ' until Load reads the new row in.
        Scalar("insert into 公司机构(公司名称) values ('甲公司')")
        Assert.Equal(0, DataTables("公司机构").DataRows.Count)
        DataTables("公司机构").Load()
        Assert.Equal("甲公司", DataTables("公司机构").DataRows(0)("公司名称"))
    End Sub

    <Fact>
    Public Sub CloseDeletesEveryReminder()
        Seed("insert into 提醒(内容) values ('a'),('b')")
        ' Closing through exit must leave 提醒 empty; count(*) comes back as a Long, hence the
        ' comparison with 0L.
        Assert.Contains("项目已关闭", Run("exit"))
        Assert.Equal(0L, Scalar("select count(*) from 提醒"))
    End Sub

    <Fact>
    Public Sub SqlHelpersRunReadScalarAndReadTable()
        Dim out = Run("call ExecuteSQL sqldb ""insert into {提醒}(内容) values ('x')""",
                      "call GetScalar sqldb ""select count(*) from {提醒}""",
                      "call GetOuterDataTable sqldb ""select 内容 from {提醒}""")
        ' Echoed command lines start with '>' and are dropped along with blank lines, leaving
        ' three answers in call order: 1 row inserted, a count of 1, and row 0 printed as 内容=x.
        Assert.Equal({"1", "1", "0: 内容=x"}, out.Split({Environment.NewLine}, StringSplitOptions.None).Where(Function(l) Not l.StartsWith(">") AndAlso l > ""))
        Assert.Equal("提醒", CType(Functions.Execute("GetOuterDataTable", "sqldb", "select * from {提醒}", True), Foxtable.DataTable).Name)
    End Sub

    <Fact>
    Public Sub NextCodeFollowsTheMonthsHighestCode()
        Dim month = Format(Date.Today, "yyyyMM")
        ' One AJ code is from this month (0007) and one from last month (0099), so only codes
        ' carrying the current month prefix may count.
        Scalar("insert into 案件信息(系统编号,创建时间) values (@p0,@p1),(@p2,@p3)", "sqldb", "AJ" & month & "0007", Date.Now, "AJ" & Format(Date.Today.AddMonths(-1), "yyyyMM") & "0099", Date.Today.AddMonths(-1))
        Scalar("insert into 合同信息(系统编码,创建时间) values (@p0,@p1)", "sqldb", "HT" & month & "0012", Date.Now)
        ' AJ's highest code this month is 0007, giving 0008; GW has no rows and starts at 0001; HT
        ' follows 合同信息's 0012 to 0013; the unknown XX prints (空).
        Dim out = Run("call NextCode AJ", "call NextCode GW", "call NextCode HT", "call NextCode XX")
        Assert.Contains("AJ" & month & "0008", out)
        Assert.Contains("GW" & month & "0001", out)
        Assert.Contains("HT" & month & "0013", out)
        Assert.Contains("call NextCode XX" & Environment.NewLine & "(空)", out)
    End Sub

    <Fact>
    Public Sub CaseGridRefusesEditsAndFiltersItsLinkedTables()
        ' The case number contains a quote, so the filter on the linked table must double it,
        ' giving 案件编号 = 'A''1'.
        Seed("insert into 案件信息(系统编号,案件名称) values ('A''1','甲')",
             "insert into 收支记录(案件编号) values ('A''1'),('B2')",
             "insert into 发票记录(案件编号) values ('A''1')")
        Assert.Contains("不能编辑 案件名称", Run("select 案件信息 0", "cell 案件信息 案件名称 丙"))
        Run("open 案件信息", "select 案件信息 0")
        Assert.Equal("案件编号 = 'A''1'", Tables("案件信息_Table2").Filter)
        ' Of the two 收支记录 rows only the one for A'1 passes, and the single invoice of A'1 shows in
        ' Table5.
        Assert.Equal(1, Tables("案件信息_Table2").Rows.Count)
        Assert.Equal(1, Tables("案件信息_Table5").Rows.Count)
        ' A search that finds no case reloads the table: no case is current and the linked tables show nothing.
        Run("set 案件信息 TextBox11 不存在的案件", "click 案件信息 查询")
        ' The filter is the literal False, which no row matches.
        Assert.Equal("False", Tables("案件信息_Table5").Filter)
        Assert.Equal(0, Tables("案件信息_Table2").Rows.Count)
    End Sub

    <Fact>
    Public Sub TickingOneProgressFlagClearsTheOther()
        Seed("insert into 案件进展(案件进展,待办,完成) values ('立案',0,1)")
        ' Ticking 待办 on a row with 完成 set clears 完成, and both values reach the database.
        Run("select 案件进展 0", "cell 案件进展 待办 True")
        Assert.Equal(False, Scalar("select 完成 from 案件进展"))
        Assert.Equal(True, Scalar("select 待办 from 案件进展"))
        Run("cell 案件进展 完成 True")
        Assert.Equal(False, Scalar("select 待办 from 案件进展"))
        ' Unticking 完成 changes only the grid row: the database keeps True, so only ticks are saved
        ' here.
        Run("cell 案件进展 完成 False")
        Assert.Equal(False, Tables("案件进展").Current("完成"))
        Assert.Equal(True, Scalar("select 完成 from 案件进展"))
    End Sub

    <Fact>
    Public Sub SelectingLinkedCaseLawMovesTheLibrary()
        ' Library rows are X, C2, C1 in that order, so selecting case C2 (row 1) must move the
        ' library to position 1, whose 主题 is 二.
        Seed("insert into 案件信息(系统编号) values ('C1'),('C2')",
             "insert into 案例法规库(案件编号,主题) values ('X','一'),('C2','二'),('C1','三')")
        Run("open 案件信息", "select 案件信息 1")
        Assert.Equal(1, Tables("案例法规库").Position)
        Assert.Equal("二", Tables("案例法规库").Current("主题"))
    End Sub

    <Fact>
    Public Sub AttachmentsGoUnderTheCaseNameOrAreRefused()
        Dim file = Path.Combine(Folder, "a.txt"), second = Path.Combine(Folder, "b.txt")
        IO.File.WriteAllText(file, "x")
        IO.File.WriteAllText(second, "y")
        Seed("insert into 案件信息(系统编号,案件名称) values ('C1','合同纠纷'),('C2',NULL)",
             "insert into 案例法规库(案件编号,主题) values ('C1','三')")
        ' Case files go to a folder named after 案件名称; a file attached from the linked library goes
        ' to a folder named 案例法规库.
        Run("select 案件信息 0", "attach 案件信息 附件 " & file, "attach 案件信息 附件 " & second, "attach 案件信息.案例法规库 附件 " & file)
        Assert.True(IO.File.Exists(Path.Combine(Folder, "Attachments", "合同纠纷", "b.txt")))
        ' The 附件 cell keeps paths relative to Attachments, one per line, joined with vbCrLf in the
        ' order they were added.
        Assert.Equal(Path.Combine("合同纠纷", "a.txt") & vbCrLf & Path.Combine("合同纠纷", "b.txt"), Tables("案件信息").Current("附件"))
        Assert.True(IO.File.Exists(Path.Combine(Folder, "Attachments", "案例法规库", "a.txt")))
        ' Case C2 has no 案件名称, so no folder can be made and the attachment is refused.
        Dim out = Run("select 案件信息 1", "attach 案件信息 附件 " & file)
        Assert.Contains("请先输入案件名称,系统会按照案件建立文件夹!", out)
        Assert.Contains("附件未添加", out)
    End Sub

    <Fact>
    Public Sub WorkflowStepsFollowTheCurrentTemplate()
        Seed("insert into 工作流程模板(模板名称) values ('一'),('二')",
             "insert into 模板明细(模板ID,流程节点) values (1,'立案'),(1,'开庭'),(2,'执行')")
        ' Deleting the selected first template leaves 二 current, so the steps table filters to
        ' 模板ID = 2 and shows its single step; with no template selected it shows nothing.
        Run("open 流程模板", "select 工作流程模板 0", "click 流程模板 删除")
        Assert.Equal("模板ID = 2", Tables("流程模板_Table2").Filter)
        Assert.Equal("执行", Tables("流程模板_Table2").Rows.Single()("流程节点"))
        Run("select 工作流程模板 -1")
        Assert.Empty(Tables("流程模板_Table2").Rows)
    End Sub

    <Fact>
    Public Sub IncomeGridRefusesEditsAndStylesTheDirection()
        Seed("insert into 收支记录(收支方向,经办人) values ('收入','甲'),('支出','乙')")
        Assert.Contains("不能编辑 经办人", Run("select 收支记录 0", "cell 收支记录 经办人 丁"))
        Dim out = Run("show 收支记录")
        ' show prints each row's 收支方向 with its style name in braces, so income and expense rows
        ' carry different styles.
        Assert.Contains("收支方向=收入 {收入}", out)
        Assert.Contains("收支方向=支出 {支出}", out)
    End Sub

    <Fact>
    Public Sub DoubleClickOnAGroupShowsItsRights()
        Run("open 分组管理")
        Dim tree = CType(Forms("分组管理").Controls("TreeView1"), WinForm.TreeView)
        Assert.Contains("管理员默认拥有所有权限!", Run("select 分组管理_Table1 0", "dblclick 分组管理_Table1"))
        Run("select 分组管理_Table1 1", "dblclick 分组管理_Table1")
        ' The second group's stored rights check exactly the 案件信息 and 合同信息 nodes; clearing qx and
        ' double-clicking again unchecks every node.
        Assert.Equal({"案件信息", "合同信息"}, tree.AllNodes.Where(Function(n) n.Checked).Select(Function(n) n.Name))
        Run("cell 分组管理_Table1 qx """"", "dblclick 分组管理_Table1")
        Assert.DoesNotContain(tree.AllNodes, Function(n) n.Checked)
    End Sub
End Class
