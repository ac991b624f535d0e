' Applies flag-gated schema upgrades to the "lawfare" database, builds monthly serial numbers,
' maps USB drive letters to device serial segments through WMI, runs SQL on named connections, and
' checks stored registration. Each upgrade function reads its flag from the "update" connection
' and changes tables only when the flag is "1". It then resets the flag and exits the project, so
' the work happens once per raised flag. The SQL helpers take the connection name in Args(0) and
' the SQL text in Args(1). Option Compare Text makes the string tests and the Like pattern below
' case-insensitive.
Option Compare Text
Imports Foxtable

Namespace My
	' 注意: 此文件中的类的命名空间不能修改。
	Partial Class MyApplication

	End Class

End Namespace

Public Module UserCode
	''' <summary>
	''' The flag is cleared only after dbt.Close succeeds, so an exception during the column or
	''' table changes leaves it at "1" and the upgrade runs again on the next call.
	''' </summary>
	Public Function AAyhBUwq4WQS0E333(ByVal Args() As Object) As Object

		'EXE数据库更新代码
		Dim sqlCmd As New SQLCommand
		sqlCmd.ConnectionName = "update"
		sqlCmd.CommandText = "select updateflag from {update} where type='update'"
		' With no matching row the String holds Nothing, which VB compares as an empty string, so
		' the upgrade block is skipped.
		Dim updateflag As String = sqlCmd.ExecuteScalar()

		If updateflag = "1" Then

			'下面都是需要更新的代码

			Dim dbt As New ADOXBuilder("lawfare")

			dbt.Open()
			Dim tt As ADOXTable


			'添加案件信息字段
			tt = dbt.Tables("案件信息")

			' One sentinel column is checked per group, so 书记员 being present is taken to mean all
			' four columns of this group already exist.
			If OO_00oOO.DataTables("案件信息").DataCols.Contains("书记员") = False Then
				tt.AddColumn("书记员", ADOXType.Text, 16)
				tt.AddColumn("联系电话", ADOXType.Text, 20)
				tt.AddColumn("案件简介", ADOXType.Text, 255)
				tt.AddColumn("处理方案", ADOXType.Text, 100)
			End If


			'添加案件信息二审执行字段
			If OO_00oOO.DataTables("案件信息").DataCols.Contains("二审案号") = False Then


				tt.AddColumn("二审案号", ADOXType.Text, 30)
				tt.AddColumn("二审立案时间", ADOXType.DateTime, 16)
				tt.AddColumn("二审法官", ADOXType.Text, 50)
				tt.AddColumn("二审法官电话", ADOXType.Text, 30)
				tt.AddColumn("二审开庭时间", ADOXType.DateTime, 16)
				tt.AddColumn("二审开庭地点", ADOXType.Text, 50)
				tt.AddColumn("二审诉讼请求", ADOXType.Text, 200)
				tt.AddColumn("二审结果", ADOXType.Text, 16)
				tt.AddColumn("执行案号", ADOXType.Text, 30)
				tt.AddColumn("执行立案时间", ADOXType.DateTime, 16)
				tt.AddColumn("执行法官", ADOXType.Text, 50)
				tt.AddColumn("执行法官电话", ADOXType.Text, 30)
				tt.AddColumn("执行终结时间", ADOXType.DateTime, 16)
				tt.AddColumn("执行恢复时间", ADOXType.DateTime, 16)
				tt.AddColumn("执行情况", ADOXType.Text, 200)
			End If



			'添加案件进展字段
			Dim tt1 As ADOXTable

			tt1 = dbt.Tables("案件进展")
			If OO_00oOO.DataTables("案件进展").DataCols.Contains("待办") = False Then
				tt1.AddColumn("待办", ADOXType.YesNo, 16)
				tt1.AddColumn("完成", ADOXType.YesNo, 16)
			End If

			Dim tablenames As List(Of String)
			' Only 公司机构 is looked up, and the three tables are created together when it is absent.
			tablenames = OO_00oOO.Connections("lawfare").GetTableNames

			If tablenames.Contains("公司机构") = False Then

				Dim table As ADOXTable = dbt.NewTable("公司机构")
				With table
					.AddColumn("公司名称", ADOXType.Text, 30)
					.AddColumn("法人名称", ADOXType.Text, 20)
					.AddColumn("公司层级", ADOXType.Text, 20)
					.AddColumn("部门名称", ADOXType.Text, 20)
					.AddColumn("承办人", ADOXType.Text, 20)
					.AddColumn("联系方式", ADOXType.Text, 20)
				End With
				dbt.AddTable(table, True, True)

				Dim ta As ADOXTable = dbt.NewTable("公司层级")
				With ta
					.AddColumn("编号", ADOXType.Text, 16)
					.AddColumn("公司层级", ADOXType.Text, 20)
					.AddColumn("备注", ADOXType.Text, 30)
				End With
				dbt.AddTable(ta, True, True)

				Dim parties As ADOXTable = dbt.NewTable("对方当事人")
				With parties
					.AddColumn("公司名称", ADOXType.Text, 30)
					.AddColumn("法人名称", ADOXType.Text, 20)
					.AddColumn("个人名称", ADOXType.Text, 20)
					.AddColumn("联系方式", ADOXType.Text, 20)
					.AddColumn("委托代理人", ADOXType.Text, 20)
					.AddColumn("联系电话", ADOXType.Text, 20)
					.AddColumn("案件编号", ADOXType.Text, 20)
				End With
				dbt.AddTable(parties, True, True)


			End If

			dbt.Close()


			sqlCmd.CommandText = "update {update} set updateflag='0' where type='update'"
			sqlCmd.ExecuteNonQuery()
			' The project exits after the schema change, so the user must start it again before
			' the new columns and tables are used.
			MessageBox.Show("更新完成,请重启软件!")
			Syscmd.Project.Exit()
		End If

		Return Nothing
	End Function

	''' <summary>
	''' Follows the same flag pattern as the previous function, keyed on type 'add' instead of
	''' 'update'. It creates the workflow template tables and exits without a message.
	''' </summary>
	Public Function Ax18wlXTSEV8osezA(ByVal Args() As Object) As Object


		'EXE数据库更新代码
		Dim sqlCmd As New SQLCommand
		sqlCmd.ConnectionName = "update"
		sqlCmd.CommandText = "select updateflag from {update} where type='add'"
		Dim updateflag As String = sqlCmd.ExecuteScalar()

		If updateflag = "1" Then

			'下面都是需要更新的代码

			Dim dbt As New ADOXBuilder("lawfare")

			dbt.Open()


			Dim tablenames As List(Of String)
			tablenames = OO_00oOO.Connections("lawfare").GetTableNames

			If tablenames.Contains("工作流程模板") = False Then

				Dim table As ADOXTable = dbt.NewTable("工作流程模板")
				With table
					.AddColumn("模板名称", ADOXType.Text, 30)
					.AddColumn("说明", ADOXType.Text, 200)
				End With
				dbt.AddTable(table, True, True)

				Dim steps As ADOXTable = dbt.NewTable("模板明细")
				With steps
					.AddColumn("模板ID", ADOXType.Master, 16)

					.AddColumn("流程节点", ADOXType.Text, 30)
					.AddColumn("顺序", ADOXType.Text, 16)

				End With
				dbt.AddTable(steps, True, True)


			End If


			dbt.Close()


			sqlCmd.CommandText = "update {update} set updateflag='0' where type='add'"
			sqlCmd.ExecuteNonQuery()
			Syscmd.Project.Exit()
		End If

		Return Nothing
	End Function

	''' <summary>
	''' Args(0) selects "AJ", "GW" or "HT"; any other value leaves the return value unassigned, so
	''' Nothing is returned. Each branch reads the current month's maximum number and adds one to
	''' its last four digits.
	''' </summary>
	Public Function A01PjlWzm08LLpznR(ByVal Args() As Object) As Object

		Dim Type As String = Args(0)
		Dim sqlCmd As New SQLCommand
		sqlCmd.ConnectionName = "sqldb"

		If Type = "AJ" Then
			' The prefix is two letters plus yyyyMM, eight characters, so a full number is 12
			' characters with a four-digit counter after index 8.
			Dim prefix As String = "AJ" & Format(Date.Today, "yyyyMM")

			sqlCmd.CommandText = "Select Max(系统编号) as 单据编号 From {案件信息} where Year(创建时间) =" & _
			Date.Today.Year & " and Month(创建时间)=" & Date.Today.Month

			Dim table As Foxtable.DataTable = sqlCmd.ExecuteReader(False)
			If table IsNot Nothing Then
				For Each dr As Foxtable.DataRow In table.DataRows
					Dim no As String = dr("单据编号")
					' Worked case: a maximum of the prefix plus "0041" gives Substring(8) =
					' "0041", which parses to 41 and returns the prefix plus "0042". Any value
					' whose length is not 12 restarts the counter at "0001".
					If no.Length = 12 Then
						no = no.Substring(8)
						Dim num As Integer
						' If the last four characters are not digits, nothing is assigned in this
						' branch.
						If Integer.TryParse(no, num) Then
							num += 1
							A01PjlWzm08LLpznR = prefix & Format(num, "0000")
						End If
					Else
						A01PjlWzm08LLpznR = prefix & "0001"
					End If
				Next
			Else
				A01PjlWzm08LLpznR = prefix & "0001"
			End If
		End If


		If Type = "GW" Then
			Dim prefix As String = "GW" & Format(Date.Today, "yyyyMM")

			sqlCmd.CommandText = "Select Max(单位编码) as 单位编码 From {顾问单位} where Year(创建时间) =" & _
			Date.Today.Year & " and Month(创建时间)=" & Date.Today.Month

			Dim table As Foxtable.DataTable = sqlCmd.ExecuteReader(False)
			If table IsNot Nothing Then
				For Each dr As Foxtable.DataRow In table.DataRows
					Dim no As String = dr("单位编码")
					If no.Length = 12 Then
						no = no.Substring(8)
						Dim num As Integer
						If Integer.TryParse(no, num) Then
							num += 1
							A01PjlWzm08LLpznR = prefix & Format(num, "0000")
						End If
					Else
						A01PjlWzm08LLpznR = prefix & "0001"
					End If
				Next
			Else
				A01PjlWzm08LLpznR = prefix & "0001"
			End If
		End If


		If Type = "HT" Then
			Dim prefix As String = "HT" & Format(Date.Today, "yyyyMM")

			sqlCmd.CommandText = "Select Max(系统编码) as 系统编码 From {合同信息} where Year(创建时间) =" & _
			Date.Today.Year & " and Month(创建时间)=" & Date.Today.Month

			Dim table As Foxtable.DataTable = sqlCmd.ExecuteReader(False)
			If table IsNot Nothing Then
				For Each dr As Foxtable.DataRow In table.DataRows
					Dim no As String = dr("系统编码")
					If no.Length = 12 Then
						no = no.Substring(8)
						Dim num As Integer
						If Integer.TryParse(no, num) Then
							num += 1
							A01PjlWzm08LLpznR = prefix & Format(num, "0000")
						End If
					Else
						A01PjlWzm08LLpznR = prefix & "0001"
					End If
				Next
			Else
				A01PjlWzm08LLpznR = prefix & "0001"
			End If
		End If

	End Function

	''' <summary>
	''' Args(0) is a drive letter such as "E:". The function walks each USB disk drive, then its
	''' partitions, then their logical disks, and compares against the upper-cased argument. On a
	''' match it returns the last backslash segment of the drive's PNPDeviceID up to its first
	''' "&amp;". For example, "USBSTOR\DISK&amp;VEN_X\ABC123&amp;0" yields "ABC123". With no match
	''' it returns Nothing.
	''' </summary>
	Public Function ANDoDVSJYdXMynswv(ByVal Args() As Object) As Object

		Dim sPath As String = CStr(Args(0))
		Dim Pn, Fs, Df, Ld, Pd As Object

		Fs = GetObject("winmgmts:\\.\root\cimv2")
		Pn = Fs.execquery("Select * From Win32_DiskDrive where InterfaceType='USB'")
		For Each Df In Pn
			Dim Pt = Fs.execquery("Associators of {Win32_DiskDrive.DeviceID='" & Df.DeviceId & _
				"'} where AssocClass = Win32_DiskDriveToDiskPartition")
			For Each Ld In Pt
				Dim Pg = Fs.execquery("Associators of {Win32_DiskPartition.DeviceID='" & Ld.DeviceId & _
"'} where AssocClass = Win32_LogicalDiskToPartition")
				For Each Pd In Pg
					If Pd.DeviceId = UCase(sPath) Then
						Dim res() As String = Split(Df.PNPDeviceID, "\")
						res = Split(res(UBound(res)), "&")
						Return res(0)
					End If
				Next
			Next
		Next

	End Function

	''' <summary>
	''' This function goes from a serial segment back to a drive letter. An empty Args(0) matches
	''' any PNPDeviceID starting with "USB". Otherwise the pattern "*\serial&amp;*" matches the
	''' segment that the previous function returns.
	''' </summary>
	Public Function AxZ3DmpYJtSsaV4GT(ByVal Args() As Object) As Object

		Dim id As String
		Dim stringPnp As String
		If Args(0) = "" Then
			stringPnp = "USB*"
		Else
			stringPnp = "*\" & Args(0) & "&*"
		End If

		Dim Pnpsn, Fs, Disk, sdisk, ldiskPart As Object
		Fs = GetObject("winmgmts:\\.\root\cimv2")
		Pnpsn = Fs.execquery("Select * From Win32_DiskDrive where InterfaceType='USB'")
		For Each Disk In Pnpsn
			If Disk.PNPDeviceID Like stringPnp Then

				Dim PartList = Fs.execquery("Associators of {Win32_DiskDrive.DeviceID='" & Disk.DeviceId & _
					"'} where AssocClass = Win32_DiskDriveToDiskPartition")
				For Each sdisk In PartList

					Dim LdList = Fs.execquery("Associators of {Win32_DiskPartition.DeviceID='" & sdisk.DeviceId & _
		"'} where AssocClass = Win32_LogicalDiskToPartition")
					For Each ldiskPart In LdList

						' The Return inside the loop means only the first logical disk of the
						' first partition is reported, so id never holds more than one entry.
						id = id & "|" & ldiskPart.DeviceId
						Return id.TrimStart("|")

					Next
				Next

				' Only the first matching drive is examined. If it has no logical disk, the search
				' stops and Nothing is returned.
				Exit For

			End If
		Next

	End Function

	Public Function ABVhvIPKq1m4MScR8(ByVal Args() As Object) As Object

		Dim sqlCmd As New SQLCommand
		sqlCmd.ConnectionName = Args(0)
		sqlCmd.CommandText = Args(1)
		Return sqlCmd.ExecuteNonQuery

	End Function

	Public Function AXQapSPASs5grhpRm(ByVal Args() As Object) As Object

		Dim sqlCmd As New SQLCommand
		sqlCmd.ConnectionName = Args(0)
		sqlCmd.CommandText = Args(1)
		Return sqlCmd.ExecuteScalar

	End Function

	''' <summary>
	''' An optional third argument becomes the Boolean passed to ExecuteReader. With two arguments,
	''' False is passed.
	''' </summary>
	Public Function AKPw40BaQj1naO7CU(ByVal Args() As Object) As Object


		Dim fromDB As Boolean = False
		If Args.Length = 3 Then
			fromDB = Args(2)
		End If
		Dim sqlCmd As New SQLCommand
		sqlCmd.ConnectionName = Args(0)
		sqlCmd.CommandText = Args(1)
		Return sqlCmd.ExecuteReader(fromDB)

	End Function

	''' <summary>
	''' "1" only when the registration kept in the 用户 row, as 软件注册 writes it, holds: type "1" a
	''' code of this computer's ID with cid this computer, type "2" a code of uid and the user name.
	''' Else "0".
	''' </summary>
	Public Function checkreg(ByVal Args() As Object) As Object

		Dim usertab As Row = Tables("用户").Rows(0)
		Dim rcode As String = DecryptText(usertab("rcode"), "<encryption-key>", "<encryption-key>")
		If usertab("rtype") = "1" AndAlso rcode = ComputerId AndAlso usertab("cid") = ComputerId Then
			Return "1"
		End If
		' An empty decrypted code never counts as registered, even when uid and 用户名 are both
		' empty.
		If usertab("rtype") = "2" AndAlso rcode <> "" AndAlso rcode = usertab("uid") & usertab("用户名") Then
			Return "1"
		End If
		Return "0"

	End Function
End Module
