''' <summary>The statistics forms on cases, income and expense and work records of two years, against figures worked out by hand.</summary>
Public Class StatisticsTests
    Inherits HostTest

    ''' <summary>Five cases of year y (4 types; 代理费 73000) and three of y - 1.</summary>
    Private Sub Cases(ByVal y As Integer)
        ' @p0 and @p1 are the year strings, and || joins each one to a month and day to make the
        ' 受理日期. For year y, 标的额 is 350000, 代理费 73000 and 扣除税费 4380. For p, the sums are 380000,
        ' 46000 and 2760.
        Dim p = y - 1
        Scalar("insert into 案件信息(案件名称,案件类型,案由分类,当事人,主办律师,受理日期,标的额,代理费,扣除税费) values " &
             "('A1','民事','合同纠纷','甲','张律师',@p0||'-03-05',100000,10000,600),('A2','民事','合同纠纷','乙','李律师',@p0||'-03-20',200000,20000,1200)," &
             "('A3','刑事','诈骗罪','丙','张律师',@p0||'-07-10',0,30000,1800),('A4','行政诉讼','行政处罚','丁','李律师',@p0||'-07-15',50000,5000,300)," &
             "('A5','非诉','合同审查','戊','张律师',@p0||'-11-02',0,8000,480),('B1','民事','侵权纠纷','己','张律师',@p1||'-05-08',300000,25000,1500)," &
             "('B2','刑事','诈骗罪','庚','李律师',@p1||'-05-20',0,15000,900),('B3','民事','合同纠纷','辛','张律师',@p1||'-12-01',80000,6000,360)", "sqldb", CStr(y), CStr(p))
        ' With no SQL, Seed only reloads every table.
        Seed()
    End Sub

    <Fact>
    Public Sub BusinessStatisticsLabelsAndCharts()
        Cases(Date.Today.Year)
        Run("open 业绩统计")
        ' The labels show 350000 as 35万元, 73000 as 7.3万元 and 4380 rounded to 0.44万元, with the five
        ' cases of this year.
        Assert.Equal({"累计标的额: 35万元", "累计律师费: 7.3万元", "公司挽回损失: 0.44万元", "案件数: 5"}, {"Label1", "Label2", "Label3", "Label6"}.Select(Function(l) Forms("业绩统计").Controls(l).Text))
        ' Years without cases, or without cases of a type, count as 0.
        Assert.Equal(6, Tables("综合统计").Rows.Count)
        ' Last year had no 非诉 case, so that series shows 0万 and 0%.
        Assert.Contains("系列 非诉(0)万 | 标签=0% | Y=0", Run("set 业绩统计 NumericComboBox1 " & (Date.Today.Year - 1), "click 业绩统计 统计", "get 业绩统计 Chart3"))
        Run("set 业绩统计 NumericComboBox1 " & Date.Today.Year)
        Dim out = Run("click 业绩统计 统计", "click 业绩统计 统计", "get 业绩统计 Chart2", "get 业绩统计 Chart3", "click 业绩统计 Button5", "get 业绩统计 Chart4")
        ' This year's cases fall into four types, one row each.
        Assert.Equal(4, Tables("业务统计").Rows.Count)
        ' 民事 has 2 of the 5 cases, which is 40%, and 刑事 has 1, which is 20%.
        Assert.Contains("系列 民事(2) | 标签=40% | Y=2" & Environment.NewLine & "系列 刑事(1) | 标签=20% | Y=1", out)
        ' 行政诉讼 earned 5000, shown as 0.5万. 5000 / 73000 is 6.849%, rounded to 6.85%.
        Assert.Contains("系列 行政诉讼(0.5)万 | 标签=6.85% | Y=0.5", out)
        ' Causes come in name order. 合同纠纷 counts 2 (A1 and A2), and each other cause counts 1.
        Assert.Contains("[Bar] 案由分析" & Environment.NewLine & "系列  | 标签={#YVAL} | X=合同审查,合同纠纷,行政处罚,诈骗罪 | Y=1,2,1,1", out)
    End Sub

    <Fact>
    Public Sub CaseStatisticsOfTheChosenYear()
        ' With a fixed year, 2025 holds exactly the three B cases.
        Cases(2026)
        Run("open 案件统计", "set 案件统计 ComboBox1 2025", "click 案件统计 分析1")
        ' For 2025: 3 cases, 300000 + 80000 in 标的额, 25000 + 15000 + 6000 in fees, and 1500 + 900 +
        ' 360 in tax. Fees less tax give 43240.
        Assert.Equal({"3件", "380000元", "46000元", "2760元", "43240元"}, {"Label7", "Label8", "Label9", "Label10", "Label11"}.Select(Function(l) Forms("案件统计").Controls(l).Text))
        ' The year list begins with the current year.
        Assert.StartsWith(Date.Today.Year & "|", Forms("案件统计").Controls("ComboBox1").ComboList)
        Run("set 案件统计 ComboBox1 2024", "click 案件统计 分析1")
        ' 2024 has no cases, so the counts and sums show zero.
        Assert.Equal({"0件", "0元"}, {"Label7", "Label8"}.Select(Function(l) Forms("案件统计").Controls(l).Text))
    End Sub

    <Fact>
    Public Sub CrossTabsByYearAndMonthWithinTheDates()
        Cases(2026)
        Seed("insert into 收支记录(发生日期,收支类型,收入金额,支出金额) values ('2026-03-05','代理费',10000,NULL),('2026-03-20','代理费',20000,NULL)," &
             "('2026-03-25','诉讼费',NULL,2500),('2026-07-10','代理费',30000,NULL),('2026-07-12','差旅费',NULL,800),('2025-05-08','代理费',25000,NULL)," &
             "('2025-05-30','诉讼费',NULL,3000),('2025-12-01','代理费',6000,NULL)")
        Dim out = Run("open 案件收入", "set 案件收入 DateTimePicker1 2025-05-10", "set 案件收入 DateTimePicker2 2026-07-12", "click 案件收入 Button5", "show 案件收入_Table1",
                      "open 收支统计", "set 收支统计 DateTimePicker1 2025-01-01", "set 收支统计 DateTimePicker2 2026-12-31", "click 收支统计 BtnSearch", "show 收支统计_Table1",
                      "open 收支统计1", "set 收支统计1 DateTimePicker1 2026-01-01", "set 收支统计1 DateTimePicker2 2026-12-31", "click 收支统计1 Button1", "show 收支统计1_Table1")
        ' B1 (2025-05-08) and A5 (November) fall outside 2025-05-10 to 2026-07-12. That leaves 张律师
        ' with 6000 + 10000 + 30000 = 46000.
        Assert.Contains("0: 主办律师=张律师 | 2025年_12月_代理费=6000 | 2026年_3月_代理费=10000 | 2026年_7月_代理费=30000 | 合计_代理费=46000", out)
        ' The total row adds 李律师's B2 (15000) and A2 (20000). A4, dated 07-15, is excluded, which
        ' gives 81000.
        Assert.Contains("2: 主办律师=合计 | 2025年_5月_代理费=15000 | 2025年_12月_代理费=6000 | 2026年_3月_代理费=30000 | 2026年_7月_代理费=30000 | 合计_代理费=81000", out)
        Assert.Contains("2: 收支类型=诉讼费 | 2025年_5月_支出金额=3000 | 2026年_3月_支出金额=2500 | 合计_支出金额=5500", out)
        ' Income is 25000 + 6000 + 30000 + 30000 = 91000, and expense is 3000 + 2500 + 800 = 6300.
        Assert.Contains("3: 收支类型=合计 | 2025年_5月_收入金额=25000 | 2025年_5月_支出金额=3000 | 2025年_12月_收入金额=6000 | 2026年_3月_收入金额=30000 | 2026年_3月_支出金额=2500 | 2026年_7月_收入金额=30000 | 2026年_7月_支出金额=800 | 合计_收入金额=91000 | 合计_支出金额=6300", out)
        Assert.Contains("1: 年=2026 | 月=7 | 代理费_收入金额=30000 | 差旅费_支出金额=800 | 合计_收入金额=30000 | 合计_支出金额=800", out)
        ' For 2026 alone, income is 10000 + 20000 + 30000 = 60000, and expense is 2500 + 800 =
        ' 3300.
        Assert.Contains("2: 代理费_收入金额=60000 | 差旅费_支出金额=800 | 诉讼费_支出金额=2500 | 合计_收入金额=60000 | 合计_支出金额=3300", out)
    End Sub

    <Fact>
    Public Sub AdvisoryReportOfOneClientWithinTheDates()
        ' Within 2025, GW1's records take 90 + 120 + 60 + 150 = 420 minutes, which is 7 hours.
        ' They charge 1500, and with the 顾问费 of 50000 that makes 51500. 51500 / 7 is 7357.14. The
        ' 2024 record and GW2 are left out.
        Seed("insert into 顾问单位(单位编码,单位名称,顾问费) values ('GW1','甲公司',50000),('GW2','乙公司',30000)",
             "insert into 工作记录(单位ID,开始时间,工作时长,收费金额,事务类型,业务类型) values ('GW1','2025-02-10 09:00:00',90,0,'咨询','合同')," &
             "('GW1','2025-02-20 14:00:00',120,500,'审查','合同'),('GW1','2025-05-06 10:00:00',60,0,'咨询','劳动'),('GW1','2025-11-03 09:00:00',150,1000,'出庭','诉讼')," &
             "('GW1','2024-06-01 09:00:00',300,2000,'出庭','诉讼'),('GW2','2025-03-01 09:00:00',240,0,'咨询','合同')")
        ' Row 0 is GW1, 甲公司.
        Dim out = Run("select 顾问单位 0", "open 顾问报表", "set 顾问报表 DateTimePicker1 2025-01-01", "set 顾问报表 DateTimePicker2 2025-12-31", "click 顾问报表 统计", "click 顾问报表 统计",
                      "get 顾问报表 Chart1", "get 顾问报表 Chart2", "show 顾问报表_Table1")
        ' GW1 has three 事务类型 and three 业务类型 in 2025, so each of the two charts gets three series.
        Assert.Equal({3, 3}, {"Chart2", "Chart3"}.Select(Function(c) CType(Forms("顾问报表").Controls(c), WinForm.Chart).SeriesList.Count))
        Assert.Equal({"顾问律所:  甲公司", "工作时长:7小时", "总费用:51500元", "工时费:7357.1元/小时"}, {"Label1", "Label4", "Label5", "Label6"}.Select(Function(l) Forms("顾问报表").Controls(l).Text))
        ' Monthly hours: February 1.5 + 2 = 3.5, May 1, November 2.5.
        Assert.Contains("X=1,2,3,4,5,6,7,8,9,10,11,12 | Y=0,3.5,0,0,1,0,0,0,0,0,2.5,0", out)
        ' 咨询 takes 90 + 60 = 150 minutes, which is 2.5 hours. 150 / 420 is 35.71%.
        Assert.Contains("系列 咨询(2.5小时) | 标签=35.71% | Y=150", out)
        Assert.Contains("1: 事务类型=咨询 | 2025年_2月_数量=1 | 2025年_2月_工作时长=1.5 | 2025年_5月_数量=1 | 2025年_5月_工作时长=1 | 合计_数量=2 | 合计_工作时长=2.5", out)
        Assert.Contains("3: 事务类型=合计 | 2025年_2月_数量=2 | 2025年_2月_工作时长=3.5 | 2025年_5月_数量=1 | 2025年_5月_工作时长=1 | 2025年_11月_数量=1 | 2025年_11月_工作时长=2.5 | 合计_数量=4 | 合计_工作时长=7", out)
        ' Opened again for the other client, the form starts afresh: no hours before 统计, then one slice.
        Run("close 顾问报表", "select 顾问单位 1", "click 顾问单位 顾问报表")
        Assert.Equal("", Forms("顾问报表").Controls("Label4").Text)
        Run("set 顾问报表 DateTimePicker1 2025-01-01", "set 顾问报表 DateTimePicker2 2025-12-31", "click 顾问报表 统计")
        ' GW2 has a single record in 2025, so there is one series.
        Assert.Single(CType(Forms("顾问报表").Controls("Chart2"), WinForm.Chart).SeriesList)
        Run("set 顾问报表 DateTimePicker1 2020-01-01", "set 顾问报表 DateTimePicker2 2020-12-31", "click 顾问报表 统计")
        ' No records fall in 2020, so the hours are 0.
        Assert.Equal("工作时长:0小时", Forms("顾问报表").Controls("Label4").Text)
    End Sub
End Class
