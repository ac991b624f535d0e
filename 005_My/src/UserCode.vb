' Keeps each row's 待办 and 完成 flags mutually exclusive: setting either to True clears the other and
' saves the row immediately.
Option Compare Text

Public Module UserCode



	''' <summary> 
	''' DataCol值改变后发生
	''' </summary>
    Public Sub DataColChanged(ByVal e As Foxtable.DataColEventArgs)

        If e.DataCol.Name = "待办" AndAlso e.NewValue = True Then
            e.DataRow("完成") = False
            e.DataRow.Save()
        End If

        If e.DataCol.Name = "完成" AndAlso e.NewValue = True Then
            e.DataRow("待办") = False
            e.DataRow.Save()
        End If

    End Sub

End Module
