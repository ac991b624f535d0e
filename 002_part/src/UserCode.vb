' Syncs the TreeView1 checkboxes to the current group row's permission list on double-click,
' skipping the administrator group and clearing every check when the list is empty.
Option Compare Text
Imports Foxtable

Public Module UserCode
    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        ' Cancels the grid's default double-click handling.
        e.Cancel = True
        Dim tv As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
        If Tables("分组管理_Table1").Current("gname") = "管理员" Then
            MessageBox.Show("管理员默认拥有所有权限!")
            Exit Sub
        End If
        Dim qx As String = Tables("分组管理_Table1").Current("qx")
        If qx = "" Then
            For Each n As Foxtable.WinForm.TreeNode In tv.AllNodes
                n.Checked = False
            Next
            tv.ExpandAll()
            Exit Sub
        End If
        Dim qxl As New List(Of String)
        qxl.AddRange(qx.Split(","))
        Dim merl As New List(Of String)
        ' Each comma-separated entry is split on "|", and its second part is kept as a node name,
        ' so "a|Save" yields "Save".
        For i As Integer = 0 To qxl.Count - 1
            Dim a As New List(Of String)
            a.AddRange(qxl(i).Split("|"))
            merl.Add(a(1))
        Next
        For Each n As Foxtable.WinForm.TreeNode In tv.AllNodes
            ' Assigns every node, so nodes missing from the list are unchecked.
            n.Checked = merl.Contains(n.Name)
        Next
        tv.ExpandAll()
    End Sub
End Module
