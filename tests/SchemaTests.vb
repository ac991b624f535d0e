Imports System.Text.RegularExpressions

''' <summary>The two schema upgrades of 004, run on a lawfare.mdb made older by hand.</summary>
Public Class SchemaTests
    Inherits HostTest

    ''' <summary>Reopens the project on a lawfare.mdb without what the upgrades add, with the flag row of type set to '1'.</summary>
    Private Sub OpenOlder(ByVal type As String)
        ' Closes the project before deleting its database, so that the next Open works from the
        ' edited lawfare.sql.
        Host.Close()
        File.Delete(Path.Combine(Folder, "lawfare.mdb"))
        Dim sql = File.ReadAllText(Path.Combine(Folder, "lawfare.sql"))
        ' Removes the 书记员 column and everything after it up to the closing parenthesis of that
        ' CREATE statement.
        sql = Regex.Replace(sql, ", \[书记员\][^)]*\);", ");")
        sql = sql.Replace(", [待办] BIT DEFAULT 0, [完成] BIT DEFAULT 0", "")
        ' Because .* stops at the end of the line, only the CREATE line of each of these five
        ' tables, and of views starting 未完成, is removed.
        sql = Regex.Replace(sql, "CREATE (TABLE \[(公司机构|公司层级|对方当事人|工作流程模板|模板明细)\]|VIEW \[未完成).*", "")
        File.WriteAllText(Path.Combine(Folder, "lawfare.sql"), sql)
        ' Raises only the flag of the row whose type is given. A type that matches no row leaves
        ' every flag at 0.
        Scalar("update {update} set updateflag='1' where type=@p0", "update", type)
        Host.Open(Folder)
    End Sub

    Private Function Columns(ByVal table As String) As List(Of String)
        ' "where 0" returns no rows, but the reader still lists the columns.
        Return New SQLCommand With {.ConnectionName = "lawfare", .CommandText = "select * from {" & table & "} where 0"}.ExecuteReader().DataCols.Select(Function(c) c.Name).ToList()
    End Function

    <Fact>
    Public Sub UpdatetableAddsTheMissingColumnsAndTables()
        OpenOlder("update")
        ' The 'add' flag is raised too, to show that updatetable leaves it at '1'.
        Scalar("update {update} set updateflag='1' where type='add'", "update")
        Assert.DoesNotContain("书记员", Columns("案件信息"))
        Dim out = Run("call updatetable")
        Assert.Contains("更新完成,请重启软件!", out)
        ' After its message, updatetable closes the project itself.
        Assert.True(Host.Closed)
        Assert.Equal("0", Scalar("select updateflag from {update} where type='update'", "update"))
        Assert.Equal("1", Scalar("select updateflag from {update} where type='add'", "update"))
        Assert.Contains("执行情况", Columns("案件信息"))
        Assert.Contains("书记员", Columns("案件信息"))
        Assert.Equal({"_Identify", "案件编号", "案件进展", "日期", "待办", "完成"}, Columns("案件进展"))
        Assert.Equal({"_Identify", "编号", "公司层级", "备注"}, Columns("公司层级"))
        Assert.Contains("委托代理人", Columns("对方当事人"))
        Assert.Contains("承办人", Columns("公司机构"))
        Scalar("insert into {公司机构}(公司名称) values ('甲')")
        ' A table created by the upgrade starts numbering at 1.
        Assert.Equal(1L, Scalar("select _Identify from {公司机构}"))
    End Sub

    <Fact>
    Public Sub SecondUpgradeAddsTheWorkflowTablesToLawfare()
        ' The 'add' row first: updatetable reads the 'update' row, whichever comes first.
        Scalar("update {update} set type=case type when 'add' then 'update' else 'add' end", "update")
        OpenOlder("add")
        ' Only the 'add' flag is raised, so updatetable prints nothing. updatetable2 does the
        ' upgrade and closes the project.
        Assert.DoesNotContain("更新完成", Run("call updatetable"))
        Assert.Contains("项目已关闭", Run("call updatetable2"))
        Assert.Equal("0", Scalar("select updateflag from {update} where type='add'", "update"))
        Assert.Equal({"_Identify", "模板名称", "说明"}, Columns("工作流程模板"))
        Assert.Equal({"_Identify", "模板ID", "流程节点", "顺序"}, Columns("模板明细"))
    End Sub

    <Fact>
    Public Sub FlagAtZeroChangesNothing()
        ' "none" matches no row, so both upgrades find every flag at 0.
        OpenOlder("none")
        Dim out = Run("call updatetable", "call updatetable2")
        Assert.DoesNotContain("更新完成", out)
        Assert.False(Host.Closed)
        Assert.DoesNotContain("书记员", Columns("案件信息"))
        Assert.DoesNotContain("工作流程模板", Connections("lawfare").GetTableNames())
    End Sub
End Class
