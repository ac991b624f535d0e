' Stand-in for the host program (not the real host): opens a project folder, joins the parts' code
' to the project's tables, forms and ribbon as project/design.txt binds them, and takes typed
' commands, one a line, from standard input or a script file.
Imports System.Reflection

Namespace Foxtable

    Public Class Host
        Private Shared ReadOnly Bindings As New Dictionary(Of String, List(Of MethodInfo))
        Private Shared ReadOnly Settings As New Dictionary(Of String, String)
        Private Shared ReadOnly Parts As New Dictionary(Of String, Type)
        Private Shared GlobalCode As Type
        Public Shared Out As TextWriter = Console.Out
        Public Shared Closed As Boolean = True

        Public Shared ReadOnly Property StubsPath As String
            Get
                Return Path.GetFullPath(Path.Combine(ApplicationPath, "..", "stubs"))
            End Get
        End Property

        ''' <summary>Started without a folder, the host opens the one it opened last, kept beside the program.</summary>
        <STAThread>
        Public Shared Function Main(ByVal args() As String) As Integer
            Dim last = Path.Combine(ApplicationPath, "lastproject.txt")
            Dim folder = If(args.Length > 0, args(0), If(File.Exists(last), File.ReadAllText(last), ""))
            If Not Directory.Exists(folder) Then
                Console.Error.WriteLine("用法: Foxtable.exe [项目文件夹] [命令文件]")
                Return 2
            End If
            File.WriteAllText(last, Path.GetFullPath(folder))
            Console.OutputEncoding = New Text.UTF8Encoding(False)
            Open(folder)
            Dim input As TextReader = If(args.Length > 1, New StreamReader(args(1)), Console.In)
            ' The real host is run from its windows; here each input line is one command, and the
            ' end of the input counts as exit, so BeforeCloseProject still fires when a script
            ' ends without one.
            Do Until Closed
                Dim line = input.ReadLine()
                If line Is Nothing Then line = "exit"
                Run(line)
            Loop
            Return 0
        End Function

        ''' <summary>
        ''' Everything the real host would show on screen, including the text of the dialogs that
        ''' Dialogs answers, comes out here as plain lines written to Out, which is the console
        ''' unless replaced.
        ''' </summary>
        Public Shared Sub Print(ByVal text As String)
            Out.WriteLine(text)
        End Sub

        Public Shared Function Setting(ByVal name As String) As String
            Dim v As String = Nothing
            Return If(Settings.TryGetValue(name, v), v, "")
        End Function

        Private Shared Function Part(ByVal name As String) As Type
            If Not Parts.ContainsKey(name) Then Parts(name) = Assembly.LoadFrom(Path.Combine(ApplicationPath, name & ".dll")).GetType("UserCode", True)
            Return Parts(name)
        End Function

        Private Shared Function Method(ByVal partName As String, ByVal name As String) As MethodInfo
            Dim m = Part(partName).GetMethod(name)
            If m Is Nothing Then Throw New MissingMethodException(partName, name)
            Return m
        End Function

        ''' <summary>Calls a method of the parts and hands on what it throws as it is.</summary>
        Friend Shared Function Invoke(ByVal m As MethodInfo, ByVal args As Object()) As Object
            Try
                Return m.Invoke(Nothing, args)
            Catch ex As TargetInvocationException
                Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                Return Nothing
            End Try
        End Function

        ''' <summary>Opens the project: data sources, tables, relations, forms and bindings of design.txt.</summary>
        Public Shared Sub Open(ByVal folder As String)
            ProjectPath = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            For Each c In New Collections.IDictionary() {Tables, DataTables, Forms, Functions, Connections, Bindings, Settings}
                c.Clear()
            Next
            MainTable = Nothing
            Closed = False
            Dialogs.Install()
            Mono.Data.Sqlite.SqliteFunction.RegisterFunction(GetType(SqlYear))
            Mono.Data.Sqlite.SqliteFunction.RegisterFunction(GetType(SqlMonth))
            Mono.Data.Sqlite.SqliteFunction.RegisterFunction(GetType(SqlGetDate))
            Dim lines = File.ReadAllLines(ProjectPath & "design.txt").Select(Function(l) l.Trim()).Where(Function(l) l > "" AndAlso Not l.StartsWith("#")).Select(Function(l) l.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)).ToList()
            For Each w In lines
                Select Case w(0)
                    Case "setting" : Settings(w(1)) = If(w.Length > 2, String.Join(" ", w.Skip(2)), "")
                    Case "on" : Bind(w(1) & "|" & w(2), Method(w(3), w(4)))
                    Case "function" : Functions(w(1)) = Method(w(2), w(3))
                    Case "global" : GlobalCode = Part(w(1))
                    Case "form" : Forms.Add(w(1), New Form(w(1)))
                    Case "control" : Forms(w(1)).Design.Add(w)
                    Case "tree" : Forms(w(1)).Trees.Add(w.Skip(2).ToArray())
                    Case "dropdown" : Forms(w(1)).DropDownFrom = w(2).Split("."c)
                End Select
            Next
            For Each f In Forms.Values
                f.MakeControls()
            Next
            For Each w In lines.Where(Function(x) x(0) = "source")
                Dim e = Fire("project|BeforeConnectOuterDataSource", Sub(a)
                                                                         a.Name = w(1)
                                                                         a.ProjectPath = ProjectPath
                                                                     End Sub)
                Connections.Add(w(1), e.ConnectionString)
                Print("数据源 " & w(1) & ": " & Connections(w(1)).Path)
            Next
            Dim names = Connections.Keys.ToDictionary(Function(c) c, Function(c) Connections(c).GetTableNames())
            For Each w In lines.Where(Function(x) x(0) = "table")
                If Not names(w(2)).Contains(w(1)) Then
                    Print("表 " & w(1) & ": 数据源中没有")
                    Continue For
                End If
                Dim t As New DataTable(w(1), w(2), Connections(w(2)).Query("SELECT * FROM [" & w(1) & "] WHERE 0"))
                Connections(w(2)).SetDefaults(t)
                DataTables.Add(w(1), t)
                If Fire("project|BeforeLoadOuterTable", Sub(a) a.DataTableName = w(1)).Cancel Then
                    Print("表 " & w(1) & ": 未加载")
                Else
                    t.Load()
                    Print("表 " & w(1) & ": " & t.BaseTable.Rows.Count & " 行")
                End If
                Tables.Add(w(1), New Table(w(1), t))
            Next
            For Each w In lines
                Select Case w(0)
                    Case "relation", "formtable"
                        Dim source = If(w(0) = "formtable", w(2), w(1).Split("."c)(1))
                        If Not DataTables.ContainsKey(source) Then Continue For
                        Tables.Add(w(1), New Table(w(1), DataTables(source)))
                        If w(0) = "relation" Then Tables(w(1)).Relate(Tables(w(1).Split("."c)(0)), w(2), w(3))
                End Select
            Next
            If File.Exists(ProjectPath & "layout.txt") Then
                For Each l In File.ReadAllLines(ProjectPath & "layout.txt").Select(Function(x) x.Split(vbTab(0)))
                    If Tables.ContainsKey(l(0)) Then Tables(l(0)).ApplyLayout(l(1))
                Next
            End If
        End Sub

        ''' <summary>Keeps each table's column order and visibility in layout.txt for the next open.</summary>
        Friend Shared Sub SaveLayout()
            File.WriteAllLines(ProjectPath & "layout.txt", Tables.Values.Select(Function(t) t.Name & vbTab & t.Layout))
            Print("布局已保存")
        End Sub

        Private Shared Sub Bind(ByVal key As String, ByVal m As MethodInfo)
            If Not Bindings.ContainsKey(key) Then Bindings(key) = New List(Of MethodInfo)
            Bindings(key).Add(m)
        End Sub

        ''' <summary>Runs the handlers bound to key, each with an argument of its own parameter type.</summary>
        Friend Shared Function Fire(ByVal key As String, ByVal fill As Action(Of HostEventArgs)) As HostEventArgs
            Dim result As New HostEventArgs
            If fill IsNot Nothing Then fill(result)
            Dim handlers As List(Of MethodInfo) = Nothing
            If Not Bindings.TryGetValue(key, handlers) Then Return result
            For Each m In handlers
                Dim e = CType(Activator.CreateInstance(m.GetParameters()(0).ParameterType), HostEventArgs)
                If fill IsNot Nothing Then fill(e)
                Invoke(m, {e})
                result = e
            Next
            Return result
        End Function

        ''' <summary>A table's event; a form table "Form_TableN" gives the argument its form.</summary>
        Friend Shared Function FireTableEvent(ByVal tableName As String, ByVal eventName As String, ByVal table As Table, ByVal fill As Action(Of HostEventArgs)) As HostEventArgs
            Dim i = tableName.LastIndexOf("_Table")
            Dim form As Form = Nothing
            If i > 0 Then Forms.TryGetValue(tableName.Substring(0, i), form)
            Return Fire("table:" & tableName & "|" & eventName, Sub(e)
                                                                    e.Table = table
                                                                    e.Form = form
                                                                    If table IsNot Nothing Then e.Row = table.Current
                                                                    If fill IsNot Nothing Then fill(e)
                                                                End Sub)
        End Function

        Friend Shared Function FireFormEvent(ByVal form As Form, ByVal control As String, ByVal eventName As String, Optional ByVal fill As Action(Of HostEventArgs) = Nothing) As HostEventArgs
            Return Fire("form:" & form.Name & If(control = "-", "", "." & control) & "|" & eventName, Sub(e)
                                                                                                          e.Form = form
                                                                                                          If fill IsNot Nothing Then fill(e)
                                                                                                      End Sub)
        End Function

        ''' <summary>Closes the project after BeforeCloseProject.</summary>
        Public Shared Sub Close()
            If Closed Then Return
            Fire("project|BeforeCloseProject", Nothing)
            Closed = True
            Print("项目已关闭")
        End Sub

        ''' <summary>Runs one typed command and prints what happened.</summary>
        Public Shared Sub Run(ByVal line As String)
            Dim w = Words(line)
            If w.Count = 0 OrElse w(0).StartsWith("#") Then Return
            Print("> " & line.Trim())
            Try
                Command(w)
            Catch ex As Exception
                Print("错误: " & ex.GetType().Name & ": " & ex.Message)
            End Try
        End Sub

        Private Shared Function Words(ByVal line As String) As List(Of String)
            Return Text.RegularExpressions.Regex.Matches(line, """([^""]*)""|(\S+)").Cast(Of Text.RegularExpressions.Match).Select(Function(m) If(m.Groups(1).Success, m.Groups(1).Value, m.Groups(2).Value)).ToList()
        End Function

        ''' <summary>
        ''' Each command stands in for something a user does in the real host's windows: ribbon for
        ''' a ribbon button, open, close, set and click for forms, node for a tree, and select,
        ''' cell, addnew, save, delete, dblclick and attach for a table's grid; answer queues the
        ''' reply that Dialogs gives the next modal dialog instead of waiting for a user.
        ''' </summary>
        Private Shared Sub Command(ByVal w As List(Of String))
            Dim arg = Function(i As Integer) If(i < w.Count, w(i), "")
            Select Case w(0)
                Case "exit" : Close()
                Case "answer" : Dialogs.Answers.Enqueue(arg(1))
                Case "ribbon" : Fire("ribbon:" & arg(1) & "|Click", Nothing)
                Case "open" : Forms(arg(1)).Open()
                Case "close" : Forms(arg(1)).Close()
                Case "set" : Forms(arg(1)).Controls(arg(2)).Value = arg(3)
                Case "get" : Print(Forms(arg(1)).Controls(arg(2)).Describe())
                Case "click" : FireFormEvent(Forms(arg(1)), arg(2), "Click")
                Case "fire" : FireFormEvent(Forms(arg(1)), arg(2), arg(3), Sub(e) e.Selected = (arg(4) <> "cancel"))
                Case "node" : Node(Forms(arg(1)), arg(2), arg(3), arg(4))
                Case "select"
                    If arg(3) > "" Then Tables(arg(1)).ColPosition = Tables(arg(1)).Cols(arg(3)).Index
                    Tables(arg(1)).Position = CInt(arg(2))
                    ShowRow(Tables(arg(1)).Current)
                Case "cell" : Cell(Tables(arg(1)), arg(2), arg(3))
                Case "addnew" : Tables(arg(1)).AddNew()
                Case "save" : Tables(arg(1)).Save()
                Case "delete" : Tables(arg(1)).Current.Delete()
                Case "show" : Show(Tables(arg(1)))
                Case "dblclick" : FireTableEvent(arg(1), "DoubleClick", Tables(arg(1)), Nothing)
                Case "attach" : Attach(Tables(arg(1)), arg(2), arg(3))
                Case "call" : Print(Describe(Functions.Execute(arg(1), w.Skip(2).Cast(Of Object).ToArray())))
                Case "run" : RunGlobal(arg(1), w.Skip(2).ToArray())
                Case Else : Print("不认识的命令: " & w(0))
            End Select
        End Sub

        Private Shared Function Describe(ByVal v As Object) As String
            If v Is Nothing OrElse IsDBNull(v) OrElse (TypeOf v Is Char AndAlso CChar(v) = ChrW(0)) Then Return "(空)"
            If TypeOf v Is Date Then Return If(CDate(v).TimeOfDay.Ticks = 0, CDate(v).ToString("yyyy-MM-dd"), CDate(v).ToString("yyyy-MM-dd HH:mm:ss"))
            If TypeOf v Is DataTable Then
                Dim t = CType(v, DataTable)
                Return String.Join(Environment.NewLine, t.DataRows.Select(Function(r, i) i & ": " & RowText(r.BaseRow)).DefaultIfEmpty("(无行)"))
            End If
            Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
        End Function

        Private Shared Function RowText(ByVal r As System.Data.DataRow, Optional ByVal style As Func(Of String, String) = Nothing, Optional ByVal columns As IEnumerable(Of String) = Nothing) As String
            If columns Is Nothing Then columns = r.Table.Columns.Cast(Of System.Data.DataColumn).Select(Function(c) c.ColumnName)
            Return String.Join(" | ", columns.Where(Function(c) Not IsDBNull(r(c)) AndAlso r(c).ToString() > "").Select(Function(c) c & "=" & Describe(r(c)) & If(style Is Nothing, "", style(c))))
        End Function

        Private Shared Sub ShowRow(ByVal r As Row)
            Dim text = If(r Is Nothing, "(没有当前行)", RowText(r.BaseRow))
            Print(If(text = "", "(空行)", text))
        End Sub

        ''' <summary>Prints the rows a table shows; DrawCell runs for each cell and its Style is printed.</summary>
        Private Shared Sub Show(ByVal t As Table)
            Dim rows = t.Rows
            Print(t.Name & ": " & rows.Count & " 行")
            For i = 0 To rows.Count - 1
                Dim r = rows(i)
                Print(i & ": " & RowText(r.BaseRow, Function(c)
                                                        If Not t.Cols.Exists(Function(x) x.Name = c) Then Return ""
                                                        ' The real host raises DrawCell while its grid
                                                        ' paints; here it runs only from show, once for each
                                                        ' visible cell that has a value (RowText leaves out
                                                        ' empty ones), and the Style a handler sets is
                                                        ' printed in braces rather than drawn.
                                                        Dim s = FireTableEvent(t.Name, "DrawCell", t, Sub(e)
                                                                                                          e.Row = r
                                                                                                          e.Col = t.Cols(c)
                                                                                                      End Sub).Style
                                                        Return If(s > "", " {" & s & "}", "")
                                                    End Function, t.Cols.Where(Function(c) c.Visible).Select(Function(c) c.Name)))
            Next
        End Sub

        ''' <summary>A user's edit of the current row's cell: PrepareEdit may refuse it.</summary>
        Private Shared Sub Cell(ByVal t As Table, ByVal col As String, ByVal value As String)
            If t.Current Is Nothing Then Throw New InvalidOperationException("没有当前行")
            ' Where the real host raises PrepareEdit as a user starts editing in the grid, here
            ' the cell command raises it and, unless the returned argument has Cancel set, stores
            ' the typed text straight into the current row.
            If FireTableEvent(t.Name, "PrepareEdit", t, Sub(e) e.Col = t.Cols(col)).Cancel Then
                Print("不能编辑 " & col)
                Return
            End If
            t.Current(col) = value
            ShowRow(t.Current)
        End Sub

        ''' <summary>BeforeAttachFile may cancel or name a subfolder; the file is copied under Attachments and added to the cell's list, one a line.</summary>
        Private Shared Sub Attach(ByVal t As Table, ByVal col As String, ByVal file As String)
            Dim e = FireTableEvent(t.Name, "BeforeAttachFile", t, Sub(a)
                                                                    a.DataRow = t.Current.DataRow
                                                                    a.Col = t.Cols(col)
                                                                    a.SubFolder = ""
                                                                End Sub)
            If e.Cancel Then
                Print("附件未添加")
                Return
            End If
            Dim relative = Path.Combine(If(e.SubFolder, ""), Path.GetFileName(file))
            Dim target = Path.Combine(ProjectPath & "Attachments", relative)
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            IO.File.Copy(file, target, True)
            t.Current(col) = If(t.Current(col) > "", t.Current(col) & vbCrLf, "") & relative
            Print("附件: " & target)
        End Sub

        Private Shared Sub Node(ByVal form As Form, ByVal tree As String, ByVal nodePath As String, ByVal action As String)
            Dim tv = CType(form.Controls(tree), WinForm.TreeView)
            Dim n = tv.AllNodes.Find(Function(x) x.FullPath = nodePath.Replace("/", "\"))
            If n Is Nothing Then Throw New ArgumentException("没有节点 " & nodePath)
            tv.SelectedNode = n
            Dim fill As Action(Of HostEventArgs) = Sub(e) e.Node = n
            Select Case action
                Case "check", "uncheck"
                    n.Checked = (action = "check")
                    FireFormEvent(form, tree, "AfterCheck", fill)
                Case "dblclick" : FireFormEvent(form, tree, "AfterDoubleClick", fill)
                Case Else : FireFormEvent(form, tree, "NodeClick", fill)
            End Select
        End Sub

        ''' <summary>A public method of the global code; ByRef arguments are printed after the call.</summary>
        Private Shared Sub RunGlobal(ByVal name As String, ByVal args As String())
            Dim m = GlobalCode.GetMethod(name)
            If m Is Nothing Then Throw New MissingMethodException("UserCode", name)
            Dim ps = m.GetParameters()
            Dim values = ps.Select(Function(p, i) If(i < args.Length, Microsoft.VisualBasic.CompilerServices.Conversions.ChangeType(args(i), If(p.ParameterType.IsByRef, p.ParameterType.GetElementType(), p.ParameterType)), If(p.IsOptional, p.DefaultValue, Nothing))).ToArray()
            Dim result = Invoke(m, values)
            If m.ReturnType IsNot GetType(Void) Then Print(Describe(result))
            For i = 0 To ps.Length - 1
                If ps(i).ParameterType.IsByRef Then Print(ps(i).Name & " = " & Describe(values(i)))
            Next
        End Sub
    End Class

End Namespace
