' Handles Foxtable project events: before outer data sources connect, it points each known source
' name at an Access (Jet OLEDB) file in the project folder; before outer tables load, it cancels
' three named tables; before closing, it empties 提醒 and saves. Option Compare Text makes these
' name checks ignore case.
Option Compare Text
Imports Foxtable
Imports Foxtable.Drawing
Imports Foxtable.Web
Imports System.Drawing
''' <summary>
''' 用户代码类,请不要在这里编写代码,如果你没有进行过更改,请不要删除这个类
''' </summary>
Public Module UserCode
#Region "对象定义"

#End Region

#Region "工程事件"
    ''' <summary>
    ''' 在外挂数据源连接之前发生
    ''' </summary>
    ''' <param name="e">包含事件数据的 Foxtable.BeforeConnectOuterDataSourceEventArgs</param>
    Public Sub AieGhNsjLOIn8syTi(ByVal e As BeforeConnectOuterDataSourceEventArgs)
        If e.Name = "lawfare" Then
            e.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & e.ProjectPath & "lawfare.mdb;Persist Security Info=False"
        End If
        If e.Name = "sqldb" Then
            ' "sqldb" gets the same lawfare.mdb file as "lawfare", so both names open one
            ' database.
            e.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & e.ProjectPath & "lawfare.mdb;Persist Security Info=False"
        End If

        If e.Name = "update" Then
            e.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & e.ProjectPath & "update.mdb;Persist Security Info=False"
        End If
    End Sub

    ''' <summary>
    ''' 加载完外挂表之前执行此事件
    ''' </summary>
    ''' <param name="e">包含事件数据的 Foxtable.BeforeLoadOuterTableEventArgs</param>
    Public Sub ArkrqvKqaMjdLM6mc(ByVal e As BeforeLoadOuterTableEventArgs)
        ' Cancel stops only the matching table from loading; other tables load normally.
        If e.DataTableName = "公司机构" Then
            e.Cancel = True
        End If
        If e.DataTableName = "公司层级" Then
            e.Cancel = True
        End If
        If e.DataTableName = "对方当事人" Then
            e.Cancel = True
        End If

    End Sub

#End Region

#Region "窗体事件"

#End Region

#Region "窗体事件——由MainForm转入"

#End Region

#Region "一般事件"

#End Region
    Public Sub BeforeCloseProject(ByVal e As Foxtable.BeforeCloseProjectEventArgs)


        For Each r As Row In Tables("提醒").Rows
            r.Delete()
        Next
        ' The deletions reach the data source only once this Save writes them back.
        Tables("提醒").Save()

    End Sub


End Module
