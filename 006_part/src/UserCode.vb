' Keeps the 案例法规库 table's position on the row just made current while the 案件信息 form is open, and
' files attachments under a 案例法规库 subfolder.
Option Compare Text
Imports System.Data.OleDb
Imports Foxtable
Imports 企业法务管理系统单机版.Public

Public Module UserCode
    ''' <summary>
    ''' 在修改行的当前行后触发。
    ''' </summary>
    ''' <param name="e">Table:触发事件的表格;DataRow:触发事件的数据行;</param>
    Public Sub CurrentChanged(ByVal e As TableEventArgs)
        If Forms("案件信息").Opened AndAlso Not Tables("案件信息.案例法规库").Current Is Nothing And Not Tables("案例法规库").Current Is Nothing Then
            Dim dr As DataRow
            dr = e.Table.Current.DataRow
            Dim index As Integer
            ' A negative index means the row is absent, so the position moves only on a match.
            index = Tables("案例法规库").FindRow(dr)
            If index >= 0 Then
                Tables("案例法规库").Position = index
            End If
        End If
    End Sub

    Public Sub BeforeAttachFile(ByVal e As BeforeAttachFileEvents)
        '可以设置附件存放的二级目录，不设置则存放在一级目录
        e.SubFolder = "案例法规库"
    End Sub
End Module
