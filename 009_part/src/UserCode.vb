' While the 流程模板 form is open, filters 流程模板_Table2 to the child rows of the selected 工作流程模板 row.
Option Compare Text

Imports Foxtable

Public Module UserCode
#Region "表所有行查看时的事件"
    Public Sub CurrentChanged(ByVal e As TableEventArgs)

        '所在表为<工作流程模板>
        If Forms("流程模板").Opened Then
            Dim nTable As Table = Tables("流程模板_Table2")
            Dim wTable As Table = Tables("工作流程模板")
            If wTable.Current Is Nothing Then
                ' With no row selected, the always-false filter leaves the child grid empty.
                nTable.Filter = "False"
            Else
                ' The value goes in unquoted, so an _Identify of 5 gives the filter "模板ID = 5".
                nTable.Filter = "模板ID = " & wTable.Current("_Identify")
            End If
        End If




    End Sub
#End Region

End Module
