Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

''' <summary>Excel export read back with NPOI, and backup and restore of lawfare.mdb.</summary>
Public Class FileTests
    Inherits HostTest

    ''' <summary>
    ''' The workbook reads the stream when it is built, so the returned sheet stays usable after
    ''' Using closes the file.
    ''' </summary>
    Private Shared Function Sheet(ByVal file As String) As ISheet
        Using f = IO.File.OpenRead(file)
            Return New HSSFWorkbook(f).GetSheetAt(0)
        End Using
    End Function

    ''' <summary>
    ''' Each cell becomes its ToString text, so header rows compare as plain strings.
    ''' </summary>
    Private Shared Function Texts(ByVal row As IRow) As String()
        Return row.Cells.Select(Function(c) c.ToString()).ToArray()
    End Function

    <Fact>
    Public Sub ExportsWriteWhatTheTableShowsAndTheWorkRecordDates()
        Seed("insert into 案件信息(系统编号,案件名称,标的额) values ('A1','甲',5),('B2','乙',12.5)",
             "insert into 顾问单位(单位编码,单位名称) values ('G1','丙')",
             "insert into 工作记录(单位ID,开始时间,结束时间,工作内容) values ('G1','2024-01-05','2024-01-06','审合同'),('G2','2024-02-01',NULL,'别家')")
        ' Only B2 passes the filter and the hidden 系统编号 is not written, so the export follows the
        ' view, not the whole table.
        Tables("案件信息").Filter = "标的额 > 10"
        Tables("案件信息").Cols("系统编号").Visible = False
        Dim cases = Path.Combine(Folder, "案件.xls"), work = Path.Combine(Folder, "工作.xls")
        Dim out = Run("answer " & cases, "click 案件信息 案件导出", "select 顾问单位 0", "answer " & work, "click 顾问单位 顾问工作记录导出")
        Assert.Contains("[SaveFileDialog] Excel文件|*.xls -> " & work, out)
        Dim s = Sheet(cases)
        Assert.Equal({"案件名称", "案号"}, Texts(s.GetRow(0)).Take(2))
        Assert.Equal(1, s.LastRowNum)
        Assert.Equal("乙", s.GetRow(1).GetCell(0).StringCellValue)
        ' With 系统编号 hidden, column 11 holds 标的额 as a number, not text.
        Assert.Equal(12.5, s.GetRow(1).GetCell(11).NumericCellValue)
        s = Sheet(work)
        Assert.Equal({"单位ID", "开始时间", "结束时间"}, Texts(s.GetRow(0)).Take(3))
        ' The G2 record belongs to another unit, so the sheet holds a header and one data row.
        Assert.Equal(1, s.LastRowNum)
        Assert.Equal("G1", s.GetRow(1).GetCell(0).StringCellValue)
        Assert.Equal(#1/5/2024#, s.GetRow(1).GetCell(1).DateCellValue)
        ' Date cells are written as dates with the yyyy-MM-dd format, not as text.
        Assert.Equal("yyyy-MM-dd", s.GetRow(1).GetCell(2).CellStyle.GetDataFormatString())
        Assert.Equal("审合同", s.GetRow(1).GetCell(8).StringCellValue)
    End Sub

    <Fact>
    Public Sub RestoreBringsBackTheBackedUpRows()
        Dim backup = Directory.CreateDirectory(Path.Combine(Folder, "备份")).FullName
        Dim out = Run("answer " & backup, "click 数据备份 Button6")
        Assert.Contains("[消息] 备份完成! -> OK", out)
        Assert.True(IO.File.Exists(Path.Combine(backup, "lawfare.mdb")))
        ' Deleting the only 律所 row between backup and restore shows that restore brings the saved
        ' file back.
        Scalar("delete from 律所")
        out = Run("answer yes", "answer " & backup, "click 数据备份 还原")
        Assert.Contains("[消息] 还原完成! -> OK", out)
        Assert.Equal(1L, Scalar("select count(*) from 律所"))
        ' The loaded table is read again so the restored row shows through the host as well as
        ' through SQL.
        DataTables("律所").Load()
        Assert.Equal(1, DataTables("律所").DataRows.Count)
    End Sub

    <Fact>
    Public Sub CancelledDialogsWriteAndRestoreNothing()
        Dim out = Run("click 授权信息 导出", "click 数据备份 Button6", "answer no", "click 数据备份 还原", "answer yes", "click 数据备份 还原")
        Assert.Contains("[SaveFileDialog] Excel文件|*.xls -> Cancel", out)
        Assert.Contains("-> No", out)
        ' Splitting on the cancelled folder-dialog line gives one more piece than its count, so 2
        ' means both backup and the confirmed restore stopped there.
        Assert.Equal(2, out.Split({"[FolderBrowserDialog] 选择备份文件存放的文件夹 -> Cancel"}, StringSplitOptions.None).Length - 1)
        Assert.DoesNotContain("完成", out)
        Assert.Empty(Directory.GetFiles(Folder, "*.xls"))
    End Sub
End Class
