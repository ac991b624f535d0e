' Event handlers for a Foxtable project: every edit is cancelled, the current 案件信息 row filters two
' child tables, and attachments go into a subfolder named by the row's 案件名称.
Imports Foxtable


Public Module UserCode


#Region "***表格事件***"

    '可以选择需要的事件，然后用Ctrl+C和Ctrl+V组合键复制到本代码区进行编辑


    Sub PrepareEdit(ByVal e As RowColEventArgs)
        e.Cancel = True '让所有列只读
    End Sub
#End Region


#Region "***窗体事件***"

    '可以选择需要的事件，然后用Ctrl+C和Ctrl+V组合键复制到本代码区进行编辑
    '参数e可以在代码中修改，我们叫“事件参数”，表示事件的状态。

    Sub CurrentChanged(ByVal e As TableEventArgs)
        ' The filters apply only while the 案件信息 form is open.
        If Forms("案件信息").Opened = True Then
            Dim 支出凭证 As Table = Tables("案件信息_Table2")
            Dim table5 As Table = Tables("案件信息_Table5")
            Dim drt As Table = Tables("案件信息")

            ' With no current row, the filter "False" empties both child tables.
            If drt.Current Is Nothing Then
                支出凭证.Filter = "False"
                table5.Filter = "False"
            Else
                支出凭证.Filter = "案件编号 = '" & Replace(drt.Current("系统编号") & "", "'", "''") & "'"
                table5.Filter = "案件编号 = '" & Replace(drt.Current("系统编号") & "", "'", "''") & "'"

            End If
        End If

    End Sub


#End Region


#Region "***附件事件***"

    Sub BeforeAttachFile(ByVal e As Foxtable.BeforeAttachFileEvents)
        Dim dr As DataRow = e.DataRow
        ' The attachment is refused without 案件名称, because that value names the subfolder.
        If dr.IsNull("案件名称") Then
            MessageBox.Show("请先输入案件名称,系统会按照案件建立文件夹!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Cancel = True
        Else
            e.SubFolder = dr("案件名称")
        End If

    End Sub

#End Region

End Module
