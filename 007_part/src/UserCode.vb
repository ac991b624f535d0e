' Each public Sub handles a Foxtable ribbon button click and ignores its event argument. Most
' handlers open one form by name through OO_00oOO, passing Integer.MaxValue for both Open
' arguments. Some then set OO_00oOO.MainTable, and the rest leave MainTable as the last handler
' set it. Two handlers share state through the Filter of the 案例法规库 table: one sets it and the
' other clears it, and no other handler touches it. Option Compare Text makes string comparisons
' in this module ignore case.
Option Compare Text

Imports Foxtable

Public Module UserCode

    Public Sub Axr4glxPBe9wks8VP(ByVal e As Foxtable.RibbonButtonEventArgs)
        ' The form is opened before MainTable is reassigned, so the form opens while MainTable
        ' still holds the previous handler's table. Every handler that changes MainTable follows
        ' the same order.
        OO_00oOO.Forms("合同信息").Open(Integer.MaxValue, Integer.MaxValue)
        OO_00oOO.MainTable = OO_00oOO.Tables("合同信息")
    End Sub

    Public Sub Axj1bUxMhrcw820Tx(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("顾问单位").Open(Integer.MaxValue, Integer.MaxValue)
        OO_00oOO.MainTable = OO_00oOO.Tables("顾问单位")
    End Sub

    Public Sub ABuHu4yBLl04w9f50(ByVal e As Foxtable.RibbonButtonEventArgs)
        ' Handlers without a MainTable line, like this one, leave MainTable as it was. After
        ' clicking 合同信息 and then 案件统计, MainTable is still 合同信息.
        OO_00oOO.Forms("案件统计").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub A1OW024ecGD5Gsf7i(ByVal e As Foxtable.RibbonButtonEventArgs)
        ' Setting the filter before Open means it is already on the table when the form appears.
        ' The filter stays after the form closes, until the 案件信息 handler clears it.
        OO_00oOO.Tables("案例法规库").Filter = "_Identify is null"
        OO_00oOO.Forms("案例法规").Open(Integer.MaxValue, Integer.MaxValue)
        ' Here the table name 案例法规库 differs from the form name 案例法规, so renaming one does not
        ' rename the other.
        OO_00oOO.MainTable = OO_00oOO.Tables("案例法规库")
    End Sub

    Public Sub AklnA4PQx2TfbqbZr(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("法规分类").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub AkX8jKETAswujB0hH(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("流程模板").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub AH4W3IWBvxE4AVOru(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("未完成阶段").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub AONIn7dFLGKlTlq6E(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("律所信息").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub A9vCH66aLsuZF3jyN(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("关于").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' The only handler that opens no form and leaves both MainTable and filters untouched.
    ''' </summary>
    Public Sub AOnj0FE02P4fZbwNK(ByVal e As Foxtable.RibbonButtonEventArgs)
        '保存模板信息。请小心使用，只有设计好的界面不再变化时才能使用
        '直接运行此过程会将模板保存到磁盘，下次启动程序时自动加载
        Syscmd.Project.Update()
    End Sub

    Public Sub AUFm4qNMcGDOjenYE(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("案件收入").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub AGc4OfBGC2h6Wvp95(ByVal e As Foxtable.RibbonButtonEventArgs)
        ' Clearing the filter set by the 案例法规 handler means rows with a non-null _Identify are no
        ' longer hidden. Because this runs before the form opens, the form sees all of 案例法规库, and
        ' so does any later view of that table.
        OO_00oOO.Tables("案例法规库").Filter = ""
        OO_00oOO.Forms("案件信息").Open(Integer.MaxValue, Integer.MaxValue)
        OO_00oOO.MainTable = OO_00oOO.Tables("案件信息")
    End Sub

    Public Sub AHMnCbUOGKT8YmzOu(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("收支类型").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub AdvA2tSmHI6LbSDJq(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("部门信息").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub AAsOceTQ9QlDirqeY(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("培训信息").Open(Integer.MaxValue, Integer.MaxValue)
        ' The form is 培训信息 but the table is 法律培训, so both names must be kept in step by hand.
        ' 发票管理/发票记录, 版权管理/版权信息, 专利管理/专利信息, 收支管理/收支记录 and 商标管理/商标信息 follow the same split.
        OO_00oOO.MainTable = OO_00oOO.Tables("法律培训")
    End Sub

    Public Sub A3HpOHvyEr5jnaPUK(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("公司机构").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub Ag2RuAN14ub2jNwTf(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("发票管理").Open(Integer.MaxValue, Integer.MaxValue)
        ' Only the table lookup uses 发票记录. A mismatch between form and table here would leave
        ' MainTable pointing somewhere the opened form does not show.
        OO_00oOO.MainTable = OO_00oOO.Tables("发票记录")
    End Sub

    Public Sub APaYDXRWhwdbCKaLE(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("版权管理").Open(Integer.MaxValue, Integer.MaxValue)
        OO_00oOO.MainTable = OO_00oOO.Tables("版权信息")
    End Sub

    Public Sub ANSfdRalu3YofL0fc(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("咨询记录").Open(Integer.MaxValue, Integer.MaxValue)
        OO_00oOO.MainTable = OO_00oOO.Tables("咨询记录")
    End Sub

    Public Sub AetpzvNIapmcqVQ8a(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("查封信息").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub ATdsBDA2Qf2jg16Je(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("授权信息").Open(Integer.MaxValue, Integer.MaxValue)
        OO_00oOO.MainTable = OO_00oOO.Tables("授权信息")
    End Sub

    Public Sub ALpzkPWYtKUVJFAQa(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("数据备份").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub AerVHJ16GHX6jXviH(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("提醒").Open(Integer.MaxValue, Integer.MaxValue)
        OO_00oOO.MainTable = OO_00oOO.Tables("提醒")
    End Sub

    Public Sub A68ZtbgnYA6pivDFt(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("合同类型").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub AAcAr0CH0NmlgzQor(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("扣押信息").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub AZRgb70a0r5PsfuWx(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("专利管理").Open(Integer.MaxValue, Integer.MaxValue)
        OO_00oOO.MainTable = OO_00oOO.Tables("专利信息")
    End Sub

    Public Sub AYPP8GQ8Pr1lvmHN1(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("收支管理").Open(Integer.MaxValue, Integer.MaxValue)
        OO_00oOO.MainTable = OO_00oOO.Tables("收支记录")
    End Sub

    Public Sub AmD3Bq1Olz9TwKYbV(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("事务类型").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub AGVkHTG6EGZ8essiX(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("业绩统计").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub ATkti1lGUhbw3pPva(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("未完成工作").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub Aoev89lSMp7hlmkxE(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("合同模板").Open(Integer.MaxValue, Integer.MaxValue)
        OO_00oOO.MainTable = OO_00oOO.Tables("合同模板")
    End Sub

    Public Sub Aq0uxDVj7fMaYcejg(ByVal e As Foxtable.RibbonButtonEventArgs)
        ' 收支统计1 and 收支统计 are separate forms with separate buttons, and neither sets MainTable.
        ' Merging them needs both handlers updated.
        OO_00oOO.Forms("收支统计1").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub AQA7HjIXrELFKIMup(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("商标管理").Open(Integer.MaxValue, Integer.MaxValue)
        OO_00oOO.MainTable = OO_00oOO.Tables("商标信息")
    End Sub

    Public Sub A5q9Zbv7M0hdAED34(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("冻结信息").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub ARbD2huKmJ7y27ZT9(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("律师信息").Open(Integer.MaxValue, Integer.MaxValue)
        ' The form and table share the name 律师信息, as with 合同信息, 咨询记录, 授权信息, 提醒 and 合同模板.
        OO_00oOO.MainTable = OO_00oOO.Tables("律师信息")
    End Sub

    Public Sub AZQRoYupz0yYqb5XZ(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("公司层级").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub AfKSd4exepE4joDe8(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("业务类型").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub AGrxBulyYVtSccmXS(ByVal e As Foxtable.RibbonButtonEventArgs)
        OO_00oOO.Forms("收支统计").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub AJYQlLTRjmcfMLE2D(ByVal e As Foxtable.RibbonButtonEventArgs)
        ' Like every form-only handler, this opens 受理机关 with the same Integer.MaxValue pair and
        ' changes no table state.
        OO_00oOO.Forms("受理机关").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

End Module
