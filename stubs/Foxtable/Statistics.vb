' Stand-in for the host platform (not the real host): table builders and charts.

Namespace Foxtable

    Public Enum ChartTypeEnum
        Bar
        Pie
    End Enum

    Public Enum CompassEnum
        East
        North
    End Enum

    Public Enum AggregateEnum
        Sum
        Count
    End Enum

    Public Enum DateGroupEnum
        None
        Year
        Month
    End Enum

    Public Enum JoinModeEnum
        LeftJoin
    End Enum

    ''' <summary>A new DataTable of the columns defined; Build registers it and its Table under the name.</summary>
    Public Class DataTableBuilder
        Private ReadOnly _table As System.Data.DataTable

        Public Sub New(ByVal name As String)
            _table = New System.Data.DataTable(name)
        End Sub

        Public Sub AddDef(ByVal name As String, ByVal type As Type, Optional ByVal length As Integer = 0)
            _table.Columns.Add(name, type)
        End Sub

        Public Sub Build(Optional ByVal saveToFile As Boolean = False)
            Grouping.Register(New DataTable(_table.TableName, Nothing, _table))
        End Sub
    End Class

    ''' <summary>A group: the values of a column, or the year or month of a date column.</summary>
    Friend Class GroupDef
        Public Name, Caption As String
        Public DateGroup As DateGroupEnum

        Friend Function Key(ByVal r As System.Data.DataRow) As Object
            Dim v = r(Name)
            If IsDBNull(v) Then Return Nothing
            If DateGroup = DateGroupEnum.Year Then Return CDate(v).Year
            If DateGroup = DateGroupEnum.Month Then Return CDate(v).Month
            Return v
        End Function

        ''' <summary>A column group's text of a key: the caption with the key in {0}, or the key.</summary>
        Friend Function Label(ByVal key As Object) As String
            Return If(Caption > "", String.Format(Caption, key), Convert.ToString(key))
        End Function
    End Class

    Public Class GroupDefs
        Friend ReadOnly Items As New List(Of GroupDef)

        Public Sub AddDef(ByVal name As String, Optional ByVal dateGroup As DateGroupEnum = DateGroupEnum.None, Optional ByVal caption As String = "")
            Items.Add(New GroupDef With {.Name = name, .DateGroup = dateGroup, .Caption = caption})
        End Sub

        ''' <summary>Groups a date column by month.</summary>
        Public Sub AddDef(ByVal name As String, ByVal caption As String)
            AddDef(name, DateGroupEnum.Month, caption)
        End Sub

        Friend Function Keys(ByVal r As System.Data.DataRow) As Object()
            Return Items.Select(Function(g) g.Key(r)).ToArray()
        End Function
    End Class

    ''' <summary>A total: the aggregate of a column, or the sum of an expression's column, under a caption.</summary>
    Friend Class TotalDef
        Public Column, Caption, Expression As String
        Public Aggregate As AggregateEnum

        ''' <summary>Empty values are left out; with no value left, Count is 0 and Sum is empty.</summary>
        Friend Function Compute(ByVal rows As IEnumerable(Of System.Data.DataRow)) As Object
            Dim present = rows.Select(Function(r) r(Column)).Where(Function(v) Not IsDBNull(v)).ToList()
            If Aggregate = AggregateEnum.Count Then Return present.Count
            If present.Count = 0 Then Return DBNull.Value
            Return present.Sum(Function(v) CDbl(v))
        End Function
    End Class

    ''' <summary>The totals; visible is taken and has no effect here: every total gets its column.</summary>
    Public Class TotalDefs
        Friend ReadOnly Items As New List(Of TotalDef)

        Public Sub AddDef(ByVal name As String, Optional ByVal visible As Boolean = True)
            AddDef(name, AggregateEnum.Sum, name, visible)
        End Sub

        Public Sub AddDef(ByVal name As String, ByVal aggregate As AggregateEnum, ByVal caption As String, Optional ByVal visible As Boolean = True)
            Items.Add(New TotalDef With {.Column = name, .Aggregate = aggregate, .Caption = caption})
        End Sub

        ''' <summary>The sum of an SQL expression over each row, under name.</summary>
        Public Sub AddExp(ByVal name As String, ByVal expression As String, Optional ByVal visible As Boolean = True)
            Items.Add(New TotalDef With {.Column = "_exp" & Items.Count, .Caption = name, .Expression = expression})
        End Sub
    End Class

    ''' <summary>The grouping that the group and cross table builders share.</summary>
    Friend Module Grouping
        Friend Sub Register(ByVal t As DataTable)
            DataTables(t.Name) = t
            Tables(t.Name) = New Table(t.Name, t)
        End Sub

        ''' <summary>The rows by their keys of the groups, in the order of the keys; all in one without groups.</summary>
        Private Function Sorted(ByVal rows As System.Data.DataRow(), ByVal groups As GroupDefs) As List(Of KeyValuePair(Of Object(), System.Data.DataRow()))
            If groups.Items.Count = 0 Then Return New List(Of KeyValuePair(Of Object(), System.Data.DataRow())) From {New KeyValuePair(Of Object(), System.Data.DataRow())({}, rows)}
            Dim ordered = rows.GroupBy(Function(r) String.Join(vbTab, groups.Keys(r))).Select(Function(g) New KeyValuePair(Of Object(), System.Data.DataRow())(groups.Keys(g.First()), g.ToArray())).OrderBy(Function(p) 0)
            For i = 0 To groups.Items.Count - 1
                Dim k = i
                ordered = ordered.ThenBy(Function(p) p.Key(k), Comparer(Of Object).Default)
            Next
            Return ordered.ToList()
        End Function

        ''' <summary>
        ''' A row per key of the row groups h (each a column named by its caption, else by its column);
        ''' a column per key of the column groups v and total, named by the groups' labels and the total's
        ''' caption, e.g. "2025年_3月_代理费" (the caption alone without column groups). With horizontal a
        ''' column "合计_&lt;total&gt;" per total over the row, with vertical a last row over all rows whose
        ''' first column reads "合计" when it is text. A cell without rows is empty.
        ''' </summary>
        Friend Function Cross(ByVal source As System.Data.DataTable, ByVal rows As System.Data.DataRow(), ByVal h As GroupDefs, ByVal v As GroupDefs, ByVal totals As TotalDefs, ByVal horizontal As Boolean, ByVal vertical As Boolean) As System.Data.DataTable
            Dim t As New System.Data.DataTable
            For Each g In h.Items
                t.Columns.Add(If(g.Caption > "", g.Caption, g.Name), If(g.DateGroup = DateGroupEnum.None, source.Columns(g.Name).DataType, GetType(Integer)))
            Next
            Dim columns = Sorted(rows, v)
            For Each c In columns
                For Each s In totals.Items
                    t.Columns.Add(String.Join("_", v.Items.Select(Function(g, i) g.Label(c.Key(i))).Concat({s.Caption})), GetType(Double))
                Next
            Next
            If horizontal Then
                For Each s In totals.Items
                    t.Columns.Add("合计_" & s.Caption, GetType(Double))
                Next
            End If
            Dim lines = Sorted(rows, h)
            If vertical Then
                Dim label = h.Items.Select(Function(g, i) If(i = 0 AndAlso t.Columns(0).DataType Is GetType(String), "合计", Nothing)).ToArray()
                lines.Add(New KeyValuePair(Of Object(), System.Data.DataRow())(label, rows))
            End If
            For Each line In lines
                Dim values = line.Key.Select(Function(k) If(k, DBNull.Value)).ToList()
                For Each c In columns
                    Dim id = String.Join(vbTab, c.Key)
                    Dim cell = line.Value.Where(Function(r) String.Join(vbTab, v.Keys(r)) = id).ToArray()
                    values.AddRange(totals.Items.Select(Function(s) If(cell.Length = 0, DBNull.Value, s.Compute(cell))))
                Next
                If horizontal Then values.AddRange(totals.Items.Select(Function(s) s.Compute(line.Value)))
                t.Rows.Add(values.ToArray())
            Next
            Return t
        End Function
    End Module

    ''' <summary>Groups the rows of a DataTable that pass Filter; Build registers the result under the name.</summary>
    Public Class GroupTableBuilder
        Public ReadOnly Groups As New GroupDefs
        Public ReadOnly Totals As New TotalDefs
        Public Filter As String
        Private ReadOnly _name As String
        Private ReadOnly _source As DataTable

        Public Sub New(ByVal name As String, ByVal source As DataTable)
            _name = name
            _source = source
        End Sub

        Public Sub Build()
            Dim t = Grouping.Cross(_source.BaseTable, _source.BaseTable.Select(Filter), Groups, New GroupDefs, Totals, False, False)
            Grouping.Register(New DataTable(_name, Nothing, t))
        End Sub
    End Class

    ''' <summary>
    ''' A cross table of a table of ConnectionName: its rows, joined as AddTable says and with each AddExp
    ''' expression worked out in SQL, are read through the connection; Filter, an expression on those
    ''' rows as a DataView takes it (dates as #date# or as text), picks the rows that are grouped.
    ''' </summary>
    Public Class SQlCrossTableBuilder
        Public ReadOnly HGroups As New GroupDefs
        Public ReadOnly VGroups As New GroupDefs
        Public ReadOnly Totals As New TotalDefs
        Public ConnectionName, Filter As String
        Public HorizontalTotal, VerticalTotal As Boolean
        Private ReadOnly _name, _table As String
        Private _joins As String = ""

        Public Sub New(ByVal name As String, ByVal table As String)
            _name = name
            _table = table
        End Sub

        ''' <summary>Left-joins table2 to table1; the groups and totals read the first table's columns.</summary>
        Public Sub AddTable(ByVal table1 As String, ByVal col1 As String, ByVal table2 As String, ByVal col2 As String, ByVal mode As JoinModeEnum)
            _joins &= " LEFT JOIN [" & table2 & "] ON [" & table1 & "].[" & col1 & "] = [" & table2 & "].[" & col2 & "]"
        End Sub

        Public Function BuildDataSource() As DataTable
            Dim exps = String.Concat(Totals.Items.Where(Function(s) s.Expression > "").Select(Function(s) ", (" & s.Expression & ") AS [" & s.Column & "]"))
            Dim source = Connections(ConnectionName).Query("SELECT [" & _table & "].*" & exps & " FROM [" & _table & "]" & _joins)
            Return New DataTable(_name, Nothing, Grouping.Cross(source, source.Select(Filter), HGroups, VGroups, Totals, HorizontalTotal, VerticalTotal))
        End Function
    End Class

End Namespace

Namespace Foxtable.WinForm

    ''' <summary>The X or Y values of a series: by index, or the DataField column of the chart's DataSource table.</summary>
    Public Class ChartData
        Public DataField As String
        Private ReadOnly _values As New Dictionary(Of Integer, Object)

        Default Public Property Item(ByVal index As Integer) As Object
            Get
                Dim v As Object = Nothing
                _values.TryGetValue(index, v)
                Return v
            End Get
            Set(ByVal value As Object)
                _values(index) = value
            End Set
        End Property

        Friend Function Text(ByVal source As Table, ByVal length As Integer) As String
            Dim values = If(DataField > "", source.Rows.Select(Function(r) r(DataField)), Enumerable.Range(0, length).Select(Function(i) Item(i)))
            Return String.Join(",", values.Select(Function(v) Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)))
        End Function
    End Class

    Public Class ChartSeries
        Public Length As Integer
        Public Text, DataLabelText, TooltipText As String
        Public ReadOnly X As New ChartData
        Public ReadOnly Y As New ChartData
    End Class

    Public Class ChartAxis
        Public Text As String
    End Class

    Public Class SeriesCollection
        Inherits List(Of ChartSeries)

        Public Overloads Function Add() As ChartSeries
            Dim s As New ChartSeries
            Add(s)
            Return s
        End Function
    End Class

    ''' <summary>A chart's settings and series; nothing is drawn.</summary>
    Public Class Chart
        Inherits Control
        Public ReadOnly SeriesList As New SeriesCollection
        Public ReadOnly AxisY As New ChartAxis
        Public VisualEffect, LegendVisible As Boolean
        Public ChartType As ChartTypeEnum
        Public LegendCompass As CompassEnum
        Public HeaderText As String
        Private _source As Table

        ''' <summary>The name of a table: the chart keeps the table that has the name when it is set.</summary>
        Public WriteOnly Property DataSource As String
            Set(ByVal value As String)
                _source = Tables(value)
            End Set
        End Property

        ''' <summary>"[type] header", then a line per series: its text, label, and X (when it has any) and Y values.</summary>
        Public Overrides Function Describe() As String
            Dim lines As New List(Of String) From {("[" & ChartType.ToString() & "] " & HeaderText).TrimEnd()}
            For Each s In SeriesList
                Dim x = s.X.Text(_source, s.Length)
                lines.Add("系列 " & s.Text & " | 标签=" & s.DataLabelText & If(x.Trim(","c) > "", " | X=" & x, "") & " | Y=" & s.Y.Text(_source, s.Length))
            Next
            Return String.Join(Environment.NewLine, lines)
        End Function
    End Class

End Namespace
