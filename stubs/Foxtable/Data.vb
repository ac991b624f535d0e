' Stand-in for the host platform (not the real host): its data layer. DataTable, DataRow, Table, Row
' and Col sit on System.Data; the data sources are SQLite files reached through Mono.Data.Sqlite.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Foxtable

    ''' <summary>Items by name; a missing name throws, naming what is missing.</summary>
    Public Class NamedCollection(Of T)
        Inherits Dictionary(Of String, T)
        Private ReadOnly _kind As String

        Public Sub New(ByVal kind As String)
            _kind = kind
        End Sub

        Default Public Overloads Property Item(ByVal name As String) As T
            Get
                Dim v As T = Nothing
                If Not TryGetValue(name, v) Then Throw New ArgumentException("没有" & _kind & " " & name)
                Return v
            End Get
            Set(ByVal value As T)
                MyBase.Item(name) = value
            End Set
        End Property
    End Class

    Public Class DataCol
        Public Name As String
        Public Caption As String
    End Class

    Public Class Col
        Inherits DataCol
        Public Index As Integer
        Public Visible As Boolean = True
        Public Width As Integer = 100
        Public ComboList As String
    End Class

    Public Class DataColCollection
        Inherits List(Of DataCol)

        Public Overloads Function Contains(ByVal name As String) As Boolean
            Return Find(Function(c) c.Name = name) IsNot Nothing
        End Function

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As DataCol
            Get
                Return Find(Function(c) c.Name = name)
            End Get
        End Property
    End Class

    Public Class ColCollection
        Inherits List(Of Col)

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As Col
            Get
                Dim c = Find(Function(x) x.Name = name)
                If c Is Nothing Then Throw New ArgumentException("没有列 " & name)
                Return c
            End Get
        End Property
    End Class

    ''' <summary>A row of a DataTable: null reads as "" in a text column and as Nothing elsewhere.</summary>
    Public Class DataRow
        Public ReadOnly BaseRow As System.Data.DataRow
        Public ReadOnly DataTable As DataTable

        Friend Sub New(ByVal table As DataTable, ByVal row As System.Data.DataRow)
            DataTable = table
            BaseRow = row
        End Sub

        Default Public Property Item(ByVal name As String) As Object
            Get
                Return Read(BaseRow.Table.Columns(name))
            End Get
            Set(ByVal value As Object)
                Write(BaseRow.Table.Columns(name), value)
            End Set
        End Property

        Default Public Property Item(ByVal index As Integer) As Object
            Get
                Return Read(DataTable.VisibleColumn(index))
            End Get
            Set(ByVal value As Object)
                Write(DataTable.VisibleColumn(index), value)
            End Set
        End Property

        Private Function Read(ByVal c As System.Data.DataColumn) As Object
            If c Is Nothing Then Throw New ArgumentException("没有列")
            Dim v = BaseRow(c)
            If IsDBNull(v) Then Return If(c.DataType Is GetType(String), "", Nothing)
            Return v
        End Function

        Private Sub Write(ByVal c As System.Data.DataColumn, ByVal value As Object)
            If c Is Nothing Then Throw New ArgumentException("没有列")
            If value Is Nothing OrElse (TypeOf value Is String AndAlso value = "" AndAlso c.DataType IsNot GetType(String)) Then value = DBNull.Value
            BaseRow(c) = value
            Dim dc = DataTable.DataCols(c.ColumnName)
            Host.FireTableEvent(DataTable.Name, "DataColChanged", Nothing, Sub(e)
                                                                          e.DataRow = Me
                                                                          e.DataCol = dc
                                                                          e.NewValue = Read(c)
                                                                      End Sub)
        End Sub

        Public Function IsNull(ByVal name As String) As Boolean
            Return IsDBNull(BaseRow(name))
        End Function

        Public ReadOnly Property RowState As System.Data.DataRowState
            Get
                Return BaseRow.RowState
            End Get
        End Property

        Public Sub Save()
            DataTable.SaveRows({BaseRow})
        End Sub

        Public Sub Reject()
            DataTable.Change(Sub() BaseRow.RejectChanges())
        End Sub

        Public Sub Delete()
            DataTable.Change(Sub() BaseRow.Delete())
        End Sub
    End Class

    ''' <summary>A row as a Table shows it.</summary>
    Public Class Row
        Inherits DataRow

        Friend Sub New(ByVal table As DataTable, ByVal row As System.Data.DataRow)
            MyBase.New(table, row)
        End Sub

        Public ReadOnly Property DataRow As DataRow
            Get
                Return New DataRow(DataTable, BaseRow)
            End Get
        End Property
    End Class

    ''' <summary>The rows of one table or query, loaded from a data source and saved back to it.</summary>
    Public Class DataTable
        Public Name As String
        Public ConnectionName As String
        Public LoadFilter As String = ""
        Public ReadOnly BaseTable As System.Data.DataTable

        Public Sub New(ByVal name As String, ByVal connectionName As String, ByVal table As System.Data.DataTable)
            Me.Name = name
            Me.ConnectionName = connectionName
            BaseTable = table
            If table.Columns.Contains("_Identify") Then
                ' A new row gets a temporary key below zero until Save gives it the data source's key.
                table.Columns("_Identify").AutoIncrement = True
                table.Columns("_Identify").AutoIncrementSeed = -1
                table.Columns("_Identify").AutoIncrementStep = -1
            End If
        End Sub

        Friend Function VisibleColumn(ByVal index As Integer) As System.Data.DataColumn
            Return BaseTable.Columns.Cast(Of System.Data.DataColumn).Where(Function(c) Not c.ColumnName.StartsWith("_"))(index)
        End Function

        Public ReadOnly Property DataCols As DataColCollection
            Get
                Dim l As New DataColCollection
                For Each c As System.Data.DataColumn In BaseTable.Columns
                    l.Add(New DataCol With {.Name = c.ColumnName, .Caption = c.Caption})
                Next
                Return l
            End Get
        End Property

        Public ReadOnly Property DataRows As List(Of DataRow)
            Get
                Return BaseTable.Rows.Cast(Of System.Data.DataRow).Where(Function(r) r.RowState <> System.Data.DataRowState.Deleted).Select(Function(r) New DataRow(Me, r)).ToList()
            End Get
        End Property

        ''' <summary>Reads the rows again from the data source, with LoadFilter as the WHERE clause.</summary>
        Public Sub Load()
            Dim sql = "SELECT * FROM [" & Name & "]" & If(LoadFilter > "", " WHERE " & LoadFilter, "")
            Dim fresh = Connections(ConnectionName).Query(sql)
            Change(Sub()
                       BaseTable.Clear()
                       BaseTable.Merge(fresh)
                       BaseTable.AcceptChanges()
                   End Sub)
        End Sub

        ''' <summary>Runs a change of the rows; a table whose current row it removes moves to the row now at its place.</summary>
        Friend Sub Change(ByVal action As Action)
            Dim shown = Tables.Values.Where(Function(t) t.DataSource Is Me).ToDictionary(Function(t) t, Function(t) t.Position)
            action()
            For Each p In shown
                p.Key.Settle(p.Value)
            Next
        End Sub

        ''' <summary>Writes the added, changed and deleted rows back to the data source.</summary>
        Public Sub Save()
            SaveRows(BaseTable.Rows.Cast(Of System.Data.DataRow).ToArray())
        End Sub

        Friend Sub SaveRows(ByVal rows As IEnumerable(Of System.Data.DataRow))
            Dim cols = BaseTable.Columns.Cast(Of System.Data.DataColumn).Where(Function(c) c.ColumnName <> "_Identify").ToList()
            For Each r In rows.ToList()
                Select Case r.RowState
                    Case System.Data.DataRowState.Added
                        Dim names = String.Join(",", cols.Select(Function(c) "[" & c.ColumnName & "]"))
                        Dim marks = String.Join(",", cols.Select(Function(c, i) "@p" & i))
                        Dim id = Connections(ConnectionName).Execute("INSERT INTO [" & Name & "] (" & names & ") VALUES (" & marks & "); SELECT last_insert_rowid()", cols.Select(Function(c) r(c)).ToArray(), True)
                        If BaseTable.Columns.Contains("_Identify") Then
                            Dim temporary = r("_Identify")
                            r("_Identify") = CInt(id)
                            For Each child In Tables.Values.Where(Function(t) t.ParentColumn = "_Identify" AndAlso t.ParentTable.DataSource Is Me)
                                For Each c In child.DataSource.BaseTable.Select("[" & child.ChildColumn & "] = " & CStr(temporary))
                                    c(child.ChildColumn) = id
                                Next
                            Next
                            ' The current row took its key: CurrentChanged runs again.
                            For Each t In Tables.Values.Where(Function(x) x.Current IsNot Nothing AndAlso x.Current.BaseRow Is r).ToList()
                                t.MoveTo(r)
                            Next
                        End If
                    Case System.Data.DataRowState.Modified
                        Dim sets = String.Join(",", cols.Select(Function(c, i) "[" & c.ColumnName & "]=@p" & i))
                        Dim values = cols.Select(Function(c) r(c)).ToList()
                        values.Add(r("_Identify"))
                        Connections(ConnectionName).Execute("UPDATE [" & Name & "] SET " & sets & " WHERE _Identify=@p" & cols.Count, values.ToArray())
                    Case System.Data.DataRowState.Deleted
                        Connections(ConnectionName).Execute("DELETE FROM [" & Name & "] WHERE _Identify=@p0", {r("_Identify", System.Data.DataRowVersion.Original)})
                    Case Else
                        Continue For
                End Select
                r.AcceptChanges()
            Next
        End Sub

        Public Function AddNew(Optional ByVal count As Integer = 1) As DataRow
            Dim r As System.Data.DataRow = Nothing
            For i = 1 To count
                r = BaseTable.NewRow()
                BaseTable.Rows.Add(r)
            Next
            Return New DataRow(Me, r)
        End Function

        Public Function Find(ByVal filter As String, Optional ByVal sort As String = "", Optional ByVal index As Integer = 0) As DataRow
            Dim found = BaseTable.Select(filter, sort)
            Return If(index < found.Length, New DataRow(Me, found(index)), Nothing)
        End Function

        Public Function Compute(ByVal expression As String, Optional ByVal filter As String = "") As Object
            Return BaseTable.Compute(expression, filter)
        End Function

        Public Function GetComboListString(ByVal col As String) As String
            Return String.Join("|", DataRows.Select(Function(r) CStr(r(col))).Where(Function(s) s > "").Distinct())
        End Function
    End Class

    Public Class DataTableCollection
        Inherits NamedCollection(Of DataTable)

        Public Sub New()
            MyBase.New("表")
        End Sub
    End Class

    ''' <summary>
    ''' What a grid shows of a DataTable: Filter and Sort on a DataView, the current row, and for a
    ''' relation table "Parent.Child" only the child rows of the parent's current row.
    ''' </summary>
    Public Class Table
        Public ReadOnly Name As String
        Public ParentTable As Table
        Public ParentColumn, ChildColumn As String
        Private _dataTable As DataTable
        Private _view As System.Data.DataView
        Private _filter As String = ""
        Private _current As System.Data.DataRow
        ''' <summary>The current column, as an index of Cols.</summary>
        Public ColPosition As Integer
        Private _cols As ColCollection

        Public Sub New(ByVal name As String, ByVal source As DataTable)
            Me.Name = name
            DataSource = source
        End Sub

        Public Property DataSource As DataTable
            Get
                Return _dataTable
            End Get
            Set(ByVal value As DataTable)
                _dataTable = value
                _view = New System.Data.DataView(value.BaseTable)
                _cols = Nothing
                _current = RowAt(0)
            End Set
        End Property

        ''' <summary>Shows only the children of the parent's current row, the first of them current.</summary>
        Friend Sub Relate(ByVal parent As Table, ByVal parentColumn As String, ByVal childColumn As String)
            ParentTable = parent
            Me.ParentColumn = parentColumn
            Me.ChildColumn = childColumn
            _current = RowAt(0)
        End Sub

        Private ReadOnly Property View As System.Data.DataView
            Get
                Dim f = _filter
                If ParentTable IsNot Nothing Then
                    Dim p = ParentTable.Current
                    Dim link = If(p Is Nothing, "False", "[" & ChildColumn & "] = '" & CStr(p(ParentColumn)).Replace("'", "''") & "'")
                    f = If(f > "", link & " And (" & f & ")", link)
                End If
                If _view.RowFilter <> f Then _view.RowFilter = f
                Return _view
            End Get
        End Property

        Public Property Filter As String
            Get
                Return _filter
            End Get
            Set(ByVal value As String)
                _filter = If(value, "")
                Settle(0)
            End Set
        End Property

        Public WriteOnly Property Sort As String
            Set(ByVal value As String)
                _view.Sort = value
            End Set
        End Property

        Public ReadOnly Property Rows As List(Of Row)
            Get
                Return View.Cast(Of System.Data.DataRowView).Select(Function(v) New Row(_dataTable, v.Row)).ToList()
            End Get
        End Property

        ''' <summary>The row shown at the index; an index past the last row gives the last row, as a grid does.</summary>
        Private Function RowAt(ByVal index As Integer) As System.Data.DataRow
            Dim v = View
            index = Math.Min(index, v.Count - 1)
            Return If(index >= 0, v(index).Row, Nothing)
        End Function

        ''' <summary>The index of the current row among the rows shown, -1 when it is not shown.</summary>
        Public Property Position As Integer
            Get
                Dim v = View
                For i = 0 To v.Count - 1
                    If v(i).Row Is _current Then Return i
                Next
                Return -1
            End Get
            Set(ByVal value As Integer)
                MoveTo(RowAt(value))
            End Set
        End Property

        ''' <summary>The current row is the row itself: an edit that moves it in the sort order or out of the filter leaves it current.</summary>
        Public ReadOnly Property Current As Row
            Get
                Return If(_current Is Nothing, Nothing, New Row(_dataTable, _current))
            End Get
        End Property

        ''' <summary>Makes the row current and runs CurrentChanged; the relation tables below follow.</summary>
        Friend Sub MoveTo(ByVal r As System.Data.DataRow)
            _current = r
            Host.FireTableEvent(Name, "CurrentChanged", Me, Nothing)
            For Each child In Tables.Values.Where(Function(t) t.ParentTable Is Me).ToList()
                child.Settle(0)
            Next
        End Sub

        ''' <summary>A current row that is gone or no longer shown gives way to the row shown at the index.</summary>
        Friend Sub Settle(ByVal index As Integer)
            If Position >= 0 Then Return
            Dim r = RowAt(Math.Max(index, 0))
            If r IsNot _current Then MoveTo(r)
        End Sub

        Public ReadOnly Property Cols As ColCollection
            Get
                If _cols Is Nothing Then
                    _cols = New ColCollection
                    For Each c As System.Data.DataColumn In _dataTable.BaseTable.Columns
                        If Not c.ColumnName.StartsWith("_") Then _cols.Add(New Col With {.Name = c.ColumnName, .Caption = c.Caption, .Index = _cols.Count})
                    Next
                End If
                Return _cols
            End Get
        End Property

        ''' <summary>A new row, filled with the parent's link value in a relation table, becomes current.</summary>
        Public Function AddNew() As Row
            Dim r = _dataTable.BaseTable.NewRow()
            If ParentTable IsNot Nothing AndAlso ParentTable.Current IsNot Nothing Then r(ChildColumn) = ParentTable.Current(ParentColumn)
            _dataTable.BaseTable.Rows.Add(r)
            MoveTo(r)
            Return Current
        End Function

        Public Sub Save()
            _dataTable.SaveRows(_dataTable.BaseTable.Rows.Cast(Of System.Data.DataRow).Where(Function(r) r.RowState = System.Data.DataRowState.Deleted OrElse Rows.Exists(Function(x) x.BaseRow Is r)).ToArray())
        End Sub

        Public Function FindRow(ByVal dr As DataRow) As Integer
            Return Rows.FindIndex(Function(x) x.BaseRow Is dr.BaseRow)
        End Function

        Public Function Compute(ByVal expression As String, Optional ByVal filter As String = "") As Object
            Dim f = View.RowFilter
            If filter > "" Then f = If(f > "", "(" & f & ") And (" & filter & ")", filter)
            Return _dataTable.BaseTable.Compute(expression, f)
        End Function

        ''' <summary>Ends an edit in the grid: here every edit is already in the row.</summary>
        Public Sub FinishEditing()
        End Sub

        ''' <summary>The visible columns in order, each "name,width", separated by "|".</summary>
        Public Function GetColVisibleWidth() As String
            Return String.Join("|", Cols.Where(Function(c) c.Visible).Select(Function(c) c.Name & "," & c.Width))
        End Function

        ''' <summary>Moves the current column by one place; Index follows the new order.</summary>
        Friend Sub MoveColumn(ByVal offset As Integer)
            Dim j = ColPosition + offset
            If j < 0 OrElse j >= Cols.Count Then Return
            Dim c = _cols(ColPosition)
            _cols.RemoveAt(ColPosition)
            _cols.Insert(j, c)
            ColPosition = j
            Renumber()
        End Sub

        Private Sub Renumber()
            For k = 0 To _cols.Count - 1
                _cols(k).Index = k
            Next
        End Sub

        Friend ReadOnly Property Layout As String
            Get
                Return String.Join(",", Cols.Select(Function(c) If(c.Visible, "", "-") & c.Name))
            End Get
        End Property

        Friend Sub ApplyLayout(ByVal layout As String)
            Dim names = layout.Split(","c).Select(Function(n) n.TrimStart("-"c)).ToList()
            Cols.Sort(Function(a, b) names.IndexOf(a.Name).CompareTo(names.IndexOf(b.Name)))
            Renumber()
            For Each c In _cols
                c.Visible = Not layout.Split(","c).Contains("-" & c.Name)
            Next
        End Sub
    End Class

    Public Class TableCollection
        Inherits NamedCollection(Of Table)

        Public Sub New()
            MyBase.New("表")
        End Sub
    End Class

    ''' <summary>SQL run on a named connection; {name} is a table name, #date# a date.</summary>
    Public Class SQLCommand
        Public ConnectionName As String
        Public CommandText As String

        Public Function ExecuteNonQuery() As Integer
            Return Connections(ConnectionName).Execute(CommandText, {})
        End Function

        Public Function ExecuteScalar() As Object
            Dim v = Connections(ConnectionName).Execute(CommandText, {}, True)
            Return If(IsDBNull(v), Nothing, v)
        End Function

        ''' <summary>The result as a DataTable; with fromDB it keeps the name of the queried table, so Save writes back.</summary>
        Public Function ExecuteReader(Optional ByVal fromDB As Boolean = False) As DataTable
            Dim m = Regex.Match(CommandText, "\{([^{}]+)\}")
            Return New DataTable(If(fromDB AndAlso m.Success, m.Groups(1).Value, ""), ConnectionName, Connections(ConnectionName).Query(CommandText))
        End Function
    End Class

    ''' <summary>
    ''' A data source. A Jet string's Data Source=…x.mdb is an SQLite file made from x.sql beside it
    ''' when missing; a SQLOLEDB string's Initial Catalog=db is &lt;folder&gt;/db.db under the folder
    ''' that the host setting FOXTABLE_SERVERS names, made from stubs/server/db.sql.
    ''' </summary>
    Public Class Connection
        Public ReadOnly Name, ConnectionString, Path As String

        Public Sub New(ByVal name As String, ByVal connectionString As String)
            Me.Name = name
            Me.ConnectionString = connectionString
            Path = FilePath(connectionString)
        End Sub

        Friend Shared Function FilePath(ByVal connectionString As String) As String
            Dim part = Function(key As String) Regex.Match(connectionString, "(?:^|;)\s*" & key & "\s*=\s*([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value.Trim()
            If part("Provider").StartsWith("SQLOLEDB", StringComparison.OrdinalIgnoreCase) Then
                Dim folder = Environment.GetEnvironmentVariable("FOXTABLE_SERVERS")
                If String.IsNullOrEmpty(folder) Then Return Nothing
                Return System.IO.Path.Combine(folder, part("Initial Catalog") & ".db")
            End If
            Return part("Data Source")
        End Function

        Friend Function Open() As SqliteConnection
            If Path Is Nothing Then Throw New InvalidOperationException("无法连接数据源 " & Name)
            If Not File.Exists(Path) Then
                Dim script = System.IO.Path.ChangeExtension(Path, ".sql")
                If Not File.Exists(script) Then script = System.IO.Path.Combine(Host.StubsPath, "server", System.IO.Path.GetFileNameWithoutExtension(Path) & ".sql")
                Using c As New SqliteConnection("Data Source=" & Path)
                    c.Open()
                    Using cmd As New SqliteCommand(File.ReadAllText(script), c)
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
            End If
            Dim conn As New SqliteConnection("Data Source=" & Path)
            conn.Open()
            Return conn
        End Function

        ''' <summary>The three translations: {name}, #date#, and the functions Year, Month and getdate.</summary>
        Friend Shared Function Translate(ByVal sql As String) As String
            sql = Regex.Replace(sql, "\{([^{}]+)\}", "[$1]")
            ' Jet reads a #…# literal with the month first, or as ISO. Here Date.Parse follows the
            ' current culture instead, and the date goes into the SQL as quoted ISO text that
            ' SQLite compares as a string.
            Return Regex.Replace(sql, "#([^#']+)#", Function(m) "'" & Date.Parse(m.Groups(1).Value).ToString("yyyy-MM-dd HH:mm:ss") & "'")
        End Function

        Private Function Command(ByVal conn As SqliteConnection, ByVal sql As String, ByVal values As Object()) As SqliteCommand
            Dim cmd As New SqliteCommand(Translate(sql), conn)
            For i = 0 To values.Length - 1
                Dim v = values(i)
                If TypeOf v Is Date Then v = CDate(v).ToString("yyyy-MM-dd HH:mm:ss")
                If TypeOf v Is Boolean Then v = If(CBool(v), 1, 0)
                cmd.Parameters.AddWithValue("@p" & i, v)
            Next
            Return cmd
        End Function

        Friend Function Execute(ByVal sql As String, ByVal values As Object(), Optional ByVal scalar As Boolean = False) As Object
            Using conn = Open(), cmd = Command(conn, sql, values)
                Return If(scalar, cmd.ExecuteScalar(), cmd.ExecuteNonQuery())
            End Using
        End Function

        ''' <summary>Rows of a query, typed by the declared column types (dates from ISO text, Yes/No from 0/1).</summary>
        Friend Function Query(ByVal sql As String) As System.Data.DataTable
            Dim t As New System.Data.DataTable
            Dim raw As New List(Of Object())
            Using conn = Open(), cmd = Command(conn, sql, {}), rd = cmd.ExecuteReader()
                For i = 0 To rd.FieldCount - 1
                    t.Columns.Add(rd.GetName(i), TypeOfDeclared(rd.GetDataTypeName(i)))
                Next
                While rd.Read()
                    Dim values(rd.FieldCount - 1) As Object
                    For i = 0 To rd.FieldCount - 1
                        values(i) = If(rd.IsDBNull(i), DBNull.Value, rd.GetValue(i))
                    Next
                    raw.Add(values)
                End While
            End Using
            For i = 0 To t.Columns.Count - 1
                If t.Columns(i).DataType Is GetType(Object) Then
                    Dim k = i
                    Dim first = raw.Select(Function(v) v(k)).FirstOrDefault(Function(v) Not IsDBNull(v))
                    t.Columns(i).DataType = If(first Is Nothing, GetType(String), If(TypeOf first Is Long, GetType(Integer), first.GetType()))
                End If
            Next
            For Each values In raw
                t.Rows.Add(values.Select(Function(v, i) ToColumn(v, t.Columns(i).DataType)).ToArray())
            Next
            t.AcceptChanges()
            Return t
        End Function

        Private Shared Function TypeOfDeclared(ByVal declared As String) As Type
            declared = If(declared, "").ToUpperInvariant()
            If declared = "" Then Return GetType(Object)
            If declared = "BIT" Then Return GetType(Boolean)
            If declared = "INTEGER" Then Return GetType(Integer)
            If declared = "DATETIME" Then Return GetType(Date)
            If declared = "REAL" Then Return GetType(Double)
            Return GetType(String)
        End Function

        Private Shared Function ToColumn(ByVal v As Object, ByVal type As Type) As Object
            If IsDBNull(v) OrElse v.GetType() Is type Then Return v
            If type Is GetType(Date) Then Return If(TypeOf v Is Date, v, Date.Parse(CStr(v), Globalization.CultureInfo.InvariantCulture))
            If type Is GetType(Boolean) Then Return Convert.ToInt64(v) <> 0
            Return Convert.ChangeType(v, type, Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Gives the columns of a table of this source the defaults of its schema, so that a new row takes them.</summary>
        Friend Sub SetDefaults(ByVal table As DataTable)
            For Each r As System.Data.DataRow In Query("PRAGMA table_info([" & table.Name & "])").Rows
                If Not IsDBNull(r("dflt_value")) Then
                    Dim c = table.BaseTable.Columns(CStr(r("name")))
                    c.DefaultValue = ToColumn(CStr(r("dflt_value")).Trim("'"c), c.DataType)
                End If
            Next
        End Sub

        Public Function GetTableNames() As List(Of String)
            Return Query("SELECT name FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite%'").Rows.Cast(Of System.Data.DataRow).Select(Function(r) CStr(r(0))).ToList()
        End Function
    End Class

    Public Class ConnectionCollection
        Inherits NamedCollection(Of Connection)

        Public Sub New()
            MyBase.New("数据源")
        End Sub

        Public Overloads Sub Add(ByVal name As String, ByVal connectionString As String)
            MyBase.Add(name, New Connection(name, connectionString))
        End Sub

        Public Function Contains(ByVal name As String) As Boolean
            Return ContainsKey(name)
        End Function

        ''' <summary>False when the string names no file on this machine that can be opened.</summary>
        Public Function TryConnect(ByVal connectionString As String, Optional ByVal password As String = "") As Boolean
            Try
                Call New Connection("", connectionString).Open().Dispose()
                Return True
            Catch
                Return False
            End Try
        End Function
    End Class

    ''' <summary>A part of a date stored as ISO text; null stays null.</summary>
    Public MustInherit Class SqlDatePart
        Inherits SqliteFunction

        Protected MustOverride Function Part(ByVal d As Date) As Integer

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return If(IsDBNull(args(0)) OrElse args(0) Is Nothing, DBNull.Value, CObj(Part(Date.Parse(CStr(args(0)), Globalization.CultureInfo.InvariantCulture))))
        End Function
    End Class

    <SqliteFunction(Name:="Year", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class SqlYear
        Inherits SqlDatePart
        Protected Overrides Function Part(ByVal d As Date) As Integer
            Return d.Year
        End Function
    End Class

    <SqliteFunction(Name:="Month", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class SqlMonth
        Inherits SqlDatePart
        Protected Overrides Function Part(ByVal d As Date) As Integer
            Return d.Month
        End Function
    End Class

    <SqliteFunction(Name:="getdate", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Public Class SqlGetDate
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            ' SQL Server's getdate gives a datetime value. This stub gives the local time as text
            ' in the yyyy-MM-dd HH:mm:ss form that Command writes dates in, so it compares with
            ' stored dates as text.
            Return Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
        End Function
    End Class

End Namespace
