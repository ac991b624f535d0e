''' <summary>The ribbon and the forms, driven as a user clicks them.</summary>
Public Class FormTests
    Inherits HostTest

    ''' <summary>
    ''' Wraps the table name in braces as the other SQL here does and converts the scalar count to
    ''' Long.
    ''' </summary>
    Private Function Count(ByVal table As String) As Long
        Return CLng(Scalar("select count(*) from {" & table & "}"))
    End Function

    <Fact>
    Public Sub RibbonOpensFormsAndSetsTheMainTable()
        Run("ribbon 合同信息", "ribbon 案件统计")
        ' Opening 案件统计 after 合同信息 still leaves 合同信息 as MainTable.
        Assert.True(Forms("合同信息").Opened AndAlso Forms("案件统计").Opened)
        Assert.Same(Tables("合同信息"), MainTable)
        Seed("insert into 案例法规库(主题) values ('一')")
        Run("ribbon 案例法规")
        ' 案例法规 opens with an empty view even though one library row was seeded.
        Assert.Empty(Tables("案例法规库").Rows)
        Assert.Same(Tables("案例法规库"), MainTable)
        Run("ribbon 案件信息")
        Assert.Equal("", Tables("案例法规库").Filter)
        Assert.Same(Tables("案件信息"), MainTable)
        Run("ribbon 培训信息")
        Assert.Same(Tables("法律培训"), MainTable)
    End Sub

    <Fact>
    Public Sub SavedLayoutIsKeptForTheNextOpen()
        ' With the default order 系统编号, 案件名称, 案号, Button4 moves the selected 案号 one place left;
        ' 保存模板 must keep that order across a close and reopen.
        Run("ribbon 案件信息", "select 案件信息 0 案号", "click 案件信息 Button4", "ribbon 保存模板")
        Host.Close()
        Host.Open(Folder)
        Assert.Equal({"系统编号", "案号", "案件名称"}, Tables("案件信息").Cols.Take(3).Select(Function(c) c.Name))
    End Sub

    <Fact>
    Public Sub CaseSearchLeavesDeletedCasesOut()
        Seed("insert into 案件信息(系统编号,案件名称,案号,受理日期,案由分类,扩展1,代理阶段,delflag) values ('A1','买卖纠纷','民初1','2025-03-01','合同纠纷','在办','一审',0),('A2','劳动争议','劳2','2026-05-01','劳动争议','结案','二审',0),('A3','删除纠纷','民初3','2026-01-01','合同纠纷','在办','一审',1)")
        ' Sets one control, runs 查询 and blanks the control again, so each search uses one
        ' criterion; returns the shown 系统编号 values joined by commas.
        Dim found = Function(control As String, value As String)
                        Run("set 案件信息 " & control & " " & value, "click 案件信息 查询", "set 案件信息 " & control & " """"")
                        Return String.Join(",", Tables("案件信息").Rows.Select(Function(r) r("系统编号")))
                    End Function
        Run("open 案件信息")
        ' A3 also contains 纠纷 but has delflag 1, so every search here must leave it out.
        Assert.Equal("A1", found("TextBox11", "纠纷"))
        Assert.Equal("A1", found("TextBox14", "民初"))
        ' A2 and A3 both fall in 2026; only A2 survives the delflag check.
        Assert.Equal("A2", found("ComboBox1", "2026"))
        Assert.Equal("A1", found("DropBox1", "合同"))
        Assert.Equal("A2", found("ComboBox2", "结案"))
        Assert.Equal("A2", found("ComboBox3", "二审"))
        Assert.Equal("A1,A2", found("TextBox11", """"""))
        ' The unsaved change to 案件名称 is gone once 案件编辑 opens and 事务类型新增 adds its row.
        Tables("案件信息").Current("案件名称") = "改"
        Run("open 案件编辑", "click 案件编辑 事务类型新增")
        Assert.Equal("买卖纠纷", Tables("案件信息").Current("案件名称"))
        Assert.Single(Tables("事务类型").Rows)
        ' A case typed in through 案件编辑 takes delflag 0 from the schema, so 查询 finds it.
        Run("addnew 案件信息", "set 案件编辑 系统编号 A4", "set 案件编辑 案件名称 新纠纷", "save 案件信息")
        Assert.Equal("A4", found("TextBox11", "新"))
    End Sub

    <Fact>
    Public Sub CaseProgressIsAddedSavedDeletedAndTakenFromATemplate()
        Seed("insert into 案件信息(系统编号) values ('A1')", "insert into 工作流程模板(模板名称) values ('诉讼'),('空')", "insert into 模板明细(模板ID,流程节点) values (1,'立案'),(1,'开庭')")
        Run("open 案件编辑", "click 案件编辑 案件进展新增")
        ' A new progress row with an empty 案件进展 is refused on save; once filled it is stored with
        ' the current case's 案件编号.
        Assert.Contains("案件进展不允许为空!", Run("click 案件编辑 案件进展保存"))
        Run("cell 案件信息.案件进展 案件进展 收案", "click 案件编辑 案件进展保存")
        Assert.Equal("A1", Scalar("select 案件编号 from 案件进展 where 案件进展='收案'"))
        Assert.Contains("案件进展已删除!", Run("click 案件编辑 Button6"))
        Assert.Equal(0L, Count("案件进展"))
        ' After Button7, importing template 0 through 流程模板 copies its two steps in order and
        ' closes 流程模板.
        Run("click 案件编辑 Button7")
        Assert.Contains("导入成功,可以进行编辑,保存!", Run("select 工作流程模板 0", "click 流程模板 Button4"))
        Assert.Equal({"立案", "开庭"}, Tables("案件信息.案件进展").Rows.Select(Function(r) r("案件进展")))
        Assert.False(Forms("流程模板").Opened)
        Run("close 案件编辑", "open 流程模板", "select 工作流程模板 1")
        ' Template 空 has no steps, so its import button is hidden and a click still gets a
        ' refusal.
        Assert.False(Forms("流程模板").Controls("Button4").Visible)
        Assert.Contains("该模板没有流程节点,无法导入!", Run("click 流程模板 Button4"))
    End Sub

    <Fact>
    Public Sub OpposingPartiesPreservationAndLinkedCaseLaw()
        Seed("insert into 案件信息(系统编号) values ('A1')", "insert into 保全信息(案件编号,保全类型) values ('A1','冻结'),('A1','查封')", "insert into 案例法规库(案件编号,主题) values ('A1','一'),('A1','二')")
        ' Two Button6 clicks add two opposing parties and 删除 removes one, leaving a single row
        ' tied to A1.
        Run("click 对方当事人编辑 Button6", "click 对方当事人编辑 Button6", "click 对方当事人编辑 删除")
        Assert.Equal("A1", Tables("案件信息.对方当事人").Rows.Single()("案件编号"))
        ' Answering no to the delete prompt keeps both preservation rows; after yes the 查封 row is
        ' still there.
        Run("open 保全编辑", "answer no", "click 保全编辑 Button1")
        Assert.Equal(2L, Count("保全信息"))
        Run("answer yes", "click 保全编辑 Button1")
        Assert.Equal(1L, Scalar("select count(*) from 保全信息 where 保全类型='查封'"))
        ' Button4 drops the unsaved 保全内容 and closes the form.
        Run("select 案件信息.保全信息 0", "cell 案件信息.保全信息 保全内容 房产", "click 保全编辑 Button4")
        Assert.Equal("", Tables("案件信息.保全信息").Current("保全内容"))
        Assert.False(Forms("保全编辑").Opened)
        ' 取消 keeps an edit already made to a saved row but drops a newly added one, so the count
        ' stays at 2.
        Run("select 案件信息.案例法规库 0", "cell 案件信息.案例法规库 关键词1 x", "click 关联法规编辑 取消")
        Assert.Equal("x", Tables("案件信息.案例法规库").Current("关键词1"))
        Run("addnew 案件信息.案例法规库", "click 关联法规编辑 取消")
        Assert.Equal(2, Tables("案件信息.案例法规库").Rows.Count)
        Assert.Contains("案例法规已删除!", Run("click 关联法规编辑 Button1"))
        Assert.Equal(1L, Count("案例法规库"))
    End Sub

    <Fact>
    Public Sub PickersFillTheCaseFromTreesAndTheCompanyList()
        Seed("insert into 案件信息(系统编号,当事人) values ('A1','甲公司'),('A2','乙公司')")
        Run("select 案件信息 0", "open 案由下拉")
        ' Double-clicking 合同纠纷 closes the dropdown with that text; the leaf 买卖合同纠纷 is what ends up
        ' in 案由分类.
        Assert.Contains("下拉窗口关闭: 合同纠纷", Run("node 案由下拉 TreeView1 民事\合同纠纷 dblclick"))
        Run("node 案由下拉 TreeView1 民事\合同纠纷\买卖合同纠纷 dblclick")
        Assert.Equal("买卖合同纠纷", Tables("案件信息").Current("案由分类"))
        Assert.Contains("下拉窗口关闭: 刑事", Run("open 案由选择", "node 案由选择 TreeView1 刑事 dblclick"))
        Assert.Equal("刑事", Forms("案件信息").Controls("DropBox1").Text)
        Run("ribbon 公司机构", "click 公司机构 Button6", "cell 公司机构 公司名称 甲公司", "cell 公司机构 联系方式 010-1", "click 公司机构 保存")
        ' A cancelled DropDownClosed copies nothing; without cancel the chosen company's 联系方式
        ' 010-1 fills 当事人电话.
        Run("select 公司下拉窗口_Table1 0", "fire 公司下拉窗口 - DropDownClosed cancel")
        Assert.Equal("", Tables("案件信息").Current("当事人电话"))
        Run("fire 公司下拉窗口 - DropDownClosed")
        Assert.Equal("010-1", Tables("案件信息").Current("当事人电话"))
        ' 显示所有公司 shows both cases; a company node narrows the view to the cases where it is 当事人.
        Run("open 案件信息", "node 案件信息 TreeView1 显示所有公司 dblclick")
        Assert.Equal(2, Tables("案件信息").Rows.Count)
        Run("node 案件信息 TreeView1 甲公司 dblclick")
        Assert.Equal("A1", Tables("案件信息").Rows.Single()("系统编号"))
    End Sub

    <Fact>
    Public Sub ConflictSearchFindsPartiesOnEitherSide()
        Seed("insert into 案件信息(案件名称,当事人,对方当事人) values ('一','甲公司','乙公司'),('二','丙公司','甲公司'),('三','丁','戊')")
        ' 甲 matches 一 through 当事人 and 二 through 对方当事人, so both sides are searched; 三 never
        ' matches.
        Run("click 案件信息 Button5", "set 冲突检索 TextBox1 甲", "click 冲突检索 查询")
        Assert.Equal({"一", "二"}, Tables("冲突检索_Table1").Rows.Select(Function(r) r("案件名称")))
        Run("set 冲突检索 TextBox1 """"", "click 冲突检索 查询")
        ' An empty search text still shows two rows, not all three.
        Assert.Equal(2, Tables("冲突检索_Table1").Rows.Count)
    End Sub

    <Fact>
    Public Sub ContractsTemplatesAndTypes()
        Seed("insert into 合同信息(合同名称) values ('采购合同'),('租赁合同')", "insert into 合同模板(模板名称,版本号) values ('采购模板','1'),('租赁模板','2')")
        ' Button7 searches 合同名称 for the text; the delete below removes a row only after a yes
        ' answer.
        Run("ribbon 合同信息", "set 合同信息 TextBox1 采购", "click 合同信息 Button7")
        Assert.Equal("采购合同", Tables("合同信息").Rows.Single()("合同名称"))
        Run("answer no", "click 合同信息 删除")
        Assert.Equal(2L, Count("合同信息"))
        Run("answer yes", "click 合同信息 删除")
        Assert.Equal(1L, Count("合同信息"))
        Run("click 合同信息 Button2", "ribbon 合同模板", "set 合同模板 TextBox1 租赁", "click 合同模板 Button1")
        Assert.True(Forms("合同库").Opened)
        ' An empty 版本号 is refused on save, and 关闭 restores the stored value 2.
        Run("click 合同模板 编辑", "cell 合同模板 版本号 """"")
        Assert.Contains("请输入【版本号】!", Run("click 模板编辑 Button1"))
        Run("click 模板编辑 关闭")
        Assert.Equal("2", Tables("合同模板").Current("版本号"))
        ' A filled 版本号 saves through Button1 and is read back from the database.
        Run("click 合同模板 编辑", "cell 合同模板 版本号 3", "click 模板编辑 Button1")
        Assert.Equal("3", Scalar("select 版本号 from 合同模板 where 模板名称='租赁模板'"))
        Run("answer yes", "click 合同模板 Button4")
        Assert.Equal(1L, Count("合同模板"))
        Run("click 合同类型 新增", "cell 合同类型 类型名称 买卖", "click 合同类型 BtnSave")
        Assert.Equal("买卖", Scalar("select 类型名称 from 合同类型"))
        Run("click 合同类型 Button10")
        Assert.Equal(0L, Count("合同类型"))
        ' Cancelling 合同编辑 undoes the unsaved 合同名称 edit on the remaining contract.
        Run("set 合同信息 TextBox1 """"", "click 合同信息 Button7", "select 合同信息 0", "cell 合同信息 合同名称 改", "open 合同编辑", "click 合同编辑 取消")
        Assert.Equal("租赁合同", Tables("合同信息").Current("合同名称"))
    End Sub
    <Fact>
    Public Sub AdvisoryClientsContractsAndWorkRecords()
        Seed("insert into 顾问单位(单位编码,单位名称,顾问费) values ('G1','甲律所',1000),('G2','乙事务所',0)",
             "insert into 工作记录(单位ID,开始时间,结束时间,事务类型) values ('G1','2026-03-01 09:00:00','2026-03-01 10:30:00','咨询'),('G1','2026-03-02 09:00:00',NULL,'谈判')")
        Run("ribbon 顾问单位", "set 顾问单位 TextBox1 甲", "click 顾问单位 查找")
        Assert.Equal("甲律所", Tables("顾问单位").Rows.Single()("单位名称"))
        ' 取消 in 顾问编辑 undoes the unsaved 顾问费 change, back to 1000.
        Run("cell 顾问单位 顾问费 2000", "click 顾问编辑 取消")
        Assert.Equal(1000.0, Tables("顾问单位").Current("顾问费"))
        ' A new 顾问合同 saved from its form takes 单位ID G1 from the current client.
        Run("open 顾问合同编辑", "cell 顾问单位.顾问合同 合同名称 年度顾问", "click 顾问合同编辑 Button1")
        Assert.Equal("G1", Scalar("select 单位ID from 顾问合同"))
        Run("select 顾问单位.工作记录 0", "click 工作记录编辑 Button1")
        ' Button1 works out 工作时长 in minutes: 09:00 to 10:30 gives 90.
        Assert.Equal(90.0, Tables("顾问单位.工作记录").Current("工作时长"))
        ' Saving without 主办律师 is refused; with ComboBox3 and TextBox3 filled it saves.
        Assert.Contains("请选择【主办律师】!", Run("click 工作记录编辑 保存"))
        Run("set 工作记录编辑 ComboBox3 张律师", "set 工作记录编辑 TextBox3 审合同", "click 工作记录编辑 保存")
        Assert.Equal("张律师", Scalar("select 主办律师 from 工作记录 where 工作时长=90"))
        ' 取消 undoes the 事务类型 edit on the second record.
        Run("select 顾问单位.工作记录 1", "click 工作记录编辑 Button1", "cell 顾问单位.工作记录 事务类型 改", "click 工作记录编辑 取消")
        Assert.Equal("谈判", Tables("顾问单位.工作记录").Current("事务类型"))
        ' 删除工作 with a yes answer removes one of the two records.
        Run("answer yes", "click 顾问单位 删除工作")
        Assert.Equal(1L, Count("工作记录"))
        Run("click 顾问单位 顾问报表")
        Assert.Equal("顾问律所:  甲律所", Forms("顾问报表").Controls("Label1").Text)
    End Sub

    <Fact>
    Public Sub IncomeAndExpense()
        Dim year = Date.Today.Year
        ' One row is dated today and one last June, so a view starting this year shows only one of
        ' them.
        Scalar("insert into 收支记录(发生日期,收支方向,收入金额) values (@p0,NULL,1),(@p1,NULL,2)", "sqldb", Date.Today, New Date(year - 1, 6, 1))
        Seed()
        Run("ribbon 收支管理")
        Assert.Single(Tables("收支记录").Rows)
        ' Moving the start date back to last January and clicking Button1 brings last year's row
        ' in.
        Run("set 收支管理 DateTimePicker1 " & (year - 1) & "-01-01", "click 收支管理 Button1")
        Assert.Equal(2, Tables("收支记录").Rows.Count)
        ' The typed date moves the new row in the view sorted by date; it stays the row that is edited and saved.
        Run("addnew 收支记录", "set 收支编辑 DateTimePicker1 " & (year - 1) & "-07-01")
        ' Pairs of expected save message and the step that clears it: 收支类型, 经办人, then 收入金额, where
        ' 0 is refused like an empty amount and 500 saves.
        Dim saves = {"请选择【收支类型】", "set 收支编辑 ComboBox2 律师费", "请输入【经办人】", "set 收支编辑 TextBox1 张", "请输入【收入金额】!", "set 收支编辑 NumericComboBox1 0", "请输入【收入金额】!", "set 收支编辑 NumericComboBox1 500", "保存成功!"}
        Run("set 收支编辑 ComboBox1 收入", "fire 收支编辑 ComboBox1 SelectionChangeCommitted")
        ' Choosing 收入 in ComboBox1 disables NumericComboBox2, and 支出金额 is stored as 0.
        Assert.False(Forms("收支编辑").Controls("NumericComboBox2").Enabled)
        ' i runs 0, 2, 4, 6, 8: each click checks message i, then the step after it runs; the last
        ' message has no step after it.
        For i = 0 To saves.Length - 1 Step 2
            Assert.Contains(saves(i), Run("click 收支编辑 保存"))
            If i + 1 < saves.Length Then Run(saves(i + 1))
        Next
        Assert.Equal(500.0, Scalar("select 收入金额 from 收支记录 where 经办人='张'"))
        Assert.Equal(0.0, Scalar("select 支出金额 from 收支记录 where 经办人='张'"))
        ' Button3 undoes the unsaved 收支类型 change, back to 律师费.
        Run("set 收支编辑 ComboBox2 改", "click 收支编辑 Button3")
        Assert.Equal("律师费", Tables("收支记录").Current("收支类型"))
        ' A no answer keeps the rows; yes removes the current one, leaving 2 of 3.
        Run("answer no", "click 收支管理 Button4", "answer yes", "click 收支管理 Button4")
        Assert.Equal(2L, Count("收支记录"))
        Run("click 收支类型 新增", "cell 收支类型 类型名称 差旅", "click 收支类型 保存")
        Assert.Equal(1L, Count("收支类型"))
        Run("click 收支类型 Button4")
        Assert.Equal(0L, Count("收支类型"))
        Run("open 收支搜索")
        ' 收支搜索 resets the start date to 1 January of this year and the view back to one row.
        Assert.Equal(New Date(year, 1, 1), Forms("收支搜索").Controls("DateTimePicker1").Value)
        Assert.Single(Tables("收支记录").Rows)
    End Sub

    <Fact>
    Public Sub Invoices()
        Dim year = Date.Today.Year
        Scalar("insert into 发票记录(发票日期,发票号) values (@p0,'F1'),(@p1,'F0')", "sqldb", Date.Today, New Date(year - 1, 6, 1))
        Seed()
        Run("ribbon 发票管理")
        Assert.Equal("F1", Tables("发票记录").Rows.Single()("发票号"))
        ' 发票管理 shows only this year's F1 until the start date moves back to last January.
        Run("set 发票管理 DateTimePicker1 " & (year - 1) & "-01-01", "click 发票管理 Button4")
        Assert.Equal(2, Tables("发票记录").Rows.Count)
        ' Saving needs 收票人 and 发票号; Button3 leaves the editor, and the delete answered yes removes
        ' F1.
        Assert.Contains("请输入【收票人】", Run("select 发票记录 0", "click 发票编辑 保存"))
        Run("cell 发票记录 收票人 甲", "click 发票编辑 保存")
        Assert.Equal("甲", Scalar("select 收票人 from 发票记录 where 发票号='F1'"))
        Run("cell 发票记录 发票号 """"")
        Assert.Contains("请输入【发票号】", Run("click 发票编辑 保存"))
        Run("click 发票编辑 Button3", "answer yes", "click 发票管理 删除")
        Assert.Equal("F0", Scalar("select 发票号 from 发票记录"))
    End Sub

    <Fact>
    Public Sub Consultations()
        Dim year = Date.Today.Year
        Scalar("insert into 咨询记录(咨询时间,当事人) values (@p0,'甲'),(@p1,'乙')", "sqldb", Date.Today, New Date(year - 1, 6, 1))
        Seed()
        Run("ribbon 咨询记录")
        Assert.Single(Tables("咨询记录").Rows)
        Run("set 咨询记录 DateTimePicker1 " & (year - 1) & "-01-01", "click 咨询记录 查询")
        Assert.Equal(2, Tables("咨询记录").Rows.Count)
        ' 咨询编辑 needs 接待律师 and 当事人; 取消 before the delete leaves 乙 as the only row.
        Assert.Contains("请选择【接待律师】", Run("select 咨询记录 0", "click 咨询编辑 保存"))
        Run("cell 咨询记录 接待律师 张", "cell 咨询记录 咨询事项 合同")
        Assert.Contains("保存成功!", Run("click 咨询编辑 保存"))
        Run("cell 咨询记录 当事人 """"")
        Assert.Contains("请输入【当事人】", Run("click 咨询编辑 保存"))
        Run("click 咨询编辑 取消", "answer yes", "click 咨询记录 删除")
        Assert.Equal("乙", Scalar("select 当事人 from 咨询记录"))
    End Sub

    <Fact>
    Public Sub LawyersAddSaveAndMoveBetweenUnsavedRows()
        Seed("insert into 律师信息(姓名) values ('甲'),('乙')")
        Run("ribbon 律师信息", "click 律师信息 新增")
        ' The first 新增 leaves the count at 2, and opening 律师编辑 directly does not keep it open; 新增2
        ' opens it on a new row at position 2.
        Assert.Equal(2, Tables("律师信息").Rows.Count)
        Run("open 律师编辑")
        Assert.False(Forms("律师编辑").Opened)
        Run("click 律师信息 新增2")
        Assert.True(Forms("律师编辑").Opened)
        Assert.Equal(2, Tables("律师信息").Position)
        Run("click 律师信息 新增")
        Assert.Equal(4, Tables("律师信息").Rows.Count)
        Run("click 律师信息 Button6")
        Assert.Equal(0, Tables("律师信息").Position)
        ' From row 2 the step to the next saved record lands on row 3.
        Run("select 律师信息 2", "click 律师信息 定位下一个已保存的记录")
        Assert.Equal(3, Tables("律师信息").Position)
        Run("click 律师信息 取消", "click 律师信息 取消")
        Assert.Equal(1, Tables("律师信息").Position)
        Run("select 律师信息 2", "click 律师信息 定位未保存的记录")
        Assert.Equal(3, Tables("律师信息").Position)
        ' 删除 removes one unsaved row, leaving 3 in the view.
        Run("click 律师信息 删除")
        Assert.Equal(3, Tables("律师信息").Rows.Count)
        ' An empty 姓名 is refused, and the 丁 edit through Button4 adds no fourth stored row.
        Assert.Contains("请输入姓名!", Run("click 律师信息 保存"))
        Run("cell 律师信息 姓名 丙", "click 律师信息 保存", "cell 律师信息 姓名 丁", "click 律师信息 Button4")
        Assert.Equal(3L, Count("律师信息"))
        Run("set 律师信息 TextBox1 丙", "click 律师信息 查询")
        Assert.Equal("丙", Tables("律师信息").Rows.Single()("姓名"))
    End Sub

    <Fact>
    Public Sub LawFirmIsSavedOnlyWithAName()
        Run("ribbon 律所信息", "set 律所信息 TextBox1 """"")
        ' An empty 企业名称 is refused and the form stays open; a named save writes 律所名称 and closes
        ' it.
        Assert.Contains("企业名称必须输入!", Run("click 律所信息 Button1"))
        Assert.True(Forms("律所信息").Opened)
        Run("set 律所信息 TextBox1 新律所", "click 律所信息 Button1")
        Assert.Equal("新律所", Scalar("select 律所名称 from 律所"))
        Assert.False(Forms("律所信息").Opened)
    End Sub

    <Fact>
    Public Sub Trainings()
        Seed("insert into 法律培训(培训名称,培训类型) values ('合同法','内训'),('劳动法','外训')")
        ' Button1 searches 培训名称; 新增 opens 律师助手, where an empty 培训类型 is refused and Button11
        ' restores 内训.
        Run("ribbon 培训信息", "set 培训信息 TextBox1 合同", "click 培训信息 Button1")
        Assert.Equal("合同法", Tables("法律培训").Rows.Single()("培训名称"))
        Run("click 培训信息 新增", "cell 法律培训 培训类型 """"")
        Assert.True(Forms("律师助手").Opened)
        Assert.Contains("请输入【培训类型】!", Run("click 律师助手 Button1"))
        Run("click 律师助手 Button11")
        Assert.Equal("内训", Tables("法律培训").Current("培训类型"))
        ' After 外训 is saved no row has 内训, and the delete leaves one of the two rows.
        Run("click 培训信息 新增", "cell 法律培训 培训类型 外训", "click 律师助手 Button1")
        Assert.Equal(0L, Scalar("select count(*) from 法律培训 where 培训类型='内训'"))
        Run("answer yes", "click 培训信息 删除")
        Assert.Equal(1L, Count("法律培训"))
    End Sub

    <Fact>
    Public Sub CopyrightsPatentsTrademarksAndAuthorisations()
        Seed("insert into 版权信息(作品名称,作者,著作权人) values ('书','甲','乙'),('画','丙','丁')",
             "insert into 专利信息(专利名称,专利类型,发明人) values ('锁','发明','甲'),('门','外观','乙')",
             "insert into 商标信息(商标名称,商标分类) values ('红','9'),('蓝','35')",
             "insert into 授权信息(授权名称) values ('代理'),('签约')")
        ' Fields are: ribbon form, table, searched column, search button, search text, edit form,
        ' save button, delete button, cancel click, edited column.
        For Each c In {"版权管理|版权信息|作品名称|Button1|画|版权编辑|Button6|Button1|版权编辑 取消|作者",
                       "专利管理|专利信息|专利名称|Button4|门|专利编辑|Button4|删除|专利编辑 取消|发明人",
                       "商标管理|商标信息|商标名称|搜索|蓝|商标编辑|Button1|Button3|商标编辑 Button3|商标分类",
                       "授权信息|授权信息|授权名称|Button3|签约||||授权编辑 取消|授权名称"}
            Dim w = c.Split("|"c)
            ' 版权管理 rows are deleted from 版权编辑; the other forms delete from their own ribbon form.
            Dim delete = If(w(0) = "版权管理", "版权编辑", w(0))
            Run("ribbon " & w(0), "set " & w(0) & " TextBox1 " & w(4), "click " & w(0) & " " & w(3))
            Assert.Equal(w(4), Tables(w(1)).Rows.Single()(w(2)))
            ' Cancelling undoes the 改 edit, keeps the searched row current and closes the edit
            ' form.
            Run("cell " & w(1) & " " & w(9) & " 改", "click " & w(8))
            Assert.Equal(w(4), Tables(w(1)).Current(w(2)))
            Assert.False(Forms(w(8).Split(" "c)(0)).Opened)
            ' 授权信息 has no edit form, so its save checks are skipped and its delete falls back to
            ' Button4.
            If w(5) > "" Then
                Run("cell " & w(1) & " " & w(9) & " """"")
                Assert.Contains("请输入【" & w(9) & "】", Run("click " & w(5) & " " & w(6)))
                Run("cell " & w(1) & " " & w(9) & " 新", "click " & w(5) & " " & w(6))
                Assert.Equal(1L, Scalar("select count(*) from " & w(1) & " where " & w(9) & "='新'"))
            End If
            Run("answer yes", "click " & delete & " " & If(w(7) > "", w(7), "Button4"))
            Assert.Equal(1L, Count(w(1)))
        Next
    End Sub
    <Fact>
    Public Sub CaseLawLibraryTreeSearchAndCategories()
        Seed("insert into 案例法规库(主题,类型,分类,关键词1,delflag) values ('买卖','案例','民法典','合同',0),('设立','法规','公司法','股东',0),('租赁','法规','民法典','房屋',0),('旧','案例','刑法','合同',1)")
        Run("ribbon 案例法规")
        Assert.Equal("显示所有行", CType(Forms("案例法规").Controls("TreeView1"), WinForm.TreeView).Nodes(0).Text)
        Assert.Empty(Tables("案例法规库").Rows)
        ' Node 法律\民法典 shows 买卖 and 租赁, the rows whose 分类 is 民法典.
        Run("node 案例法规 TreeView1 法律\民法典")
        Assert.Equal({"买卖", "租赁"}, Tables("案例法规库").Rows.Select(Function(r) r("主题")))
        ' TextBox1 narrows by keyword: 合同 leaves 买卖; adding type 法规 leaves nothing, since the 合同
        ' rows are 案例 or deleted.
        Run("set 案例法规 TextBox1 合同", "fire 案例法规 TextBox1 TextChanged")
        Assert.Equal("买卖", Tables("案例法规库").Rows.Single()("主题"))
        Run("set 案例法规 ComboBox1 法规", "fire 案例法规 TextBox1 TextChanged")
        Assert.Empty(Tables("案例法规库").Rows)
        ' With the text blank and type 法规, the view holds 设立 and 租赁.
        Run("set 案例法规 TextBox1 """"", "set 案例法规 ComboBox1 法规", "fire 案例法规 TextBox1 TextChanged")
        Assert.Equal(2, Tables("案例法规库").Rows.Count)
        ' The 分类 picker sets 民法典 on row 0 (设立), and Button2 of 案例法规编辑 puts back its stored 公司法.
        Run("select 案例法规库 0", "open 分类下拉", "node 分类下拉 TreeView1 法律\民法典 dblclick")
        Assert.Equal("民法典", Tables("案例法规库").Current("分类"))
        Run("open 案例法规编辑", "click 案例法规编辑 Button2")
        Assert.Equal("公司法", Tables("案例法规库").Current("分类"))
        Run("click 法规分类 Button10")
        ' Button10 adds a category and an empty 名称 is refused; saving 刑法 makes five rows, so four
        ' existed before, and 删除 removes the new one.
        Assert.Contains("名称不允许为空!", Run("click 法规分类 Button1"))
        Run("cell 法规库分类 名称 刑法", "click 法规分类 Button1")
        Assert.Equal(5L, Count("法规库分类"))
        Run("click 法规分类 删除")
        Assert.Equal(4L, Count("法规库分类"))
    End Sub

    <Fact>
    Public Sub OrganisationAndReferenceLists()
        ' Fields are: ribbon form, table, add, save and delete buttons, name column; '-' means the
        ' row comes from addnew, and a blank name column skips the empty-name check and fills
        ' 部门名称.
        For Each c In {"公司层级|公司层级|新增|保存|Button1|公司层级", "公司机构|公司机构|Button6|保存|Button10|公司名称", "部门信息|部门|Button1|Button2|Button4|",
                       "业务类型|业务类型|添加|保存|删除|业务名称", "事务类型|事务类型|-|BtnSave|删除|类型名称", "受理机关|受理机关|Button5|Button4|Button3|名称"}
            Dim w = c.Split("|"c)
            Dim form = "click " & w(0) & " "
            Run("ribbon " & w(0), If(w(2) = "-", "addnew " & w(1), form & w(2)))
            If w(5) > "" Then Assert.Contains("名称不允许为空!", Run(form & w(3)))
            Run("cell " & w(1) & " " & If(w(5) > "", w(5), "部门名称") & " 甲", form & w(3))
            Assert.Equal(1L, Count(w(1)))
            Run(form & w(4))
            Assert.Equal(0L, Count(w(1)))
        Next
        ' A 公司层级 entry becomes the ComboList of 公司机构's 公司层级 column once that form reopens.
        Run("addnew 公司层级", "cell 公司层级 公司层级 总部", "close 公司机构", "ribbon 公司机构")
        Assert.Equal("总部", Tables("公司机构").Cols("公司层级").ComboList)
    End Sub

    <Fact>
    Public Sub WorkflowTemplatesAndTheirSteps()
        Run("ribbon 流程模板", "click 流程模板 新增", "cell 工作流程模板 模板名称 诉讼")
        Assert.True(Forms("模板编辑").Opened)
        ' Two steps are added and the second is deleted before 保存, so one 立案 step is stored under
        ' the template's _Identify.
        Run("click 模板编辑 明细新增", "cell 工作流程模板.模板明细 流程节点 立案", "click 模板编辑 明细新增", "cell 工作流程模板.模板明细 流程节点 作废", "click 模板编辑 明细删除", "click 模板编辑 保存")
        Assert.Equal("立案", Scalar("select 流程节点 from 模板明细 where 模板ID=(select _Identify from 工作流程模板 where 模板名称='诉讼')"))
        Assert.Equal(1L, Count("模板明细"))
        Run("cell 工作流程模板 说明 改", "click 模板编辑 取消")
        Assert.Equal("", Tables("工作流程模板").Current("说明"))
        Run("click 流程模板 删除")
        Assert.Empty(Tables("工作流程模板").Rows)
    End Sub

    <Fact>
    Public Sub ListFormsLoadTheirRowsWhenOpened()
        Scalar("insert into 案件进展(案件进展,完成) values ('甲',0),('乙',1)")
        Scalar("insert into 保全信息(保全类型) values ('冻结'),('扣押'),('扣押'),('查封')")
        ' Expected counts: one unfinished progress row (甲) for each of the first two forms, then
        ' 1, 2 and 1 rows of 冻结, 扣押 and 查封; each data table is empty until its ribbon form opens.
        For Each c In {"未完成阶段|1", "未完成工作|1", "冻结信息|1", "扣押信息|2", "查封信息|1"}
            Dim w = c.Split("|"c)
            Assert.Empty(DataTables(w(0)).DataRows)
            Run("ribbon " & w(0))
            Assert.Equal(CInt(w(1)), DataTables(w(0)).DataRows.Count)
        Next
    End Sub

    <Fact>
    Public Sub MainWindowOpensRemindersAndReadClearsThem()
        Seed("insert into 提醒(内容) values ('开庭'),('交费')")
        Run("open 主界面")
        Assert.True(Forms("提醒").Opened)
        Run("click 提醒 BtnRead")
        Assert.Equal(0L, Count("提醒"))
    End Sub

    <Fact>
    Public Sub ColumnsMoveAndTheirWidthsAreWritten()
        ' With 案件名称 at index 1, RightImg moves it to 2, and two Button4 clicks move it left to 0.
        Run("ribbon 案件信息", "select 案件信息 0 案件名称", "click 案件信息 RightImg")
        Assert.Equal(2, Tables("案件信息").Cols("案件名称").Index)
        Run("click 案件信息 Button4", "click 案件信息 Button4")
        Assert.Equal("案件名称", Tables("案件信息").Cols(0).Name)
        Assert.Contains("列位置已保存!", Run("click 案件信息 Button1"))
        ' Button1 writes name,width pairs joined by '|' to setcol.txt in the new order.
        Assert.StartsWith("案件名称,100|系统编号,100|案号,100|", File.ReadAllText(Path.Combine(Folder, "setcol.txt")))
    End Sub

    <Fact>
    Public Sub ButtonsOpenAndCloseTheirForms()
        ' Each entry is the form, the button clicked, and the form that click must open.
        For Each c In {"登录 设置服务器 服务器设置", "关于 Button5 软件注册", "登录 Button7 找回密码", "用户管理 Button6 分组管理", "用户管理 Button5 增加用户"}
            Dim w = c.Split(" "c)
            Run("click " & w(0) & " " & w(1))
            Assert.True(Forms(w(2)).Opened, c)
        Next
        ' Each entry is a form and the click that must close it after it opens.
        For Each c In {"软件注册 关闭", "关于 Button2", "找回密码 Button1", "在线注册 Button4", "服务器设置 Button5", "增加用户 Button7", "更改用户 Button7", "数据权限 Button12", "修改密码 Button7", "分组管理 Button2"}
            Dim w = c.Split(" "c)
            Run("open " & w(0), "click " & c)
            Assert.False(Forms(w(0)).Opened, c)
        Next
    End Sub
End Class
